''' <summary>
''' Values remembered in the registry by SETGETID and the registry members, the history, and the
''' modes that keep a value from being stored.
''' </summary>
Public Class RegistryTests

    <Fact>
    Public Sub SetGetIdValueComesBackInANewForm()
        Dim lKey = NewKey()
        ' The history box and the F4 box use two keys: lKey and lKey & "F".
        Dim lLayout = "<l><historycombobox NAME='H' XPATH='@h' SETGETID='" & lKey & "'><valuehelpentry VALUEKEY='prod'/></historycombobox>" &
                      "<textf4 NAME='F' XPATH='@f' SETGETID='" & lKey & "F'/></l>"
        Dim lFirstData = Xml("<d/>")
        Dim lFirst = Configured(lLayout, lFirstData)
        Dim lHist = Find(Of BExBCXPathBoundHistoryComboBox)(lFirst, "H")
        ' With nothing stored the box starts empty and never shows the %INIT marker.
        Assert.Equal("", lHist.Text)
        ' Loading also writes the empty value into @h.
        Assert.Equal("", lFirstData.DocumentElement.GetAttribute("h"))
        lHist.Text = "remembered"
        Dim lF4 = Find(Of BExBCXPathBoundTextBoxF4)(lFirst, "F")
        lF4.Text = "f4 value"
        ' Two stores follow: RegSetValue on the F4 box and ValidateInput on the whole form. After
        ' these, both values come back in a second form.
        lF4.RegSetValue()
        lFirst.ValidateInput()

        Dim lData = Xml("<d/>")
        Dim lSecond = Configured(lLayout, lData)
        Assert.Equal("remembered", Find(Of Control)(lSecond, "H").Text)
        Assert.Equal("f4 value", Find(Of Control)(lSecond, "F").Text)
        ' The second form, over empty data, also writes the remembered values into the attributes.
        Assert.Equal("<d h=""remembered"" f=""f4 value"" />", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub RegistryMembersStoreAndGiveBack()
        Dim lKey = NewKey()
        Dim lText As New BExBCTextBox With {.Text = "kept"}
        ' Nothing is stored under the fresh key, and InitReg is unset, so the text stays "kept"
        ' and RegSetValue then stores it.
        lText.RegGetValue("BExControls", lKey)
        lText.RegSetValue()
        Dim lCheck As New BExBCCheckBox With {.Checked = True}
        lCheck.RegGetValue("BExControls", lKey & "C")
        lCheck.RegSetValue()
        ' A checked box is stored as "X".
        Assert.Equal("X", Stored(lKey & "C"))

        ' A stored value wins over InitReg.
        Dim lNewText As New BExBCTextBox With {.InitReg = "unused"}
        lNewText.RegGetValue("BExControls", lKey)
        Assert.Equal("kept", lNewText.Text)
        Dim lNewCheck As New BExBCCheckBox
        lNewCheck.RegGetValue("BExControls", lKey & "C")
        Assert.True(lNewCheck.Checked)
        ' With nothing stored, InitReg becomes the text.
        Dim lNothingStored As New BExBCTextBox With {.InitReg = "initial"}
        lNothingStored.RegGetValue("BExControls", NewKey())
        Assert.Equal("initial", lNothingStored.Text)
    End Sub

    ''' <summary>
    ''' Only STOREONLY and ForceRest let a value reach the registry. NO_STORE_NO_READ and no_regset
    ''' keep it out.
    ''' </summary>
    <Theory>
    <InlineData(BExControlsConst.EnumRegMode.NO_STORE_NO_READ, False)>
    <InlineData(BExControlsConst.EnumRegMode.STOREONLY, True)>
    <InlineData(BExControlsConst.EnumRegMode.no_regset, False)>
    <InlineData(BExControlsConst.EnumRegMode.ForceRest, True)>
    Public Sub ModesThatKeepAValueFromBeingStored(ByVal iMode As BExControlsConst.EnumRegMode, ByVal iStores As Boolean)
        Dim lKey = NewKey()
        ' The radio button takes its keys and mode as properties instead of through RegGetValue.
        Dim lRadio As New BExBCRadioButton With {.RegKeyAppKey = "BExControls", .RegKeyValueKey = lKey, .RegMode = iMode, .Checked = True}
        lRadio.RegSetValue()
        Assert.Equal(If(iStores, "X", Nothing), Stored(lKey))

        Dim lStyle As New BExDataGridStyleComboBox
        lStyle.ComboBox.Items.Add("v")
        lStyle.ComboBox.SelectedIndex = 0
        ' The combo box column style takes its mode through RegGetValue and stores the selected
        ' item's text.
        lStyle.RegGetValue("BExControls", lKey & "S", iMode)
        lStyle.RegSetValue()
        Assert.Equal(If(iStores, "v", Nothing), Stored(lKey & "S"))
    End Sub

    <Fact>
    Public Sub NoRegistryReadsNothing()
        Dim lKey = NewKey()
        Store(lKey, "stored")
        Dim lText As New BExBCTextBox
        ' NORegistry leaves the box empty although a value is stored.
        lText.RegGetValue("BExControls", lKey, BExControlsConst.EnumRegMode.NORegistry)
        Assert.Equal("", lText.Text)
        ' The shared RegGetValue with no_reg gives the fallback, while SetValuesAtSlave reads the
        ' stored value.
        Assert.Equal("fallback", BExBCRegSetGet.RegGetValue("BExControls", lKey, BExControlsConst.EnumRegMode.no_reg, "fallback"))
        Assert.Equal("stored", BExBCRegSetGet.RegGetValue("BExControls", lKey, BExControlsConst.EnumRegMode.SetValuesAtSlave, "fallback"))
    End Sub

    <Fact>
    Public Sub HistoryNewestFirstWithoutDuplicatesAndMergedBefore()
        Dim lKey = NewKey()
        Dim lBox As New BExBCHistTextBox With {.RegKeyAppKey = "BExControls", .RegKeyValueKey = lKey, .HistoryLength = 3}
        ' Newest first, with a repeat moved to the front and at most three entries: a, then b a,
        ' then a b, then c a b, then d c a. The empty value is not saved.
        For Each lValue In {"a", "b", "a", "c", "d", ""}
            lBox.Text = lValue
            lBox.HistorySaveCurrentValueInHistory()
        Next
        ' The history is stored tab-separated under the value key plus "_HISTORY".
        Assert.Equal("d" & vbTab & "c" & vbTab & "a", Stored(lKey & "_HISTORY"))

        Dim lNew As New BExBCHistTextBox With {.RegKeyAppKey = "BExControls", .RegKeyValueKey = lKey}
        lNew.Items.AddRange(New Object() {"x", "a"})
        ' The stored entries go in front of the existing items, skipping any already there: d c a
        ' plus x a gives d c x a.
        lNew.HistoryMergeFromRegistry()
        Assert.Equal(New Object() {"d", "c", "x", "a"}, lNew.Items.Cast(Of Object).ToArray())
    End Sub

    <Fact>
    Public Sub GridColumnDefaultFromTheRegistry()
        Dim lKey = NewKey()
        Store(lKey, "7")
        Store(lKey & "T", "stored text")
        Dim lGrid As New BExColumnGrid
        lGrid.ConfigNode = Xml("<grid NAME='G'><column NAME='I' TYPE='INTEGER' DEFAULT='1' SETGETID='" & lKey & "'/>" &
                               "<column NAME='T' DEFAULT='layout' SETGETID='" & lKey & "T'/><column NAME='N' DEFAULT='plain' SETGETID='" & NewKey() & "'/></grid>").DocumentElement
        lGrid.ExecLoad()
        Dim lRow = lGrid.DataTable.Rows.Add()
        ' The stored "7" wins over DEFAULT='1' and arrives as an integer.
        Assert.Equal(7, lRow("I"))
        Assert.Equal("stored text", lRow("T"))
        ' A fresh key with nothing stored leaves the layout's DEFAULT.
        Assert.Equal("plain", lRow("N"))
    End Sub
End Class
