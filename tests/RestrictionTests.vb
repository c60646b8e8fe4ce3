Imports System.Globalization
Imports System.Threading

''' <summary>
''' What the user can type: RestrictionMode and Charlist, in the form's boxes and the grid's cells.
''' </summary>
Public Class RestrictionTests

    ''' <summary>
    ''' Mode names match whatever their case. The upper-case mode drops the apostrophe and hyphen
    ''' but keeps the underscore, digits and accented letters. For integer, "-1a2-.5" gives "-125",
    ''' keeping the minus only at the start. An unknown mode restricts nothing.
    ''' </summary>
    <Theory>
    <InlineData("<text NAME='B' XPATH='@v' RESTRICTIONMODE='upperCASE_iq_ref_db'/>", "ab'c_1-é", "ABC_1É")>
    <InlineData("<integer NAME='B' XPATH='@v'/>", "-1a2-.5", "-125")>
    <InlineData("<text NAME='B' XPATH='@v' RESTRICTIONMODE='Numeric'/>", "1a.5,x", "1.5")>
    <InlineData("<text NAME='B' XPATH='@v' RESTRICTIONMODE='PDLNoApostroph'/>", "it's", "its")>
    <InlineData("<text NAME='B' XPATH='@v' RESTRICTIONMODE='NoSuchMode'/>", "it's", "it's")>
    <InlineData("<textf4 NAME='B' XPATH='@v' RESTRICTIONMODE='UPPERCASE_IQ_REF_DB'/>", "a-b", "AB")>
    Public Sub TypingFollowsTheRestrictionMode(ByVal iElement As String, ByVal iTyped As String, ByVal iExpected As String)
        ' The invariant culture makes '.' the decimal separator, so Numeric keeps "1.5" and drops
        ' the comma.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim lData = Xml("<d/>")
        Dim lControl = Configured("<l>" & iElement & "</l>", lData)
        Shown(lControl)
        Dim lBox = Find(Of Control)(lControl, "B")
        ' For the F4 box, the characters go to its inner TextBox.
        TypeInto(If(TypeOf lBox Is BExBCXPathBoundTextBoxF4, lBox.Controls.OfType(Of TextBox)().Single(), lBox), iTyped)
        Assert.Equal(iExpected, lBox.Text)
        Assert.Equal(iExpected, lData.DocumentElement.GetAttribute("v"))
    End Sub

    <Fact>
    Public Sub CharlistLimitsTyping()
        Dim lText As New BExBCTextBox With {.Charlist = "xyz"}
        ' Upper-casing comes before the Charlist check: x becomes X and passes, while A and C are
        ' not in "XY".
        Dim lHist As New BExBCHistTextBox With {.Charlist = "XY", .RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB}
        Shown(lText, lHist)
        TypeInto(lText, "axbyc")
        TypeInto(lHist, "axbyc")
        Assert.Equal("xy", lText.Text)
        Assert.Equal("XY", lHist.Text)
    End Sub
End Class
