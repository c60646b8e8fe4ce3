''' <summary>
''' The F4 value help: the "..." of the F4 text box and of the F4TEXT grid column, through a dialog
''' delegate and through the StartF4 event, and values spread over several paths.
''' </summary>
Public Class F4Tests

    ''' <summary>
    ''' The element must be named F. It is wrapped in an l layout and bound to iData.
    ''' </summary>
    Private Shared Function F4Box(ByVal iElement As String, ByVal iData As XmlDocument) As BExBCXPathBoundTextBoxF4
        Return Find(Of BExBCXPathBoundTextBoxF4)(Configured("<l>" & iElement & "</l>", iData), "F")
    End Function

    <Fact>
    Public Sub DialogDelegateAndStartF4FillTheTextBox()
        Dim lKey = NewKey()
        Dim lData = Xml("<d f='old'/>")
        ' A fresh value key keeps this run's registry value apart from any other.
        Dim lBox = F4Box("<textf4 NAME='F' XPATH='@f' SETGETID='" & lKey & "'/>", lData)
        Dim lAsked As String = Nothing
        ' The delegate gets the box's current text, and its return value becomes the new text.
        lBox.F4DialogRequest = Function(iValue, iParent)
                                   lAsked = iValue
                                   Return "chosen"
                               End Function
        ' Single also checks that the box has exactly one button.
        lBox.Controls.OfType(Of Button)().Single().PerformClick()
        Assert.Equal("old", lAsked)
        Assert.Equal("chosen", lData.DocumentElement.GetAttribute("f"))
        ' The chosen value reaches the XML and the registry on the click itself, with no commit
        ' call.
        Assert.Equal("chosen", Stored(lKey))

        ' With no delegate, the click raises StartF4 with the inner text box. What the handler
        ' writes there takes the same way into the XML and the registry.
        lBox.F4DialogRequest = Nothing
        AddHandler lBox.StartF4, Sub(iSender, iTextBox) iTextBox.Text = "from event"
        lBox.Controls.OfType(Of Button)().Single().PerformClick()
        Assert.Equal("from event", lData.DocumentElement.GetAttribute("f"))
        Assert.Equal("from event", Stored(lKey))

        ' The "stale" text is replaced by what the node holds, and the node is not overwritten
        ' with it.
        Dim lStale As New BExBCXPathBoundTextBoxF4 With {.Text = "stale"}
        lStale.XPathSetXPathRetrieving("@f", lData.DocumentElement, Nothing)
        Assert.Equal("from event", lStale.Text)
        Assert.Equal("from event", lData.DocumentElement.GetAttribute("f"))
    End Sub

    <Fact>
    Public Sub SeparatedValuesSpreadOverTheWritablePaths()
        Dim lData = Xml("<d a='1' b='ro' c='3'/>")
        Dim lBox = F4Box("<textf4 NAME='F' XPATHSEPARATOR=';' XPATH1='@a' XPATH2='@b' XPATH2TYPE='READONLY' XPATH3='@c'/>", lData)
        ' The READONLY @b is left out of the shown text.
        Assert.Equal("1;3", lBox.Text)
        lBox.Text = "x;y"
        Assert.Equal("<d a=""x"" b=""ro"" c=""y"" />", lData.OuterXml)
        ' With fewer parts than writable paths, only @a changes, and @c keeps y.
        lBox.Text = "z"
        Assert.Equal("<d a=""z"" b=""ro"" c=""y"" />", lData.OuterXml)
        ' Parts beyond the writable paths, here r, are dropped.
        lBox.Text = "p;q;r"
        Assert.Equal("<d a=""p"" b=""ro"" c=""q"" />", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub MissingSeparatedNodeReadsEmpty()
        Dim lData = Xml("<d c='3'/>")
        ' A two-character separator with a missing @a reads as empty before "--".
        Dim lBox = F4Box("<textf4 NAME='F' XPATHSEPARATOR='--' XPATH1='@a' XPATH2='@c'/>", lData)
        Assert.Equal("--3", lBox.Text)
        ' Reading the missing node created it with an empty value.
        Assert.Equal("<d c=""3"" a="""" />", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub GridColumnValueHelpReachesRowAndDefault()
        Dim lKey = NewKey()
        Dim lData = Xml("<d client='C1'><r k='1' v='a'/><r k='2' v='b'/></d>")
        ' The READONLY first path of V is the document-level @client, and the second is the row's
        ' @v.
        Dim lGrid = ShownGrid("<grid NAME='G'><column NAME='K' XPATH='r[$ROWINDEX]/@k'/>" &
                              "<column NAME='V' TYPE='F4TEXT' XPATHSEPARATOR=':' XPATH1='@client' XPATH1TYPE='READONLY' XPATH2='r[$ROWINDEX]/@v' SETGETID='" & lKey & "'/></grid>", lData)
        Dim lDataGrid = DataGridOf(lGrid)
        Dim lStyle = CType(lDataGrid.TableStyles(0).GridColumnStyles("V"), BExDataGridStyleF4Help)
        Dim lAsked As String = Nothing
        lStyle.F4DialogRequest = Function(iValue, iParent)
                                     lAsked = iValue
                                     Return "chosen"
                                 End Function
        ' This is row 1, column V. DoEvents lets the cell's edit control and button appear.
        lDataGrid.CurrentCell = New DataGridCell(1, 1)
        Application.DoEvents()
        ' Only one button of the grid's controls is visible at this point.
        lDataGrid.Controls.OfType(Of Button)().Single(Function(b) b.Visible).PerformClick()
        ' The dialog is offered the READONLY client joined with the row's v: "C1" & ":" & "b".
        Assert.Equal("C1:b", lAsked)
        Assert.Equal("chosen", lGrid.DataTable.Rows(1)("V"))
        ' The chosen value also becomes the column's default and is stored under the SETGETID key.
        Assert.Equal("chosen", lGrid.DataTable.Columns("V").DefaultValue)
        Assert.Equal("chosen", Stored(lKey))

        lStyle.F4DialogRequest = Nothing
        AddHandler lStyle.StartF4, Sub(iSender, iTextBox) iTextBox.Text = "from event"
        lDataGrid.CurrentCell = New DataGridCell(0, 1)
        Application.DoEvents()
        Threading.Thread.Sleep(1)
        lDataGrid.Controls.OfType(Of Button)().Single(Function(b) b.Visible).PerformClick()
        Assert.Equal("from event", lGrid.DataTable.Rows(0)("V"))
        ' Only opening another cell after a commit stores nothing.
        lDataGrid.CurrentCell = New DataGridCell(1, 1)
        lDataGrid.CurrentCell = New DataGridCell(1, 0)
        Assert.Equal("from event", Stored(lKey))
        ' The commit writes both rows' V back into their v attributes, and @client stays as it
        ' was.
        CType(lGrid, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("<d client=""C1""><r k=""1"" v=""from event"" /><r k=""2"" v=""chosen"" /></d>", lData.OuterXml)
    End Sub
End Class
