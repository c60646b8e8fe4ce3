''' <summary>
''' The query-view-xor-query panel: loading, switching mode, validation, what a commit leaves in the
''' XML, its F4 buttons and its registry keys.
''' </summary>
Public Class QueryViewTests

    ''' <summary>
    ''' The panel is shown before it is bound to bi:ps, so it has handles as on a screen when the
    ''' data arrives.
    ''' </summary>
    Private Shared Function Panel(ByVal iData As XmlDocument) As BExBCXPathBoundQUQV
        Dim lPanel As New BExBCXPathBoundQUQV
        Shown(lPanel)
        CType(lPanel, IBExBCXPathBoundControl).XPathSetXPathRetrieving("bi:ps", iData.DocumentElement, NSMgr(iData))
        Return lPanel
    End Function

    ''' <summary>
    ''' It collects every param element by local name, whatever its prefix, in document order.
    ''' Asserts therefore compare the order too.
    ''' </summary>
    Private Shared Function Params(ByVal iData As XmlDocument) As String
        Return String.Join(",", iData.SelectNodes("//*[local-name()='param']").Cast(Of XmlElement).Select(Function(e) e.GetAttribute("name") & "=" & e.GetAttribute("value")))
    End Function

    ''' <summary>
    ''' {0} is the mode held in bi:ps's value, and {1} is its param children.
    ''' </summary>
    Private Const cData As String = "<d xmlns:bi='" & BiNamespace & "'><bi:ps value='{0}'>{1}</bi:ps></d>"

    <Fact>
    Public Sub LoadsViewOrQueryAndCube()
        Dim lView = Panel(Xml(String.Format(cData, "QUERY_VIEW", "<bi:param name='QUERY_VIEW' value='V1'/>")))
        Assert.True(lView.rbtView.Checked)
        Assert.Equal("V1", lView.txtViewName.Text)
        ' In view mode, the query name box is disabled.
        Assert.False(lView.txtQueryName.Enabled)

        Dim lQuery = Panel(Xml(String.Format(cData, "QUERY", "<bi:param name='QUERY' value='Q1'/><bi:param name='INFOCUBE' value='C1'/>")))
        Assert.True(lQuery.rbtQuery.Checked)
        Assert.Equal("Q1", lQuery.txtQueryName.Text)
        Assert.Equal("C1", lQuery.txtCubeName.Text)
        ' In query mode, the cube box is enabled and the view box is disabled.
        Assert.True(lQuery.txtCubeName.Enabled)
        Assert.False(lQuery.txtViewName.Enabled)

        ' An empty mode with no params falls back to view mode.
        Dim lNeither = Panel(Xml(String.Format(cData, "", "")))
        Assert.True(lNeither.rbtView.Checked)
        Assert.True(lNeither.txtViewName.Enabled)
    End Sub

    <Fact>
    Public Sub SwitchingModeLeavesOnlyThatModesParameters()
        Dim lData = Xml(String.Format(cData, "QUERY_VIEW", "<bi:param name='QUERY_VIEW' value='V1'/>"))
        Dim lPanel = Panel(lData)
        lPanel.rbtQuery.PerformClick()
        lPanel.txtQueryName.Text = "Q1"
        ' Query mode with only a query name leaves the XML untouched, so the view parameter stays.
        Assert.Equal("QUERY_VIEW=V1", Params(lData))
        lPanel.txtCubeName.Text = "C1"
        ' Once the cube name is typed as well, the mode flips to QUERY, and the params become
        ' QUERY then INFOCUBE in place of the view one.
        Assert.Equal("QUERY", lData.DocumentElement.FirstChild.Attributes("value").Value)
        Assert.Equal("QUERY=Q1,INFOCUBE=C1", Params(lData))
        lPanel.txtQueryName.Text = "Q2"
        Assert.Equal("QUERY=Q2,INFOCUBE=C1", Params(lData))

        ' Switching back rewrites the mode at once. It restores QUERY_VIEW from the still-filled
        ' view box and drops both query params.
        lPanel.rbtView.PerformClick()
        Assert.Equal("QUERY_VIEW", lData.DocumentElement.FirstChild.Attributes("value").Value)
        Assert.Equal("QUERY_VIEW=V1", Params(lData))
        lPanel.txtViewName.Text = "V2"
        Assert.Equal("QUERY_VIEW=V2", Params(lData))
    End Sub

    ''' <summary>
    ''' In view mode, only the view name counts, and a lone space passes. In query mode, both query
    ''' and cube are needed, and a query of one space fails even with view and cube filled.
    ''' </summary>
    <Theory>
    <InlineData(False, "", "", "", False)>
    <InlineData(True, "V", " ", "C", False)>
    <InlineData(True, "", "Q", "", False)>
    <InlineData(True, "", "Q", "C", True)>
    <InlineData(False, "", "Q", "", False)>
    <InlineData(False, " ", "", "", True)>
    Public Sub ValidateInputAsksForTheActiveModesFields(ByVal iQueryMode As Boolean, ByVal iView As String, ByVal iQuery As String, ByVal iCube As String, ByVal iValid As Boolean)
        ' Neither shown nor bound: ValidateInput judges the three boxes and the mode alone.
        Dim lPanel As New BExBCXPathBoundQUQV
        If iQueryMode Then lPanel.rbtQuery.Checked = True
        lPanel.txtViewName.Text = iView
        lPanel.txtQueryName.Text = iQuery
        lPanel.txtCubeName.Text = iCube
        Assert.Equal(iValid, lPanel.ValidateInput())
    End Sub

    <Fact>
    Public Sub F4ButtonsFillTheNamesAndTheRegistry()
        Dim lKey = NewKey()
        Dim lData = Xml(String.Format(cData, "", ""))
        Dim lControl = Configured("<l><queryviewxorquery NAME='Q' XPATH='bi:ps' SETGETID='" & lKey & "'/></l>", lData)
        Shown(lControl)
        Dim lPanel = Find(Of BExBCXPathBoundQUQV)(lControl, "Q")
        lPanel.F4DialogRequestQV = Function(iValue, iParent) "VIEW1"
        ' The query delegate returns query and cube as one array, in that order.
        lPanel.F4DialogRequestQU = Function(iValues, iParent) New Object() {"QUERY1", "CUBE1"}
        Find(Of Button)(lPanel, "btnOpenBWView").PerformClick()
        Assert.Equal("QUERY_VIEW=VIEW1", Params(lData))
        ' The view name is stored under the SETGETID key with "_QV" appended.
        Assert.Equal("VIEW1", Stored(lKey & "_QV"))

        Find(Of Button)(lPanel, "btnOpenBWQuery").PerformClick()
        ' The query button also switches the panel to query mode.
        Assert.True(lPanel.rbtQuery.Checked)
        Assert.Equal("QUERY=QUERY1,INFOCUBE=CUBE1", Params(lData))
        Assert.Equal("QUERY1", Stored(lKey & "_QU"))
        ' Query and cube get their own suffixes, "_QU" and "_IC".
        Assert.Equal("CUBE1", Stored(lKey & "_IC"))

        ' Over data with no bi:ps, a new panel with the same key takes both names from the
        ' registry.
        Dim lAgain = Find(Of BExBCXPathBoundQUQV)(Configured("<l><queryviewxorquery NAME='Q' XPATH='bi:ps' SETGETID='" & lKey & "'/></l>", Xml("<d/>")), "Q")
        Assert.Equal("VIEW1", lAgain.txtViewName.Text)
        Assert.Equal("QUERY1", lAgain.txtQueryName.Text)
    End Sub

    <Fact>
    Public Sub StartF4EventsWithoutDelegates()
        Dim lPanel = Panel(Xml(String.Format(cData, "", "")))
        ' With both delegates cleared, each button falls back to its StartF4 event.
        lPanel.F4DialogRequestQV = Nothing
        lPanel.F4DialogRequestQU = Nothing
        AddHandler lPanel.StartF4QV, Sub(iSender, iView) iView.Text = "EVENTVIEW"
        ' The query event passes the query and cube boxes separately, and the handler fills them
        ' directly.
        AddHandler lPanel.StartF4QU, Sub(iSender, iQuery, iCube)
                                         iQuery.Text = "EQ"
                                         iCube.Text = "EC"
                                     End Sub
        Find(Of Button)(lPanel, "btnOpenBWView").PerformClick()
        Assert.Equal("EVENTVIEW", lPanel.txtViewName.Text)
        Find(Of Button)(lPanel, "btnOpenBWQuery").PerformClick()
        Assert.Equal("EQ", lPanel.txtQueryName.Text)
        Assert.Equal("EC", lPanel.txtCubeName.Text)
    End Sub
End Class
