' Builds an editable grid from an XML element: the element's NAME names a new DataTable, and each
' child element becomes a typed DataColumn plus a matching grid column style chosen by its TYPE
' attribute. ConfigNode and Args must be set before ExecLoad or the Load event runs
' InitializeGrid, which creates the table, the optional read-only row-number column and then the
' child columns in document order. Once built, the table's RowChanged and RowDeleted handlers keep
' the number column counting 1..n over rows that are neither Deleted nor Detached, prime the
' number for the next new row, and enforce the MAXROW cap. The nested DTG grid filters certain key
' messages before the base DataGrid sees them.
#Region "Option & Import Statements"
Option Strict On
Option Explicit On

Imports System
Imports System.Xml
Imports System.Resources
Imports System.Data
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared
Imports dramevel.bi.et.common.F4Service
Imports System.Windows.Forms
#End Region

Partial Public Class BExColumnGrid

    ''' <summary>
    ''' Used both as the DataColumn name and as the style's MappingName of the row-number column, so
    ''' no configured child column may use the same NAME or the column add would clash.
    ''' </summary>
    Public Const cNumberColName As String = "__NR__"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The grid's caption bar is hidden; only the column headers set in MakeColumnStyle and
        ' MakeNumberColumn label the data.
        DataGrid1.CaptionVisible = False
    End Sub

#Region "Declaration"
    ''' <summary>
    ''' Root configuration element: its NAME attribute names the table and the table style, its
    ''' MAXROW and NRCOL attributes set the row cap and number column, and its child elements define
    ''' the columns.
    ''' </summary>
    Private mConfigNode As System.Xml.XmlElement
    ''' <summary>
    ''' Handed unchanged to EvalXPATH for every XPATH attribute, so it must hold whatever those
    ''' expressions refer to before the grid is built.
    ''' </summary>
    Private mArgs As Hashtable
    ''' <summary>
    ''' The single table style added to the grid; KeyDown reaches it again as TableStyles item 0
    ''' because InitializeGrid clears the collection before adding it.
    ''' </summary>
    Private mDTS As System.Windows.Forms.DataGridTableStyle
    ''' <summary>
    ''' Declared WithEvents so the RowChanging, RowChanged and RowDeleted handlers follow whichever
    ''' table InitializeGrid last created.
    ''' </summary>
    Private WithEvents mDta As System.Data.DataTable

    Private mNumbercol As Boolean = False
    ''' <summary>
    ''' Kept so handlers can change the number column's DefaultValue directly; it is set only when
    ''' NRCOL is present.
    ''' </summary>
    Private mdcoNumberCol As DataColumn
    ''' <summary>
    ''' Zero means no cap; any positive value is the most rows that may stay visible.
    ''' </summary>
    Private mMaxRows As Integer = 0
    ''' <summary>
    ''' Compared with mMaxRows in CheckFixRowSize; nothing shown here assigns it, so it stays 0.
    ''' </summary>
    Private mMinRows As Integer = 0
    ''' <summary>
    ''' Set only after a complete build, so the Load event skips building when ExecLoad already did
    ''' it.
    ''' </summary>
    Private mGridInitialized As Boolean = False
    ''' <summary>
    ''' Raised while the RowChanged add path runs and cleared on each of its exits.
    ''' </summary>
    Private mWorking As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard: Renumber writes into rows, which raises row events again, and this flag
    ''' stops a nested Renumber from starting.
    ''' </summary>
    Private mRenumbering As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be assigned before ExecLoad or Load; while it is Nothing, InitializeGrid does nothing
    ''' and the grid stays empty.
    ''' </summary>
    Public WriteOnly Property ConfigNode() As XmlElement
        Set(ByVal Value As XmlElement)
            mConfigNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Arguments for XPATH evaluation; read only during MakeColumnStyle, so changing them after the
    ''' build has no effect on stored paths.
    ''' </summary>
    Public WriteOnly Property Args() As Hashtable
        Set(ByVal Value As Hashtable)
            mArgs = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until InitializeGrid has run with a config node; each rebuild replaces it
    ''' with a new table, so callers should fetch it again afterwards.
    ''' </summary>
    Public ReadOnly Property DataTable() As DataTable
        Get
            Return mDta
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Builds the grid on demand; unlike the Load handler it does not check mGridInitialized, so
    ''' each call discards the previous table and style and starts over.
    ''' </summary>
    Public Sub ExecLoad()
        Call InitializeGrid()
    End Sub
