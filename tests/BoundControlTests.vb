''' <summary>
''' The XPath-bound controls used on their own, through IBExBCXPathBoundControl, and the paths
''' they create on write.
''' </summary>
Public Class BoundControlTests

    ''' <summary>
    ''' Binding with XPathSetXPathRetrieving reads the attribute into Text at once. Later edits of
    ''' Text go straight into the bound node without a commit.
    ''' </summary>
    <Fact>
    Public Sub TextBoxReadsWritesAndClears()
        Dim lData = Xml("<d><a v='one'/></d>")
        Dim lBox As New BExBCXPathBoundTextBox
        Dim lBound As IBExBCXPathBoundControl = lBox
        lBound.XPathSetXPathRetrieving("a/@v", lData.DocumentElement, Nothing)
        Assert.Equal("one", lBox.Text)
        lBox.Text = "two"
        Assert.Equal("two", lData.SelectSingleNode("d/a/@v").Value)

        ' XPathSetXPathData moves the box to other data but keeps the old path. The new document
        ' has no a/@v, so the text is expected to be empty. The commit then creates both the a
        ' element and an empty v attribute in that document.
        Dim lOther = Xml("<d/>")
        lBound.XPathSetXPathData(lOther.DocumentElement, Nothing, True)
        Assert.Equal("a/@v", lBound.XPath)
        Assert.Equal("", lBox.Text)
        lBound.XPathCommitValue()
        Assert.Equal("<d><a v="""" /></d>", lOther.OuterXml)
    End Sub

    <Fact>
    Public Sub WritesCreateTheMissingPath()
        Dim lData = Xml("<d xmlns:bi='" & BiNamespace & "'><row/></d>")
        Dim lBox As New BExBCXPathBoundTextBox
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPath("row[3]/bi:cell[@name='Q']/@v", lData.DocumentElement, NSMgr(lData))
        lBox.Text = "x"
        Assert.Equal(3, lData.SelectNodes("d/row").Count)
        Assert.Equal("x", lData.SelectSingleNode("d/row[3]/bi:cell[@name='Q']/@v", NSMgr(lData)).Value)
        Assert.Equal(BiNamespace, lData.SelectSingleNode("d/row[3]/*").NamespaceURI)

        ' A path that ends on an element rather than an attribute is expected to store the text in
        ' that element's value attribute. The absolute path /d/text resolves the same from the
        ' context node d.
        Dim lElement As New BExBCXPathBoundTextBox
        CType(lElement, IBExBCXPathBoundControl).XPathSetXPath("/d/text", lData.DocumentElement, Nothing)
        lElement.Text = "as value"
        Assert.Equal("as value", CType(lData.SelectSingleNode("d/text"), XmlElement).GetAttribute("value"))
    End Sub

    ''' <summary>
    ''' The check box reads 'X' as checked and the radio button reads 'true' as checked. Both write
    ''' an empty string when cleared, and the check box writes X when checked again.
    ''' </summary>
    <Fact>
    Public Sub CheckBoxAndRadioButtonStoreXOrEmpty()
        Dim lData = Xml("<d c='X' r='true'/>")
        Dim lCheck As New BExBCXPathBoundCheckBox
        Dim lRadio As New BExBCXPathBoundRadioButton
        CType(lCheck, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@c", lData.DocumentElement, Nothing)
        CType(lRadio, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@r", lData.DocumentElement, Nothing)
        Assert.True(lCheck.Checked)
        Assert.True(lRadio.Checked)
        lCheck.Checked = False
        lRadio.Checked = False
        Assert.Equal("<d c="""" r="""" />", lData.OuterXml)
        lCheck.Checked = True
        Assert.Equal("X", lData.DocumentElement.GetAttribute("c"))

        ' A missing node leaves the state as it is.
        CType(lCheck, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@none", lData.DocumentElement, Nothing)
        Assert.True(lCheck.Checked)
    End Sub

    ''' <summary>
    ''' The plain drop-down box matches the stored value against the item texts, so 'beta' selects
    ''' index 1. Choosing index 0 writes the item text 'alpha' back.
    ''' </summary>
    <Fact>
    Public Sub DropDownBoxGoesByText()
        Dim lData = Xml("<d v='beta'/>")
        Dim lBox As New BExBCXPathBoundDropDownBox
        lBox.Items.AddRange(New Object() {"alpha", "beta"})
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@v", lData.DocumentElement, Nothing)
        Assert.Equal(1, lBox.SelectedIndex)
        lBox.SelectedIndex = 0
        Assert.Equal("alpha", lData.DocumentElement.GetAttribute("v"))
    End Sub

    ''' <summary>
    ''' The second drop-down box matches on the ValueMember column, so k2 shows the caption 'Second'
    ''' and choosing row 0 writes key k1. Binding to a missing node leaves SelectedKey empty.
    ''' </summary>
    <Fact>
    Public Sub DropDownBox2GoesByKey()
        Dim lData = Xml("<d v='k2'/>")
        Dim lTable As New DataTable
        lTable.Columns.Add("KEY")
        lTable.Columns.Add("CAPTION")
        lTable.Rows.Add("k1", "First")
        lTable.Rows.Add("k2", "Second")
        Dim lBox As New BExBCXPathBoundDropDownBox2 With {.DataSource = lTable, .ValueMember = "KEY", .DisplayMember = "CAPTION"}
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@v", lData.DocumentElement, Nothing)
        Assert.Equal("Second", lBox.Text)
        lBox.SelectedIndex = 0
        Assert.Equal("k1", lData.DocumentElement.GetAttribute("v"))
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@none", lData.DocumentElement, Nothing)
        Assert.Equal("", lBox.SelectedKey)
    End Sub

    ''' <summary>
    ''' Text edits reach the document at once, but the registry is untouched until XPathCommitValue.
    ''' The commit stores the value under the key and the history under the key plus _HISTORY. With
    ''' one entry, the history equals that value.
    ''' </summary>
    <Fact>
    Public Sub HistoryComboBoxCommitsValueAndHistory()
        Dim lKey = NewKey()
        Dim lData = Xml("<d h='first'/>")
        Dim lBox As New BExBCXPathBoundHistoryComboBox With {.RegKeyAppKey = "BExControls", .RegKeyValueKey = lKey}
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("@h", lData.DocumentElement, Nothing)
        Assert.Equal("first", lBox.Text)
        lBox.Text = "second"
        Assert.Equal("second", lData.DocumentElement.GetAttribute("h"))
        Assert.Null(Stored(lKey))
        CType(lBox, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("second", Stored(lKey))
        Assert.Equal("second", Stored(lKey & "_HISTORY"))
    End Sub

    ''' <summary>
    ''' The F4 box starts empty. Binding replaces text typed beforehand with the document's value
    ''' attribute and leaves that attribute unchanged. For e, which has no value attribute, the
    ''' element's content is shown instead.
    ''' </summary>
    <Fact>
    Public Sub F4TextBoxReadsTheDocumentAndWritesEdits()
        Dim lData = Xml("<d><f value='doc'/><e>inner</e></d>")
        Dim lBox As New BExBCXPathBoundTextBoxF4
        Assert.Equal("", lBox.Text)
        lBox.Text = "typed before binding"
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("f", lData.DocumentElement, Nothing)
        Assert.Equal("doc", lBox.Text)
        Assert.Equal("doc", CType(lData.SelectSingleNode("d/f"), XmlElement).GetAttribute("value"))
        lBox.Text = "edited"
        Assert.Equal("edited", CType(lData.SelectSingleNode("d/f"), XmlElement).GetAttribute("value"))
        CType(lBox, IBExBCXPathBoundControl).XPathSetXPathRetrieving("e", lData.DocumentElement, Nothing)
        Assert.Equal("inner", lBox.Text)
    End Sub

    <Fact>
    Public Sub ColumnGridLoadsAndWritesRows()
        Dim lGrid As New BExBCXPathBoundColumnGrid
        lGrid.ConfigNode = Xml("<grid NAME='G'><column NAME='A' XPATH='r[$ROWINDEX]/@a'/></grid>").DocumentElement
        lGrid.ExecLoad()
        Dim lData = Xml("<d><r a='1'/><r a='2'/></d>")
        CType(lGrid, IBExBCXPathBoundControl).XPathSetXPathRetrieving("", lData.DocumentElement, Nothing)
        Assert.Equal(New Object() {"1", "2"}, lGrid.DataTable.Rows.Cast(Of DataRow).Select(Function(r) r("A")).ToArray())
        lGrid.DataTable.Rows(1)("A") = "changed"
        lGrid.DataTable.Rows.Add("3")
        CType(lGrid, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("<d><r a=""1"" /><r a=""changed"" /><r a=""3"" /></d>", lData.OuterXml)
    End Sub

    ''' <summary>
    ''' A second HighLightOn before HighLightOff must not replace the saved colour, because Off is
    ''' expected to bring back Azure.
    ''' </summary>
    <Fact>
    Public Sub HighLightAndBack()
        Dim lDropDown As New BExBCXPathBoundDropDownBox With {.BackColor = Color.Azure}
        lDropDown.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.HighLightOn)
        Assert.NotEqual(Color.Azure, lDropDown.BackColor)
        lDropDown.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.HighLightOn)
        lDropDown.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.HighLightOff)
        Assert.Equal(Color.Azure, lDropDown.BackColor)

        ' On the F4 text box, only the inner text box changes colour; the button keeps its own.
        Dim lF4 As New BExBCXPathBoundTextBoxF4
        Dim lInner = lF4.Controls.OfType(Of TextBox)().Single()
        Dim lButton = lF4.Controls.OfType(Of Button)().Single()
        Dim lBefore = lInner.BackColor
        Dim lButtonBefore = lButton.BackColor
        lF4.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.HighLightOn)
        Assert.NotEqual(lBefore, lInner.BackColor)
        Assert.Equal(lButtonBefore, lButton.BackColor)
        lF4.HighLight(IBExBCHighlightControl.BExBCHighLightStyle.HighLightOff)
        Assert.Equal(lBefore, lInner.BackColor)
    End Sub
End Class
