Imports Microsoft.Win32

''' <summary>
''' What the tests share: XML from text, a shown form for controls that need handles, typing as
''' the user does it, and the registry as the library leaves it.
''' </summary>
Public Module Helpers
    Public Const BiNamespace As String = "urn:dramevel:bi"

    Public Function Xml(ByVal iText As String) As XmlDocument
        Dim lDoc As New XmlDocument
        lDoc.LoadXml(iText)
        Return lDoc
    End Function

    Public Function NSMgr(ByVal iDoc As XmlDocument) As XmlNamespaceManager
        Dim lNSMgr As New XmlNamespaceManager(iDoc.NameTable)
        lNSMgr.AddNamespace("bi", BiNamespace)
        Return lNSMgr
    End Function

    ''' <summary>
    ''' Puts the controls on a shown form, so that they have handles as on the user's screen.
    ''' </summary>
    Public Function Shown(ByVal ParamArray iControls As Control()) As Form
        Dim lForm As New Form With {.Size = New Size(900, 700)}
        lForm.Controls.AddRange(iControls)
        lForm.Show()
        Application.DoEvents()
        Return lForm
    End Function

    ''' <summary>
    ''' Types iText into the control through its message loop, one WM_CHAR a character.
    ''' </summary>
    Public Sub TypeInto(ByVal iControl As Control, ByVal iText As String)
        Dim lWndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each lChar As Char In iText
            lWndProc.Invoke(iControl, New Object() {Message.Create(iControl.Handle, &H102, New IntPtr(AscW(lChar)), IntPtr.Zero)})
        Next
    End Sub

    ''' <summary>
    ''' Builds a configurable control from a layout over a data document, as a caller does.
    ''' </summary>
    Public Function Configured(ByVal iLayout As String, ByVal iData As XmlDocument, Optional ByVal iArgs As Hashtable = Nothing) As BExConfigurableControl
        Dim lControl As New BExConfigurableControl
        lControl.Init(Xml(iLayout).DocumentElement, iData.DocumentElement, False, NSMgr(iData), Nothing, iArgs)
        Return lControl
    End Function

    ''' <summary>
    ''' A column grid from its config, shown and bound to the data's rows.
    ''' </summary>
    Public Function ShownGrid(ByVal iConfig As String, ByVal iData As XmlDocument) As BExBCXPathBoundColumnGrid
        Dim lGrid As New BExBCXPathBoundColumnGrid
        lGrid.ConfigNode = Xml(iConfig).DocumentElement
        lGrid.ExecLoad()
        Shown(lGrid)
        CType(lGrid, IBExBCXPathBoundControl).XPathSetXPathData(iData.DocumentElement, Nothing, True)
        Return lGrid
    End Function

    ''' <summary>
    ''' A plain DataGrid over iTable, its one column shown through iStyle.
    ''' </summary>
    Public Function ShownDataGrid(ByVal iTable As DataTable, ByVal iStyle As DataGridColumnStyle) As DataGrid
        Dim lTableStyle As New DataGridTableStyle With {.MappingName = iTable.TableName}
        lTableStyle.GridColumnStyles.Add(iStyle)
        Dim lDataGrid As New DataGrid
        lDataGrid.TableStyles.Add(lTableStyle)
        lDataGrid.DataSource = iTable
        Shown(lDataGrid)
        Return lDataGrid
    End Function

    Public Function DataGridOf(ByVal iGrid As Control) As DataGrid
        Return iGrid.Controls.OfType(Of DataGrid)().Single()
    End Function

    Public Function Find(Of T As Control)(ByVal iParent As Control, ByVal iName As String) As T
        Return CType(iParent.Controls.Find(iName, True)(0), T)
    End Function

    ''' <summary>
    ''' The value under Software\BExControls (the stand-in's application key), or Nothing.
    ''' </summary>
    Public Function Stored(ByVal iValueKey As String) As String
        Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\BExControls")
            If lKey Is Nothing Then Return Nothing
            Return CStr(lKey.GetValue(iValueKey))
        End Using
    End Function

    Public Sub Store(ByVal iValueKey As String, ByVal iValue As String)
        Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\BExControls")
            lKey.SetValue(iValueKey, iValue)
        End Using
    End Sub

    ''' <summary>
    ''' A registry value key of its own for each test.
    ''' </summary>
    Public Function NewKey() As String
        Return "T" & Guid.NewGuid().ToString("N")
    End Function
End Module