#End Region
#Region "EventHandling"
    ''' <summary>
    ''' Builds the grid on first display unless ExecLoad has already succeeded.
    ''' </summary>
    Private Sub BExColumnGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not mGridInitialized Then
            Call InitializeGrid()
        End If
    End Sub
#End Region
#Region "Grid Setup"
    ''' <summary>
    ''' The step order matters: the table exists and is bound before columns are added, the number
    ''' column is added before the configured columns so it appears first, and the style's
    ''' MappingName is set last to the same NAME the table carries so the grid applies the style to
    ''' that table. BeginInit and EndInit bracket the changes so the grid lays out once.
    ''' </summary>
    Private Sub InitializeGrid()
        If Not mConfigNode Is Nothing Then
            Dim lDataTableName As String
            Dim lNode As System.Xml.XmlElement
            Dim lXMLNode As System.Xml.XmlNode

            ' False creates the style without default column styles, so only the styles added
            ' below appear.
            mDTS = New DataGridTableStyle(False)
            lDataTableName = mConfigNode.GetAttribute("NAME")
            mDta = New DataTable(mConfigNode.GetAttribute("NAME"))
            DataGrid1.BeginInit()
            DataGrid1.DataSource = mDta
            DataGrid1.TableStyles.Clear()
            DataGrid1.TableStyles.Add(mDTS)
            mMaxRows = 0
            If mConfigNode.HasAttribute("MAXROW") Then
                ' Integer.Parse throws on a non-numeric MAXROW and nothing here catches it, so the
                ' build stops there.
                mMaxRows = Integer.Parse(mConfigNode.GetAttribute("MAXROW"))
            End If


            mNumbercol = False
            ' Only the presence of NRCOL counts; its value is never read.
            If mConfigNode.HasAttribute("NRCOL") Then
                mNumbercol = True
                ' Header sorting is turned off so the displayed order stays the table order that
                ' Renumber counts through.
                mDTS.AllowSorting = False
                Call MakeNumberColumn(mDTS.GridColumnStyles)
            End If
            For Each lXMLNode In mConfigNode.ChildNodes
                ' Comments, text and other non-element child nodes are skipped; only elements
                ' become columns.
                If TypeOf lXMLNode Is System.Xml.XmlElement Then
                    lNode = CType(lXMLNode, System.Xml.XmlElement)
                    Call MakeColumnStyle(lNode, mDTS.GridColumnStyles, mArgs)
                End If
            Next
            mDTS.MappingName = lDataTableName
            DataGrid1.EndInit()
            mGridInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Creates one column pair from a child element: the Select picks the style class and the
    ''' DataColumn type from TYPE (case-insensitive via ToUpper), then common steps bind them by the
    ''' same name, add them in step, apply stored defaults, width, read-only flag, XPATH extended
    ''' properties and header text. A duplicate NAME makes Columns.Add throw, and that is not caught
    ''' here. An attribute value that fails to parse is logged and the setting it would change is
    ''' left as it was.
    ''' </summary>
    Private Sub MakeColumnStyle(ByVal el As System.Xml.XmlElement, ByVal iDTSStyleColl As GridColumnStylesCollection, ByVal iArgs As Hashtable)
        Dim lDTSCOLSTYLE As DataGridColumnStyle
        Dim DCol As DataColumn
        Dim lColumnName As String
        Dim lic As Integer
        lColumnName = el.GetAttribute("NAME")
        ' An empty or unknown TYPE falls to Case Else and is treated as text with a trace line.
        Select Case el.GetAttribute("TYPE").ToUpper
            Case "DROPDOWN"
                lDTSCOLSTYLE = New BExDataGridStyleDropDown
                DCol = New DataColumn(lColumnName, GetType(System.String))
                ' Entries for the list come from the same element, so option child nodes sit
                ' beside the column's other attributes.
                BExConfigurableControl.FillDropDownValues(CType(lDTSCOLSTYLE, BExDataGridStyleDropDown).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If

            Case "COMBOBOX"
                lDTSCOLSTYLE = New BExDataGridStyleComboBox
                DCol = New DataColumn(lColumnName, GetType(System.String))
                BExConfigurableControl.FillDropDownValues(CType(lDTSCOLSTYLE, BExDataGridStyleComboBox).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If

            ' Built the same way as COMBOBOX; the two cases differ only in their TYPE string.
            Case "COMBOBOXKEYVALUE"
                lDTSCOLSTYLE = New BExDataGridStyleComboBox
                DCol = New DataColumn(lColumnName, GetType(System.String))
                BExConfigurableControl.FillDropDownValues(CType(lDTSCOLSTYLE, BExDataGridStyleComboBox).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If

            Case "BOOLEAN"
                ' A fixed width of 20 suits a checkbox, but a WIDTH attribute applied later
                ' replaces it.
                lDTSCOLSTYLE = New DataGridBoolColumn
                lDTSCOLSTYLE.Width = 20
                DCol = New DataColumn(lColumnName, GetType(System.Boolean))
                If el.HasAttribute("DEFAULT") Then
                    ' Converted to Boolean first because the column is typed Boolean and a string
                    ' default would not fit.
                    DCol.DefaultValue = BExTypeConversions.StringToBool(el.GetAttribute("DEFAULT"))
                End If

            Case "INTEGER"
                lDTSCOLSTYLE = New BExDataGridStyleBCIntBox
                DCol = New DataColumn(lColumnName, GetType(System.Int32))
                ' Numeric restriction is the starting mode; a valid RESTRICTIONMODE replaces it,
                ' while an invalid one is logged and leaves Numeric in place.
                CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.Numeric
                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        ' Enum.Parse with no ignore-case flag needs the member name spelled with
                        ' the same case as the enum, else it throws and the catch logs it.
                        CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).RestrictionMode = DirectCast(System.Enum.Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE")), IBExBCRestriction.BExBCRestrictionMode)
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex1)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Try
                        lic = CInt(el.GetAttribute("MAXLENGTH"))
                        ' Zero or negative values are ignored, leaving the style's own MaxLength.
                        If lic > 0 Then
                            CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).MaxLength = lic
                        End If
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex1)
                    End Try
                End If
                Try
                    If el.HasAttribute("DEFAULT") Then
                        ' CInt parses the text so the default matches the Int32 column; a
                        ' non-numeric DEFAULT is logged and the column keeps no default.
                        DCol.DefaultValue = CInt(el.GetAttribute("DEFAULT"))
                    End If
                Catch ex1 As Exception
                    BExTrace.WriteExceptionADMIN("$ Bad input for default : " & el.OuterXml, ex1)
                End Try
            Case "TEXTOLD"
                lDTSCOLSTYLE = New BExDataGridStyleBCTextBox
                DCol = New DataColumn(lColumnName, GetType(System.String))
                ' Text columns of this type always use the PDLNoApostroph mode; RESTRICTIONMODE
                ' and MAXLENGTH are not read here.
                CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.PDLNoApostroph
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            Case "F4TEXT"
                lDTSCOLSTYLE = New BExDataGridStyleF4Help
                ' The F4 dialog service is obtained from the column's own element, so service
                ' settings live on the same element as the column.
                Dim iF4DialogRequest As IF_F4StandardInterfaces.F4DialogReturnValueService = CType(F4DefaultServiceProvider.DefInstance.ObtainF4Service(el, GetType(IF_F4StandardInterfaces.F4DialogReturnValueService)), IF_F4StandardInterfaces.F4DialogReturnValueService)
                CType(lDTSCOLSTYLE, BExDataGridStyleF4Help).F4DialogRequest = iF4DialogRequest
                ' The style is also given the DataColumn itself, which is why this column is
                ' created before the common add steps rather than after.
                DCol = New BExDataColumn(lColumnName, GetType(System.String))
                CType(lDTSCOLSTYLE, BExDataGridStyleF4Help).Column = DCol
                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        CType(lDTSCOLSTYLE, BExDataGridStyleF4Help).RestrictionMode = DirectCast(System.Enum.Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE")), IBExBCRestriction.BExBCRestrictionMode)
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex1)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Try
                        lic = CInt(el.GetAttribute("MAXLENGTH"))
                        If lic > 0 Then
                            CType(lDTSCOLSTYLE, BExDataGridStyleF4Help).MaxLength = lic
                        End If
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex1)
                    End Try
                End If
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            Case Else
                BExTrace.WriteLineADMIN("Unknown/Unspecified Type in BExColumnGrid, defaulting to Text ", el.GetAttribute("TYPE"))
                lDTSCOLSTYLE = New BExDataGridStyleBCTextBox
                DCol = New DataColumn(lColumnName, GetType(System.String))
                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).RestrictionMode = DirectCast(System.Enum.Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE")), IBExBCRestriction.BExBCRestrictionMode)
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex1)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Try
                        lic = CInt(el.GetAttribute("MAXLENGTH"))
                        If lic > 0 Then
                            CType(lDTSCOLSTYLE, BExDataGridStyleBCTextBox).MaxLength = lic
                        End If
                    Catch ex1 As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex1)
                    End Try
                End If
                If el.HasAttribute("DEFAULT") Then
                    DCol.DefaultValue = el.GetAttribute("DEFAULT")
                End If
        End Select
        ' Style and column share the name, which is how the grid finds the data for this style.
        lDTSCOLSTYLE.MappingName = lColumnName
        mDta.Columns.Add(DCol)
        iDTSStyleColl.Add(lDTSCOLSTYLE)
        ' Runs after the Select so a stored value found by SETGETID overrides any DEFAULT set
        ' above.
        Call SetRegEdit(lDTSCOLSTYLE, DCol, el)
        ' GetAttribute returns an empty string for a missing attribute, so this test skips both
        ' missing and empty WIDTH.
        If el.GetAttribute("WIDTH") <> String.Empty Then
            Try
                lDTSCOLSTYLE.Width = CInt(el.GetAttribute("WIDTH"))
            Catch ex1 As Exception
                BExTrace.WriteException("$ ", ex1)
            End Try
        End If
        If el.GetAttribute("READONLY") <> String.Empty Then
            Try
                ' Boolean.Parse accepts only true or false in any case; other text is logged and
                ' the column stays editable.
                lDTSCOLSTYLE.ReadOnly = Boolean.Parse(el.GetAttribute("READONLY"))
            Catch ex1 As Exception
                BExTrace.WriteException("$ ", ex1)
            End Try
        End If
        ' Both keys are always added, even when the attributes are missing, so readers of
        ' ExtendedProperties can look them up without checking.
        DCol.ExtendedProperties.Add("XPATHSEPARATOR", EvalXPATH(el.GetAttribute("XPATHSEPARATOR"), iArgs))
        DCol.ExtendedProperties.Add("XPATH", EvalXPATH(el.GetAttribute("XPATH"), iArgs))

        ' Numbered paths are read in sequence and the first gap ends the loop: XPATH1, XPATH2 and
        ' XPATH4 give only XPATH1 and XPATH2. At most 100 are stored.
        For lic = 1 To 100
            Dim lXPATH As String = el.GetAttribute("XPATH" & lic.ToString)
            If lXPATH = String.Empty Then
                Exit For
            Else
                DCol.ExtendedProperties.Add("XPATH" & lic.ToString, EvalXPATH(lXPATH, iArgs))
                ' An optional type tag per numbered path, stored under the same number plus TYPE
                ' only when present.
                Dim lXPATHType As String = el.GetAttribute("XPATH" & lic.ToString & "TYPE")
                If lXPATHType <> String.Empty Then
                    DCol.ExtendedProperties.Add("XPATH" & lic.ToString & "TYPE", lXPATHType)
                End If
            End If
        Next lic
        Try
            ' Uses CAPTION when present, even if empty; otherwise the column name.
            lDTSCOLSTYLE.HeaderText = If(el.HasAttribute("CAPTION"), el.GetAttribute("CAPTION"), lColumnName)
        Catch ex As Exception
            lDTSCOLSTYLE.HeaderText = lColumnName
        End Try
    End Sub

    ''' <summary>
    ''' Adds the read-only integer column that shows each row's position. Its default of 1 is only
    ''' the starting value; the row handlers move it to count plus one as rows come and go.
    ''' </summary>
    Private Sub MakeNumberColumn(ByVal iDTSStyleColl As GridColumnStylesCollection)
        Dim lDTSCOLSTYLE As DataGridColumnStyle
        Dim DCol As DataColumn
        lDTSCOLSTYLE = New DataGridTextBoxColumn
        lDTSCOLSTYLE.ReadOnly = True
        lDTSCOLSTYLE.HeaderText = "#"
        DCol = New DataColumn(cNumberColName, GetType(System.Int32))
        DCol.DefaultValue = 1
        lDTSCOLSTYLE.MappingName = cNumberColName
        mDta.Columns.Add(DCol)
        ' Kept so the row handlers can update this column's DefaultValue without looking it up by
        ' name.
        mdcoNumberCol = DCol
        iDTSStyleColl.Add(lDTSCOLSTYLE)
        lDTSCOLSTYLE.Width = 30
    End Sub

#End Region

#Region "Incoming Default created reg edit"
    ''' <summary>
    ''' Loads a stored default keyed by SETGETID. A style that implements IBExBCRegSetGet is first
    ''' asked to load its own values in master mode; after that, in both branches, the slave-mode
    ''' value is read with a fixed marker string as the fallback. Only when something other than the
    ''' marker comes back is it converted to the column's DataType and made the default.
    ''' </summary>
    Private Sub SetRegEdit(ByVal cStyle As DataGridColumnStyle, ByVal cDCO As DataColumn, ByVal iEl As XmlElement)
        If iEl.HasAttribute("SETGETID") Then
            If TypeOf cStyle Is IBExBCRegSetGet Then
                CType(cStyle, IBExBCRegSetGet).RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControlsConst.EnumRegMode.GetValuesFromMaster)
                Dim lValue As String = BExBCRegSetGet.RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControlsConst.EnumRegMode.SetValuesAtSlave, "--/\--")
                If lValue <> "--/\--" Then
                    cDCO.DefaultValue = BExDTA2XMLDoc.ParseType(cDCO.DataType, lValue)
                End If
            Else
                Dim lValue As String = BExBCRegSetGet.RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControlsConst.EnumRegMode.SetValuesAtSlave, "--/\--")
                If lValue <> "--/\--" Then
                    cDCO.DefaultValue = BExDTA2XMLDoc.ParseType(cDCO.DataType, lValue)
                End If
            End If
        End If
    End Sub
#End Region
    Private Sub DataGrid1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        ' The three tests accept Space whether it arrives as key data, key code or key value.
        If e.KeyData = Keys.Space Or e.KeyCode = Keys.Space Or e.KeyValue = Keys.Space Then
            ' Space in a column whose style implements IFocusCell hands focus to that style's
            ' editor; other columns get no special handling here.
            If DataGrid1.CurrentCell.ColumnNumber >= 0 Then
                If TypeOf DataGrid1.TableStyles.Item(0).GridColumnStyles.Item(DataGrid1.CurrentCell.ColumnNumber) Is IFocusCell Then
                    BExTrace.WriteLine(" DGRID SETFOCUS!")
                    CType(DataGrid1.TableStyles.Item(0).GridColumnStyles.Item(DataGrid1.CurrentCell.ColumnNumber), IFocusCell).SetFocus()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles only Add actions; other change actions, including the number writes made by
    ''' Renumber, pass through untouched. With NRCOL and two rows already present, adding a third
    ''' gives a count of 3, so the next default becomes 4 and the new row shows 3.
    ''' </summary>
    Private Sub mDta_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowChanged
        If e.Action = DataRowAction.Add Then
            BExTrace.WriteLine("Row Changed : Action is : " + e.Action.ToString)
            If mWorking And Not e.Action = DataRowAction.Add Then
                Exit Sub
            End If
            ' Every path below clears this flag before leaving the handler.
            mWorking = True
            If mNumbercol Then
                If e.Row(cNumberColName) Is DBNull.Value Then
                    BExTrace.WriteLine("NULL")
                Else
                    BExTrace.WriteLine("ROWNO: " + CInt(e.Row(cNumberColName)).ToString)
                End If
            End If
            If e.Action = DataRowAction.Add Then
                If mNumbercol Then
                    ' Primes the default for the next new row. The current row's number is written
                    ' explicitly just below; the count already holds the row just added.
                    mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
                    BExTrace.WriteLine("Action Add: Set Default to " + CInt(mdcoNumberCol.DefaultValue).ToString)
                    e.Row(cNumberColName) = VisibleRowCount()
                    BExTrace.WriteLine("Action Add: Set Col to " + CInt(e.Row(cNumberColName)).ToString)
                End If
                ' Counts the row just added. A row that makes the count pass MAXROW is deleted
                ' again at once, so at most MAXROW rows stay; MAXROW 0 or absent means no cap.
                If mMaxRows > 0 AndAlso VisibleRowCount() > mMaxRows Then
                    Try
                        BExTrace.WriteLine("RowChanged:Add: Pre Deleteline")
                        ' The row over the cap is removed at once. Renumber then runs with the Add
                        ' action, so it excludes the removed row by its row state rather than by
                        ' identity.
                        e.Row.Delete()
                        BExTrace.WriteLine("RowChanged:Add: Post DeleteLine")
                        DataGrid1.Invalidate()
                        CheckFixRowSize()
                    Catch ex As Exception
                        ' A failed delete is reported in a message box and the handler carries on
                        ' to renumber.
                        MsgBox(ex.Message)
                    End Try
                    Renumber(e.Row, e.Action)
                    mWorking = False
                    Exit Sub
                Else
                    ' Still checked below the cap so the grid can be unlocked when the count
                    ' drops.
                    CheckFixRowSize()
                    mWorking = False
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs after a row is removed: renumbers the remaining rows, resets the next number to count
    ''' plus one and updates the read-only lock. With rows A, B, C and B deleted, A becomes 1, C
    ''' becomes 2 and the next default is 3.
    ''' </summary>
    Private Sub mDta_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowDeleted
        BExTrace.WriteLine(" ROW DELETED ! ")
        If e.Action = DataRowAction.Delete Then
            Renumber(e.Row, e.Action)
            If mNumbercol Then
                mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
                BExTrace.WriteLine("RowDeleted: Set default to " + CInt(mdcoNumberCol.DefaultValue).ToString)
            End If
            CheckFixRowSize()
        End If
    End Sub
    ''' <summary>
    ''' Numbers rows in table order, skipping Deleted and Detached rows and, for a Delete action,
    ''' the row passed in. Does nothing without a number column or while already renumbering. Any
    ''' error stops the loop silently, leaving later rows with their old numbers.
    ''' </summary>
    Private Sub Renumber(ByVal iRow As DataRow, ByVal iAction As DataRowAction)
        Dim lic As Integer
        Dim lRow As DataRow
        If mNumbercol = True AndAlso Not mRenumbering Then
            mRenumbering = True
            lic = 0
            Try
                ' The next-row default is refreshed before the loop, from the count that excludes
                ' deleted rows.
                mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
                BExTrace.WriteLine("Renumber: Set Default to " + CInt(mdcoNumberCol.DefaultValue).ToString)
                For Each lRow In mDta.Rows
                    If iAction = DataRowAction.Delete AndAlso lRow Is iRow Then
                    Else
                        If Not lRow.RowState = DataRowState.Deleted AndAlso Not lRow.RowState = DataRowState.Detached Then
                            lic = lic + 1
                        End If
                    End If
                    If Not lRow.RowState = DataRowState.Deleted AndAlso Not lRow.RowState = DataRowState.Detached Then
                        lRow(cNumberColName) = lic
                    End If
                Next lRow
            Catch ex As Exception
            End Try
            mRenumbering = False
        End If

    End Sub

    ''' <summary>
    ''' Counts rows that are neither Deleted nor Detached. The result is only assigned after the
    ''' loop, so an exception during counting returns 0 instead of a partial count.
    ''' </summary>
    Private Function VisibleRowCount() As Integer
        Dim lRow As DataRow
        VisibleRowCount = 0
        Dim lic As Integer = 0
        Try
            For Each lRow In mDta.Rows
                If Not lRow.RowState = DataRowState.Deleted And Not lRow.RowState = DataRowState.Detached Then
                    lic = lic + 1
                End If
            Next lRow
            VisibleRowCount = lic
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Applies only with a positive MAXROW. Reaching the cap locks the style and grid only when
    ''' MAXROW equals mMinRows; falling below the cap always unlocks both.
    ''' </summary>
    Private Sub CheckFixRowSize()
        If mMaxRows > 0 Then
            If VisibleRowCount() >= mMaxRows Then
                If mMaxRows = mMinRows Then
                    mDTS.ReadOnly = True
                    DataGrid1.ReadOnly = True
                End If
            Else
                mDTS.ReadOnly = False
                DataGrid1.ReadOnly = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Only traces the action; it neither blocks nor changes the row.
    ''' </summary>
    Private Sub mDta_RowChanging(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowChanging
        BExTrace.Write("Row Changing " + e.Action.ToString)
    End Sub

    ''' <summary>
    ''' DataGrid subclass that intercepts some key messages before the base grid handles them. When
    ''' mMode is True, the overrides return False for the key combinations they test. In the preview
    ''' method that lets the message go on with normal processing; in the command and dialog methods
    ''' it marks the key as not handled by the grid. Every other key goes to the base
    ''' implementation.
    ''' </summary>
    Friend Class DTG
        Inherits DataGrid
        ''' <summary>
        ''' When False, every test except the first one in ProcessKeyPreview is skipped and keys
        ''' reach the base grid.
        ''' </summary>
        Public mMode As Boolean = True

        Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
            ' Returning True here ends preview handling for this message, so a matching key never
            ' reaches the grid's own key processing.
            If m.Msg = 257 Then
                If (((m.LParam.ToInt32 And 16711680) = 983040)) Then
                    Return True
                End If
            End If
            If mMode And (m.Msg = 260 Or m.Msg = 261) Then
                If (m.LParam.ToInt32 = 558891009 Or m.LParam.ToInt32 = -514850815) Then 'CursorUp oder CursorDown
                    Return False
                End If
            End If
            ' Passes on, rather than handling, the keys named by the comment below only while
            ' Control is held.
            If (mMode And (m.Msg = 256) Or (m.Msg = 257) Or (m.Msg = 260) Or (m.Msg = 261)) Then
                If (((m.LParam.ToInt32 And 16711680) = 5242880) Or ((m.LParam.ToInt32 And 16711680) = 4718592)) Then ' Home oder End
                    If (Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
                        Return False
                    End If
                End If
            End If
            Return MyBase.ProcessKeyPreview(m)


        End Function

        Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' Control with the matching key is left unprocessed so it can move on to other
            ' handlers.
            If (mMode And ((msg.Msg = 257) Or (msg.Msg = 256))) Then 'tab
                If (((msg.LParam.ToInt32 And 16711680) = 5242880)) Then
                    If (keyData And Keys.Control) <> 0 Then
                        Return False
                    End If
                End If
            End If
            If (mMode And ((msg.Msg = 260) Or (msg.Msg = 261))) Then
                If (((msg.LParam.ToInt32 And 16711680) = 5242880)) Then
                    Return False
                End If
            End If

            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' Any key pressed with Alt skips the grid's dialog-key handling.
            If mMode And (keyData And Keys.Alt) <> 0 Then
                Return False
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function
    End Class

    ''' <summary>
    ''' Implemented by column styles that can move keyboard focus into their own editing control;
    ''' DataGrid1_KeyDown calls it when Space is pressed in such a column.
    ''' </summary>
    Friend Interface IFocusCell
        Sub SetFocus()
    End Interface

End Class
