' Provides two grid column styles that float an editing control over the current cell: a drop-down
' list column and a text box with a "..." lookup button. The grid calls Edit, which loads the cell
' value into the hosted control, positions and shows it, and only then attaches the change
' handlers, so loading a value never counts as a user edit. The handlers write each change
' straight into the row and set isEditing. Commit hides the controls and detaches the handlers; if
' isEditing is set, it writes the value again and calls RegSetValue, which can store it in the
' registry and as the DataTable column default. Paint draws the stored text itself whenever no
' control covers the cell.
Option Strict On

Public Class BExDataGridStyleDropDown
    Inherits Windows.Forms.DataGridColumnStyle
    Implements IBExBCRegSetGet, BExColumnGrid.IFocusCell

    ''' <summary>
    ''' Set by the change handler and cleared by Commit and Abort, so Commit writes back only after
    ''' a real selection change.
    ''' </summary>
    Private isEditing As New Boolean
    ''' <summary>
    ''' Edit captures the currency manager and row here because the SelectedIndexChanged handler has
    ''' no row arguments of its own.
    ''' </summary>
    Protected oCurrMang As System.Windows.Forms.CurrencyManager
    Protected oRowNum As Integer

    ''' <summary>
    ''' Abort hides the combo and detaches its handler without writing anything back; values already
    ''' pushed by the change handler stay in the row.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        Me.isEditing = False
        Me.ComboBox.Visible = False
        RemoveHandler Me.mComboBox.SelectedIndexChanged, AddressOf Me.mComboBoxValueChanged
        Me.Invalidate()
    End Sub

    Private WithEvents mComboBox As BExControls.BExBCDataBoundComboBox

    Public ReadOnly Property ComboBox() As Windows.Forms.ComboBox
        Get
            Return Me.mComboBox
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        Me.mComboBox = New BExControls.BExBCDataBoundComboBox
        Me.mComboBox.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
        Me.mComboBox.Visible = False
    End Sub

    ''' <summary>
    ''' True only while the change handler calls ColumnStartedEditing; if Edit runs during that
    ''' call, it keeps the combo's new selection instead of reloading the old cell value.
    ''' </summary>
    Dim mInValueChanged As Boolean = False

    ''' <summary>
    ''' Always returns True, so the grid never stays stuck in edit mode; exceptions from the
    ''' registry or the row write are swallowed.
    ''' </summary>
    Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
        Me.mComboBox.Bounds = Rectangle.Empty
        Me.mComboBox.Visible = False
        RemoveHandler Me.mComboBox.SelectedIndexChanged, AddressOf Me.mComboBoxValueChanged
        ' With no selection change since Edit, there is nothing to store, so the row and registry
        ' are left untouched.
        If Not Me.isEditing Then
            Return True
        End If
        Me.isEditing = False
        Try
            ' The key is read before RegSetValue so the same value goes to the registry, the
            ' column default and the row.
            Dim lValue = mComboBox.SelectedKey
            RegSetValue()
            Me.SetColumnValueAtRow(dataSource, rowNum, lValue)
        Catch
        End Try
        Me.Invalidate()
        Return True
    End Function

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        ' The grid may call Edit again without a Commit between; the handler is attached once.
        RemoveHandler Me.mComboBox.SelectedIndexChanged, AddressOf Me.mComboBoxValueChanged
        ' DBNull becomes NullText so the combo receives a string key; the row and currency manager
        ' are kept for the change handler.
        Dim lValue As Object = Me.GetColumnValueAtRow(source, rowNum)
        Dim lStringValue As String
        If lValue Is System.DBNull.Value Then
            lStringValue = Me.NullText
        Else
            lStringValue = CType(lValue, String)
        End If
        oRowNum = rowNum
        oCurrMang = source

        If cellIsVisible Then
            Me.mComboBox.Bounds = New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
            If Not mInValueChanged Then
                Me.mComboBox.SelectedKey = lStringValue
            End If
            Me.mComboBox.Visible = True
            Me.mComboBox.Focus()
            ' The handler is attached last, so setting SelectedKey above does not fire a write
            ' back to the row.
            AddHandler Me.mComboBox.SelectedIndexChanged, AddressOf Me.mComboBoxValueChanged
        Else
            Me.mComboBox.SelectedKey = lStringValue
            Me.mComboBox.Visible = False
        End If
        If (Me.mComboBox.Visible) Then
            ' Repaints the cell area under the combo so stale painted text does not show around
            ' it.
            Me.DataGridTableStyle.DataGrid.Invalidate(bounds)
        End If
    End Sub

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As System.Drawing.Size
        ' Width is a fixed 100 pixels; height follows the combo so an edit row fits the control.
        Return New Size(100, Me.mComboBox.PreferredHeight)
    End Function

    Protected Overrides Function GetMinimumHeight() As Integer
        Return Me.mComboBox.PreferredHeight + 1
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return Me.mComboBox.PreferredHeight + 1
    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        Me.Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        ' Default brushes: red background, blue text.
        Me.Paint(g, bounds, source, rowNum, Brushes.Red, Brushes.Blue, alignToRight)
    End Sub

    ''' <summary>
    ''' The text is drawn one pixel row lower than the cell: for bounds at Y=100 with height 20,
    ''' Offset gives Y=102 and the reduced height gives bottom 120.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim lText As String
        If Not GetColumnValueAtRow(source, rowNum) Is System.DBNull.Value Then
            lText = CStr(GetColumnValueAtRow(source, rowNum))
        Else
            lText = ""
        End If
        Dim lRect As Rectangle = bounds
        g.FillRectangle(backBrush, lRect)
        ' While the combo is shown, its width tracks the painted cell width.
        If Me.mComboBox.Visible Then
            Me.mComboBox.Width = bounds.Width
        End If
        lRect.Offset(0, 2)
        lRect.Height -= 2
        g.DrawString(lText, Me.DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(lRect.X, lRect.Y, lRect.Right, lRect.Bottom))
    End Sub

    ''' <summary>
    ''' Moves the combo from any earlier parent into the new grid's Controls so it can overlay
    ''' cells; a Nothing grid just detaches it.
    ''' </summary>
    Protected Overrides Sub SetDataGridInColumn(ByVal value As Windows.Forms.DataGrid)
        MyBase.SetDataGridInColumn(value)
        If Me.mComboBox.Parent IsNot Nothing Then
            Me.mComboBox.Parent.Controls.Remove(Me.mComboBox)
        End If

        If (Not (value) Is Nothing) Then
            value.Controls.Add(Me.mComboBox)
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected key into the row at once, so the grid shows the choice before Commit,
    ''' which later writes it again and updates the registry.
    ''' </summary>
    Private Sub mComboBoxValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.isEditing = True
        Me.SetColumnValueAtRow(Me.oCurrMang, oRowNum, mComboBox.SelectedKey)
        mInValueChanged = True
        Me.ColumnStartedEditing(mComboBox)
        mInValueChanged = False
    End Sub

    ''' <summary>
    ''' Only hides the combo; the handler stays attached until Commit, Abort or the next Edit
    ''' removes it.
    ''' </summary>
    Protected Overrides Sub ConcedeFocus()
        Me.mComboBox.Visible = False
    End Sub

    Private Sub mComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mComboBox.KeyDown
        ' In the Keys enumeration ShiftKey (16) Or RButton (2) equals Menu (18), so this matches
        ' the Alt key itself reported with the Alt modifier, and it toggles the list.
        If e.Alt AndAlso e.KeyData = (System.Windows.Forms.Keys.ShiftKey Or System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.RButton) Then
            If Not Me.mComboBox.DroppedDown Then
                Me.mComboBox.DroppedDown = True
            Else
                Me.mComboBox.DroppedDown = False
            End If
        End If
        ' Subtracting Control from KeyData leaves Space only for Ctrl+Space, which opens the list.
        If (CInt(e.KeyData) - CInt(Keys.Control) = CInt(Keys.Space) AndAlso e.Control) Then
            Me.mComboBox.DroppedDown = True
            Me.mComboBox.Focus()
        End If
        ' Matches Ctrl+Shift with OemBackslash: moves the selection up one and opens the list, or
        ' plays the error sound at the first item.
        If (CInt(e.KeyData) - CInt(Keys.Control) - CInt(Keys.Shift) = CInt(Keys.OemBackslash)) Then
            If 0 < Me.mComboBox.SelectedIndex Then
                Me.mComboBox.SelectedIndex -= 1
                Me.mComboBox.Focus()
                Me.mComboBox.DroppedDown = True
            Else
                BExAccessibility.PlaySound(BExAccessibility.EnumBCSounds.Error_Sound)
            End If

        End If

        ' F16 (127) Or F17 (128) is 255, so the mask keeps the low key code and drops the modifier
        ' bits; Down (40) matches with or without Shift, Ctrl or Alt.
        If (e.KeyData And (Keys.F17 Or Keys.F16)) = Keys.Down Then
            ' Below the last item the combo's own Down handling moves the selection; only the last
            ' item gets the Ok sound.
            If mComboBox.Items.Count - 1 > mComboBox.SelectedIndex Then
                BExTrace.WriteLine("DOWN & " & mComboBox.SelectedIndex.ToString())
            Else
                BExAccessibility.PlaySound(BExAccessibility.EnumBCSounds.Ok_Sound)
            End If
        End If
        If (e.KeyData And (Keys.F17 Or Keys.F16)) = Keys.Up Then
            If 0 < Me.mComboBox.SelectedIndex Then
                Me.mComboBox.SelectedIndex -= 1
                Me.mComboBox.Focus()
                ' Marked handled so the combo does not process Up as well after this step.
                e.Handled = True
                Exit Sub
            Else
                BExAccessibility.PlaySound(BExAccessibility.EnumBCSounds.Error_Sound)
            End If
        End If

    End Sub

    Public Sub RegGetValue() Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegGetValue

    End Sub

    ''' <summary>
    ''' Only stores the keys and marks registry use as set up; unlike the F4 column it reads no
    ''' stored value.
    ''' </summary>
    Public Sub RegGetValue(iRegKeyAppKey As String, iRegKeyValueKey As String, Optional iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegGetValue
        mRegKeyAppKey = iRegKeyAppKey
        mRegKeyValueKey = iRegKeyValueKey
        mRegMode = iRegMode
        mRegInit = True
    End Sub

    Private mRegKeyAppKey As String
    Public Property RegKeyAppKey As String Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegKeyAppKey
        Get
            Return mRegKeyAppKey
        End Get
        Set(Value As String)
            mRegKeyAppKey = Value
        End Set
    End Property

    Private mRegKeyValueKey As String
    Public Property RegKeyValueKey As String Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegKeyValueKey
        Get
            Return mRegKeyValueKey
        End Get
        Set(Value As String)
            mRegKeyValueKey = Value
        End Set
    End Property

    Private mRegMode As BExControlsConst.EnumRegMode
    Public Property RegMode As BExControlsConst.EnumRegMode Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegMode
        Get
            Return mRegMode
        End Get
        Set(value As BExControlsConst.EnumRegMode)
            mRegMode = value
        End Set
    End Property

    Dim mRegInit As Boolean = False
    ''' <summary>
    ''' The registry write needs the overload above to have run, a non-empty app key and a mode
    ''' other than no_reg or no_regset; the column default is set in every case.
    ''' </summary>
    Public Sub RegSetValue() Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegSetValue
        If mRegInit AndAlso Not mRegKeyAppKey Is Nothing AndAlso
        mRegKeyAppKey.Length > 0 AndAlso
        Not (RegMode = BExControlsConst.EnumRegMode.no_reg OrElse RegMode = BExControlsConst.EnumRegMode.no_regset) Then
            BExRegistryServices.RegistrySet(RegKeyAppKey, mRegKeyValueKey, mComboBox.SelectedKey)
        End If
        Try
            ' Only a DataTable source gets the default; a missing MappingName column throws and is
            ' swallowed.
            If TypeOf (DataGridTableStyle.DataGrid.DataSource) Is DataTable Then
                DirectCast(DataGridTableStyle.DataGrid.DataSource, DataTable).Columns(MappingName).DefaultValue = mComboBox.SelectedKey
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BExDataGridStyleDropDown_WidthChanged(sender As Object, e As EventArgs) Handles Me.WidthChanged
        ' Keeps the combo as wide as the column.
        mComboBox.Width = Me.Width
    End Sub

    Private Sub mComboBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mComboBox.KeyPress
        If e.KeyChar = "A" Then
            BExTrace.WriteLine("A")
        End If
    End Sub

    ''' <summary>
    ''' Focuses the combo even when hidden; the F4 column checks visibility first.
    ''' </summary>
    Private Sub FocusCell() Implements BExColumnGrid.IFocusCell.SetFocus
        mComboBox.Focus()
    End Sub

End Class


#Region "F4Help"

''' <summary>
''' Lookup column: a text box plus a "..." button; the button either raises StartF4 or calls
''' F4DialogRequest, and the result is written into the row.
''' </summary>
Public Class BExDataGridStyleF4Help
    Inherits Windows.Forms.DataGridColumnStyle
    Implements IBExBCRegSetGet, BExControls.IBExBCRestriction, BExColumnGrid.IFocusCell

    Private isEditing As New Boolean
    Private mF4Button As System.Windows.Forms.Button
    Private mF4Text As BExBCTextBox
    Private mCurrMang As System.Windows.Forms.CurrencyManager
    Private mRowNum As Integer
    Private mColumn As System.Data.DataColumn

    ''' <summary>
    ''' Time of the last completed lookup; it starts at the earliest Date value, so the first click
    ''' always passes the check in mF4ButtonClick.
    ''' </summary>
    Private mBlockTime As Date

    ''' <summary>
    ''' Raised with the hosted text box when no F4DialogRequest is set, so the handler can fill the
    ''' text itself.
    ''' </summary>
    Public Event StartF4(ByVal iSender As Object, ByVal iTextBox As System.Windows.Forms.TextBox)

    Public F4DialogRequest As F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        Me.isEditing = False
        Me.Invalidate()
    End Sub

    Public Sub New()
        MyBase.New()
        Me.mF4Button = New System.Windows.Forms.Button
        Me.mF4Button.Text = "..."
        Me.mF4Button.Visible = False
        Me.mF4Text = New BExBCTextBox
        Me.mF4Text.Text = "..."
        Me.mF4Text.Visible = False
        Me.mF4Text.Size = New Size(300, 20)
    End Sub

    ''' <summary>
    ''' Copies the flag to the text box as well, so a read-only column also blocks typing in the
    ''' hosted control.
    ''' </summary>
    Public Overrides Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(ByVal value As Boolean)

            MyBase.ReadOnly = value
            Me.mF4Text.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' As in the drop-down column: hides both controls, detaches both handlers, writes only after a
    ''' text change, and always returns True.
    ''' </summary>
    Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
        Me.mF4Text.Visible = False
        Me.mF4Button.Visible = False
        RemoveHandler Me.mF4Button.Click, AddressOf Me.mF4ButtonClick
        RemoveHandler Me.mF4Text.TextChanged, AddressOf Me.mF4TextValueChanged

        If Not Me.isEditing Then

            Return True
        End If
        Me.isEditing = False
        Try
            Dim lValue = mF4Text.Text
            RegSetValue()

            Me.SetColumnValueAtRow(dataSource, rowNum, lValue)
        Catch
        End Try
        Me.Invalidate()

        Return True
    End Function

    ''' <summary>
    ''' The text box takes the cell minus the 20-pixel button column.
    ''' </summary>
    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        ' As in the drop-down column: the handlers are attached once, after the text is loaded.
        RemoveHandler Me.mF4Text.TextChanged, AddressOf Me.mF4TextValueChanged
        RemoveHandler Me.mF4Button.Click, AddressOf Me.mF4ButtonClick
        Dim lValue As Object = Me.GetColumnValueAtRow(source, rowNum)
        Dim lStringValue As String
        If lValue Is System.DBNull.Value Then
            lStringValue = Me.NullText
        Else
            lStringValue = CStr(lValue)
        End If
        Me.mRowNum = rowNum
        Me.mCurrMang = source
        If (cellIsVisible) Then
            ' For bounds (0,0,120,22) the text box gets (1,1,96,18) and the button gets
            ' (100,2,20,20).
            Me.mF4Text.Bounds = New Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - 4 - 20, bounds.Height - 4)
            Me.mF4Button.Bounds = New Rectangle(bounds.X + bounds.Width - 22 + 2, bounds.Y + 2, 20, bounds.Height - 2)
            Me.mF4Text.Text = lStringValue
            Me.mF4Text.Visible = True
            Me.mF4Text.BackColor = Color.White
            Me.mF4Button.Visible = True
            Me.mF4Button.BackColor = System.Drawing.SystemColors.Control
            ' Attached after Text is set, so loading the cell value does not count as an edit.
            AddHandler Me.mF4Text.TextChanged, AddressOf Me.mF4TextValueChanged
            AddHandler Me.mF4Button.Click, AddressOf Me.mF4ButtonClick
        Else
            Me.mF4Button.Text = "..."
            Me.mF4Button.Visible = False
            Me.mF4Text.Text = lStringValue
            Me.mF4Text.Visible = False
        End If
        If (Me.mF4Button.Visible) Then
            Me.DataGridTableStyle.DataGrid.Invalidate(bounds)
        End If
        If (Me.mF4Text.Visible) Then
            Me.DataGridTableStyle.DataGrid.Invalidate(bounds)
        End If
    End Sub

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As System.Drawing.Size
        ' Width is a fixed 100 pixels; heights follow the text box plus one pixel.
        Return New Size(100, Me.mF4Text.PreferredHeight + 1)
    End Function

    Protected Overrides Function GetMinimumHeight() As Integer
        Return Me.mF4Text.PreferredHeight + 1
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return Me.mF4Text.PreferredHeight + 1
    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer)
        Me.Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        ' Default brushes: control-colored background, blue text.
        Me.Paint(g, bounds, source, rowNum, SystemBrushes.Control, Brushes.Blue, alignToRight)
    End Sub


    Private Sub ReWidth(ByVal bounds As Rectangle)

    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim lText As String
        If Not GetColumnValueAtRow(source, rowNum) Is System.DBNull.Value Then
            lText = CStr(GetColumnValueAtRow(source, rowNum))
        Else
            lText = ""
        End If

        ReWidth(bounds)

        Dim lRect As Rectangle = bounds
        g.FillRectangle(backBrush, lRect)
        lRect.Offset(0, 2)
        lRect.Height -= 2
        g.DrawString(lText, Me.DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(lRect.X, lRect.Y, lRect.Right, lRect.Bottom))
    End Sub

    ''' <summary>
    ''' Both controls move to the new grid's Controls; a Nothing grid only detaches them.
    ''' </summary>
    Protected Overrides Sub SetDataGridInColumn(ByVal value As System.Windows.Forms.DataGrid)
        MyBase.SetDataGridInColumn(value)
        If Me.mF4Button.Parent IsNot Nothing Then
            Me.mF4Button.Parent.Controls.Remove(Me.mF4Button)
        End If
        If Me.mF4Text.Parent IsNot Nothing Then
            Me.mF4Text.Parent.Controls.Remove(Me.mF4Text)
        End If
        If Not value Is Nothing Then
            value.Controls.Add(Me.mF4Button)
        End If
        If Not value Is Nothing Then
            value.Controls.Add(Me.mF4Text)
        End If
    End Sub

    Public Property Column As DataColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As DataColumn)
            mColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Ticks of the block time minus now are negative once time has passed; at least 1000 ticks,
    ''' which is 0.1 ms, must separate two completed clicks or the click is ignored.
    ''' </summary>
    Private Sub mF4ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lTicks As Long
        lTicks = mBlockTime.Subtract(Date.Now).Ticks
        If lTicks <= -1000 Then
            Me.ColumnStartedEditing(mF4Button)

            If F4DialogRequest Is Nothing Then
                RaiseEvent StartF4(Me, Me.mF4Text)
            Else
                Dim lXmlNode As System.Xml.XmlNode
                Dim lNSMGR As System.Xml.XmlNamespaceManager
                Dim lInputParameter As String = ""
                ' The dialog input is built only for a BExDataColumn; any other column sends just
                ' the current text.
                If TypeOf Me.Column Is BExDataColumn Then
                    Dim lBExDataColumn As BExDataColumn = CType(Me.Column, BExDataColumn)
                    lXmlNode = lBExDataColumn.XmlNode
                    lNSMGR = lBExDataColumn.NSMgr

                    Dim lSeparator As String

                    Trace.Assert(lXmlNode IsNot Nothing)
                    Trace.Assert(lNSMGR IsNot Nothing)

                    ' A missing separator property falls back to ":".
                    lSeparator = CStr(Me.Column.ExtendedProperties("XPATHSEPARATOR"))
                    If lSeparator Is Nothing Then
                        Trace.Fail("Separator is nothing")
                        lSeparator = ":"
                    End If

                    ' Reads XPATH1, XPATH2 and so on up to XPATH100 and stops at the first empty
                    ' one; only entries whose TYPE is READONLY are used. Example: READONLY values
                    ' "A" and "B", one other entry, then none gives "A:B:".
                    For i As Integer = 1 To 100
                        Dim lXPath As String
                        Dim lType As String
                        lXPath = CStr(Me.Column.ExtendedProperties("XPATH" & i.ToString))
                        lType = CStr(Me.Column.ExtendedProperties("XPATH" & i.ToString & "TYPE"))
                        If lXPath = String.Empty Then Exit For
                        If lType = "READONLY" Then
                            lInputParameter &= SelectXPathValue(lXPath, lXmlNode, lNSMGR) & lSeparator
                        End If
                    Next

                Else
                    Trace.Fail("not a type")
                End If
                ' The prefix is joined to the current text, e.g. "A:B:" and "xyz" give "A:B:xyz";
                ' setting Text fires the text handler while it is attached.
                Me.mF4Text.Text = F4DialogRequest(lInputParameter & Me.mF4Text.Text, Nothing)
            End If
            ' Stores the result, writes it to the captured row, then stamps the block time.
            Me.RegSetValue()
            Me.SetColumnValueAtRow(mCurrMang, mRowNum, Me.mF4Text.Text)
            mBlockTime = Date.Now
        End If
    End Sub

    ''' <summary>
    ''' Returns the literal "NULL" for a missing node, an attribute's own value, or else the "value"
    ''' attribute of an element, which XmlElement.GetAttribute returns as an empty string when
    ''' absent.
    ''' </summary>
    Private Function SelectXPathValue(ByVal lXPath As String, ByVal lXml As Xml.XmlNode, ByVal lNSMgr As Xml.XmlNamespaceManager) As String
        Dim lNode As Xml.XmlNode


        lNode = lXml.SelectSingleNode(lXPath, lNSMgr)

        If lNode Is Nothing Then Return "NULL"

        If TypeOf lNode Is Xml.XmlAttribute Then
            Return CType(lNode, Xml.XmlAttribute).Value
        Else
            Return CType(lNode, Xml.XmlElement).GetAttribute("value")
        End If


    End Function

    ''' <summary>
    ''' Writes every text change straight into the row and registry, then restores the caret
    ''' position, which ColumnStartedEditing and Focus can move, so typing continues at the same
    ''' spot.
    ''' </summary>
    Private Sub mF4TextValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim lPos As Integer
        Me.isEditing = True
        Me.RegSetValue()
        Me.SetColumnValueAtRow(mCurrMang, mRowNum, Me.mF4Text.Text)

        lPos = Me.mF4Text.SelectionStart
        Me.mF4Text.Invalidate()
        Me.mF4Button.Invalidate()
        Me.ColumnStartedEditing(mF4Text)
        Me.mF4Text.Focus()
        Me.mF4Text.SelectionStart = lPos

    End Sub

    Protected Overrides Sub ConcedeFocus()
        Me.mF4Text.Visible = False
        Me.mF4Button.Visible = False
    End Sub

    ''' <summary>
    ''' "--/--" marks the absence of a stored value; any other stored text is parsed to the column's
    ''' data type and made its default. A source that is not a DataTable makes the cast throw, and
    ''' the error is swallowed.
    ''' </summary>
    Public Sub RegGetValue() Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegGetValue
        Dim lDefault As String = "--/--"
        Try
            Dim lStored As String

            lStored = BExRegistryServices.RegistryGet(mRegKeyAppKey, mRegKeyValueKey, lDefault)
            If lStored <> lDefault Then
                DirectCast(DataGridTableStyle.DataGrid.DataSource, DataTable).Columns(MappingName).DefaultValue = BExDTA2XMLDoc.ParseType(DirectCast(DataGridTableStyle.DataGrid.DataSource, DataTable).Columns(MappingName).DataType, lStored)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the drop-down column, this overload also loads the stored value at once.
    ''' </summary>
    Public Sub RegGetValue(iRegKeyAppKey As String, iRegKeyValueKey As String, Optional iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegGetValue
        mRegKeyAppKey = iRegKeyAppKey
        mRegKeyValueKey = iRegKeyValueKey
        mRegMode = iRegMode
        mRegInit = True
        RegGetValue()
    End Sub

    Private mRegKeyAppKey As String
    Public Property RegKeyAppKey As String Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegKeyAppKey
        Get
            Return mRegKeyAppKey
        End Get
        Set(Value As String)
            mRegKeyAppKey = Value
        End Set
    End Property

    Private mRegKeyValueKey As String
    Public Property RegKeyValueKey As String Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegKeyValueKey
        Get
            Return mRegKeyValueKey
        End Get
        Set(Value As String)
            mRegKeyValueKey = Value
        End Set
    End Property

    Private mRegMode As BExControlsConst.EnumRegMode
    Public Property RegMode As BExControlsConst.EnumRegMode Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegMode
        Get
            Return mRegMode
        End Get
        Set(value As BExControlsConst.EnumRegMode)
            mRegMode = value
        End Set
    End Property

    Dim mRegInit As Boolean = False
    ''' <summary>
    ''' The column default is updated only inside the registry condition, so no_reg and no_regset
    ''' modes leave it unchanged.
    ''' </summary>
    Public Sub RegSetValue() Implements Global.dramevel.bi.et.common.BExControls.IBExBCRegSetGet.RegSetValue
        If mRegInit AndAlso Not mRegKeyAppKey Is Nothing AndAlso
        mRegKeyAppKey.Length > 0 AndAlso
        Not (RegMode = BExControlsConst.EnumRegMode.no_reg OrElse RegMode = BExControlsConst.EnumRegMode.no_regset) Then
            BExRegistryServices.RegistrySet(RegKeyAppKey, mRegKeyValueKey, mF4Text.Text)
            Try
                If TypeOf (DataGridTableStyle.DataGrid.DataSource) Is DataTable Then
                    DirectCast(DataGridTableStyle.DataGrid.DataSource, DataTable).Columns(MappingName).DefaultValue = mF4Text.Text

                End If
            Catch ex As Exception

            End Try
        End If
    End Sub


    Public Property RestrictionMode() As BExControls.IBExBCRestriction.BExBCRestrictionMode Implements BExControls.IBExBCRestriction.RestrictionMode
        Get
            Return mF4Text.RestrictionMode
        End Get
        Set(ByVal value As BExControls.IBExBCRestriction.BExBCRestrictionMode)
            mF4Text.RestrictionMode = value
        End Set
    End Property

    ''' <summary>
    ''' Values of zero or less are ignored and the previous limit stays.
    ''' </summary>
    Public Property MaxLength As Integer

        Get
            Return mF4Text.MaxLength

        End Get
        Set(value As Integer)
            If value > 0 Then mF4Text.MaxLength = value
        End Set

    End Property

    ''' <summary>
    ''' Uses the same 24-pixel allowance as Edit for the 20-pixel button; the button is placed from
    ''' the text box's left edge.
    ''' </summary>
    Private Sub BExDataGridStyleF4Help_WidthChanged(sender As Object, e As EventArgs) Handles Me.WidthChanged
        mF4Text.Width = Me.Width - 4 - 20
        mF4Button.Left = mF4Text.Left + Me.Width - 22
    End Sub

    ''' <summary>
    ''' Focuses the text box only while it is shown over the cell.
    ''' </summary>
    Private Sub FocusCell() Implements BExColumnGrid.IFocusCell.SetFocus
        If mF4Text.Visible Then mF4Text.Focus()
    End Sub
End Class
#End Region
