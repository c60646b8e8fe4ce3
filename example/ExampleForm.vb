Imports dramevel.bi.et.common.BExControls

''' <summary>
''' The library's example: an input form built from layout.xml over the data file named on the
''' command line (data.xml beside this program's sources by default). Save writes the edits back.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private ReadOnly mConfigurable As New BExConfigurableControl
    Private WithEvents mSave As New Button
    Private ReadOnly mData As New XmlDocument
    Private ReadOnly mLayoutPath As String
    Private ReadOnly mDataPath As String

    Public Sub New(ByVal iLayoutPath As String, ByVal iDataPath As String)
        mLayoutPath = iLayoutPath
        mDataPath = iDataPath
        Text = "BExControls example - " & IO.Path.GetFileName(iDataPath)
        mSave.Text = "Save"
        mSave.Name = "Save"
        Controls.Add(mConfigurable)
        Controls.Add(mSave)
    End Sub

    ''' <summary>
    ''' Init runs at Load, once the controls have handles: under Mono a DataGrid shows only the rows
    ''' that are loaded after that.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim lLayout As New XmlDocument
        lLayout.Load(mLayoutPath)
        mData.Load(mDataPath)
        Dim lNSMgr As New XmlNamespaceManager(mData.NameTable)
        lNSMgr.AddNamespace("bi", "urn:dramevel:bi")
        ' The layout names its picture file relative to its own folder.
        IO.Directory.SetCurrentDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(mLayoutPath)))
        mConfigurable.Init(lLayout.DocumentElement, mData.DocumentElement, False, lNSMgr)
        mSave.Location = New Point(mConfigurable.Width - 80, mConfigurable.Height + 8)
        ClientSize = New Size(mConfigurable.Width, mConfigurable.Height + 40)
        MyBase.OnLoad(e)
    End Sub

    Private Sub mSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mSave.Click
        mConfigurable.ValidateInput()
        mData.Save(mDataPath)
    End Sub

    <STAThread()>
    Public Shared Sub Main(ByVal iArgs As String())
        Dim lFolder As String = IO.Path.GetDirectoryName(GetType(ExampleForm).Assembly.Location)
        Dim lSources As String = IO.Path.GetFullPath(IO.Path.Combine(lFolder, "..", "..", ".."))
        Dim lDataPath As String = If(iArgs.Length > 0, IO.Path.GetFullPath(iArgs(0)), IO.Path.Combine(lSources, "data.xml"))
        Application.Run(New ExampleForm(IO.Path.Combine(lSources, "layout.xml"), lDataPath))
    End Sub
End Class
