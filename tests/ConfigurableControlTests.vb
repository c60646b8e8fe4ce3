''' <summary>
''' BExConfigurableControl: a form from a layout, the data in and out of it, and its value lists.
''' </summary>
Public Class ConfigurableControlTests

    <Fact>
    Public Sub LayoutBecomesForm()
        Dim lData = Xml("<d/>")
        ' A real bitmap file is written so that the group's PICTURE can be loaded from it.
        Dim lPicture = IO.Path.GetTempFileName()
        Call New Bitmap(4, 4).Save(lPicture)
        Dim lControl = Configured(
            "<l WIDTH='500' HEIGHT='400' BACKGROUNDCOLOR='#102030'>" &
            "<label NAME='L' CAPTION='Hello' LEFT='5' TOP='6' WIDTH='70' HEIGHT='18' COLOR='Red' BACKGROUNDCOLOR='transparent'/>" &
            "<text NAME='T' XPATH='@t' LEFT='80' TOP='6' WIDTH='100' HEIGHT='20' ANCHOR='TLR'/>" &
            "<unknown NAME='U'/><label NAME='BadColor' COLOR='no colour' BACKGROUNDCOLOR='#12'/>" &
            "<group NAME='G' GROUP='Box' LEFT='5' TOP='40' WIDTH='300' HEIGHT='100' BACKGROUNDCOLOR='#405060' PICTURE='" & lPicture & "'><checkbox NAME='C' CAPTION='Check' XPATH='@c'/></group>" &
            "<textfield NAME='TF' XPATH='@tf'/><integer NAME='I' XPATH='@i'/><textf4 NAME='F' XPATH='@f'/>" &
            "<dropdown NAME='D' XPATH='@d'/><historycombobox NAME='H' XPATH='@h'/><combobox NAME='CB' XPATH='@cb'/>" &
            "<radiobutton NAME='R' CAPTION='Radio' XPATH='@r'/><queryviewxorquery NAME='Q' XPATH='bi:q'/><picture NAME='P' SRC='none.png'/>" &
            "<grid NAME='GR'><column NAME='A' XPATH='r[$ROWINDEX]/@a'/></grid></l>", lData)

        ' The root sets the control's size and its background from the hex colour. NAME becomes
        ' the control name, and LEFT, TOP, WIDTH and HEIGHT become its bounds.
        Assert.Equal(New Size(500, 400), lControl.Size)
        Assert.Equal(Color.FromArgb(&H10, &H20, &H30), lControl.BackColor)
        Dim lLabel = Find(Of Label)(lControl, "L")
        Assert.Equal("Hello", lLabel.Text)
        Assert.Equal(New Rectangle(5, 6, 70, 18), lLabel.Bounds)
        Assert.Equal(Color.Red.ToArgb(), lLabel.ForeColor.ToArgb())
        Assert.Equal(Color.Transparent, lLabel.BackColor)
        ' The ANCHOR letters TLR give Top, Left and Right. A control without ANCHOR keeps Top and
        ' Left.
        Assert.Equal(AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right, Find(Of Control)(lControl, "T").Anchor)
        Assert.Equal(AnchorStyles.Top Or AnchorStyles.Left, lLabel.Anchor)
        Dim lGroup = Find(Of GroupBox)(lControl, "G")
        Assert.Equal("Box", lGroup.Text)
        Assert.Same(lGroup, Find(Of BExBCXPathBoundCheckBox)(lControl, "C").Parent)
        ' A group's colour and picture are the group's own.
        Assert.Equal(Color.FromArgb(&H40, &H50, &H60), lGroup.BackColor)
        Assert.NotNull(lGroup.BackgroundImage)
        ' Controls(0) is a picture box holding the layout's controls, and it has no image because
        ' the root has no PICTURE.
        Assert.Null(CType(lControl.Controls(0), PictureBox).Image)
        Assert.IsType(Of BExBCXPathBoundTextBox)(Find(Of Control)(lControl, "T"))
        ' textfield is a multi-line text box, and integer is a text box with the Integer
        ' restriction. dropdown gives the second drop-down box, and both historycombobox and
        ' combobox give the history combo box.
        Assert.True(Find(Of BExBCXPathBoundTextBox)(lControl, "TF").Multiline)
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.Integer, Find(Of BExBCXPathBoundTextBox)(lControl, "I").RestrictionMode)
        Assert.IsType(Of BExBCXPathBoundTextBoxF4)(Find(Of Control)(lControl, "F"))
        Assert.IsType(Of BExBCXPathBoundDropDownBox2)(Find(Of Control)(lControl, "D"))
        Assert.IsType(Of BExBCXPathBoundHistoryComboBox)(Find(Of Control)(lControl, "H"))
        Assert.IsType(Of BExBCXPathBoundHistoryComboBox)(Find(Of Control)(lControl, "CB"))
        Assert.Equal("Radio", Find(Of BExBCXPathBoundRadioButton)(lControl, "R").Text)
        Assert.IsType(Of BExBCXPathBoundQUQV)(Find(Of Control)(lControl, "Q"))
        Assert.IsType(Of PictureBox)(Find(Of Control)(lControl, "P"))
        Assert.IsType(Of BExBCXPathBoundColumnGrid)(Find(Of Control)(lControl, "GR"))
        ' An unknown element creates no control. An unparsable COLOR leaves the default fore
        ' colour.
        Assert.Empty(lControl.Controls.Find("U", True))
        Assert.Equal(New Label().ForeColor, Find(Of Label)(lControl, "BadColor").ForeColor)
        ' The controls before the group stay: the group's own call must not clear them.
        Assert.Equal(14, lControl.Controls(0).Controls.Count)
    End Sub

    <Fact>
    Public Sub DataInAndOut()
        Dim lData = Xml("<d t='Title' c='X' r='' i='42'><sub d='USD'/></d>")
        Dim lControl = Configured(
            "<l><text NAME='T' XPATH='@t'/><checkbox NAME='C' XPATH='@c'/><radiobutton NAME='R' XPATH='@r' DEFAULT='X'/>" &
            "<integer NAME='I' XPATH='@i'/><text NAME='N' XPATH='new/@n' DEFAULT='lost'/>" &
            "<dropdown NAME='D' XPATH='sub/@d'><valuehelpentry VALUEKEY='EUR' CAPTION='Euro'/><valuehelpentry VALUEKEY='USD' CAPTION='Dollar'/></dropdown></l>", lData)
        Dim lText = Find(Of BExBCXPathBoundTextBox)(lControl, "T")
        Dim lCheck = Find(Of BExBCXPathBoundCheckBox)(lControl, "C")
        Dim lRadio = Find(Of BExBCXPathBoundRadioButton)(lControl, "R")
        Dim lDropDown = Find(Of BExBCXPathBoundDropDownBox2)(lControl, "D")
        ' Values are read in on configuration: c='X' checks the box, and r='' leaves the radio
        ' button unchecked despite its DEFAULT. The drop-down shows the caption for the key USD.
        Assert.Equal("Title", lText.Text)
        Assert.True(lCheck.Checked)
        Assert.False(lRadio.Checked)
        Assert.Equal("42", Find(Of Control)(lControl, "I").Text)
        Assert.Equal("USD", lDropDown.SelectedKey)
        Assert.Equal("Dollar", lDropDown.Text)
        ' A node that the data lacks clears the text box, DEFAULT or not.
        Assert.Equal("", Find(Of Control)(lControl, "N").Text)

        lText.Text = "Other"
        lCheck.Checked = False
        lRadio.PerformClick()
        lDropDown.SelectedIndex = 0
        ' Each edit is written at once; clicking the radio button stores X. The missing path
        ' new/@n is expected to exist with an empty value rather than with DEFAULT.
        Assert.Equal("<d t=""Other"" c="""" r=""X"" i=""42""><sub d=""EUR"" /><new n="""" /></d>", lData.OuterXml)

        ' ValidateInput pushes the controls' values back over changes made to the data behind
        ' them. t returns to Other, and the removed i comes back as 42.
        lData.DocumentElement.SetAttribute("t", "changed behind")
        lData.DocumentElement.RemoveAttribute("i")
        Assert.True(lControl.ValidateInput())
        Assert.Equal("Other", lData.DocumentElement.GetAttribute("t"))
        Assert.Equal("42", lData.DocumentElement.GetAttribute("i"))
    End Sub

    <Fact>
    Public Sub RadioButtonsExcludeWithinTheirGroup()
        Dim lData = Xml("<d a1='X' a2='' b1='X' b2=''/>")
        Dim lControl = Configured(
            "<l><radiobutton NAME='A1' GROUP='a' XPATH='@a1'/><radiobutton NAME='A2' GROUP='a' XPATH='@a2'/>" &
            "<radiobutton NAME='B1' GROUP='b' XPATH='@b1'/><radiobutton NAME='B2' GROUP='b' XPATH='@b2'/></l>", lData)
        Shown(lControl)
        ' GROUP names the exclusive set, so clicking A2 clears A1 but not B1. Clicking A2 again
        ' keeps it checked, and B2 then clears only B1.
        Find(Of RadioButton)(lControl, "A2").PerformClick()
        Assert.Equal("<d a1="""" a2=""X"" b1=""X"" b2="""" />", lData.OuterXml)
        Find(Of RadioButton)(lControl, "A2").PerformClick()
        Assert.True(Find(Of RadioButton)(lControl, "A2").Checked)
        Find(Of RadioButton)(lControl, "B2").PerformClick()
        Assert.Equal("<d a1="""" a2=""X"" b1="""" b2=""X"" />", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub PlainRadioButtonsOfOneContainerExcludeEachOther()
        Dim lData = Xml("<d/>")
        ' With no GROUP, B has DEFAULT='X' and no @b in the data. After A is clicked, B is
        ' expected to be unchecked.
        Dim lControl = Configured("<l><radiobutton NAME='A' XPATH='@a'/><radiobutton NAME='B' XPATH='@b' DEFAULT='X'/></l>", lData)
        Find(Of RadioButton)(lControl, "A").PerformClick()
        Assert.False(Find(Of RadioButton)(lControl, "B").Checked)
    End Sub

    <Fact>
    Public Sub DropDownValuesWithAndWithoutCaptions()
        Dim lData = Xml("<d/>")
        ' In C, the first entry has a CAPTION. The entry with an empty key is dropped, leaving two
        ' items, and B, which has no caption, shows its key.
        Dim lControl = Configured(
            "<l><dropdown NAME='C' XPATH='@c' DEFAULT='B'><valuehelpentry VALUEKEY='A' CAPTION='Alpha'/><valuehelpentry VALUEKEY=''/>" &
            "<valuehelpentry VALUEKEY='B'/></dropdown>" &
            "<dropdown NAME='K' XPATH='@k'><valuehelpentry VALUEKEY='x'/><valuehelpentry VALUEKEY='y' CAPTION='ignored'/></dropdown></l>", lData)
        Dim lCaptioned = Find(Of BExBCXPathBoundDropDownBox2)(lControl, "C")
        Assert.Equal(2, lCaptioned.Items.Count)
        lCaptioned.SelectedIndex = 0
        Assert.Equal("Alpha", lCaptioned.Text)
        Assert.Equal("A", lData.DocumentElement.GetAttribute("c"))
        lCaptioned.SelectedIndex = 1
        Assert.Equal("B", lCaptioned.Text)
        Dim lKeys = Find(Of BExBCXPathBoundDropDownBox2)(lControl, "K")
        ' In K, whose first entry has no caption, the items are the bare keys and y's CAPTION is
        ' not used.
        Assert.Equal(New Object() {"x", "y"}, lKeys.Items.Cast(Of Object).ToArray())
        lKeys.SelectedIndex = 1
        Assert.Equal("y", lData.DocumentElement.GetAttribute("k"))
        ' Setting an unknown key or the empty key clears the selection to -1, and SelectedKey then
        ' reads empty.
        lKeys.SelectedKey = "nothing"
        Assert.Equal(-1, lKeys.SelectedIndex)
        lCaptioned.SelectedKey = ""
        Assert.Equal(-1, lCaptioned.SelectedIndex)
        Assert.Equal("", lCaptioned.SelectedKey)
    End Sub

    <Fact>
    Public Sub ComboBoxTakesItsTypeAndDefaultEntry()
        Dim lData = Xml("<d/>")
        ' The lower-case type attribute sets the drop-down list style. The entry marked
        ' DEFAULT='X' is selected and written into the empty data as cb='b'.
        Dim lControl = Configured("<l><combobox NAME='CB' XPATH='@cb' SETGETID='" & NewKey() & "' type='dropdownlist'>" &
                                  "<valuehelpentry VALUEKEY='a'/><valuehelpentry VALUEKEY='b' DEFAULT='X'/></combobox></l>", lData)
        Dim lBox = Find(Of ComboBox)(lControl, "CB")
        Assert.Equal(ComboBoxStyle.DropDownList, lBox.DropDownStyle)
        Assert.Equal("b", lBox.Text)
        Assert.Equal("<d cb=""b"" />", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub ComboBoxValuesKeepTheText()
        Dim lCombo As New ComboBox With {.Text = "typed"}
        ' FillComboBoxValues adds one item per VALUEKEY. With no type attribute it keeps the
        ' DropDown style, and it leaves text already typed in place.
        BExConfigurableControl.FillComboBoxValues(lCombo, Xml("<c><valuehelpentry VALUEKEY='a'/><valuehelpentry VALUEKEY='b'/></c>").DocumentElement)
        Assert.Equal(New Object() {"a", "b"}, lCombo.Items.Cast(Of Object).ToArray())
        Assert.Equal(ComboBoxStyle.DropDown, lCombo.DropDownStyle)
        Assert.Equal("typed", lCombo.Text)
    End Sub
End Class
