Imports System.Globalization

''' <summary>
''' Text box that limits typing by RestrictionMode and Charlist and keeps its text in the registry.
''' </summary>
Public Class BExBCTextBox
    Inherits TextBox
    Implements IBExBCRegSetGet, IBExBCRestriction

    ''' <summary>
    ''' When not empty, only these characters can be typed.
    ''' </summary>
    Public Property Charlist As String = ""

    ''' <summary>
    ''' The text that RegGetValue with keys gives where nothing is stored; empty for none.
    ''' </summary>
    Public Property InitReg As String = ""

    Public Property RestrictionMode As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        RestrictKeyPress(e, RestrictionMode, Charlist, Me.SelectionStart)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' The typing rule: control keys always pass; UPPERCASE_IQ_REF_DB turns letters upper case and
    ''' takes letters, digits and "_"; Integer takes digits and a leading minus; Numeric takes
    ''' digits and the decimal separator; PDLNoApostroph takes all but the apostrophe. A non-empty
    ''' iCharlist takes only its characters. A refused key is marked handled. iSelectionStart is
    ''' where the key goes in the text.
    ''' </summary>
    Friend Shared Sub RestrictKeyPress(ByVal e As KeyPressEventArgs, ByVal iMode As IBExBCRestriction.BExBCRestrictionMode, ByVal iCharlist As String, ByVal iSelectionStart As Integer)
        If Char.IsControl(e.KeyChar) Then Exit Sub
        Dim lAccept As Boolean = True
        Select Case iMode
            Case IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
                e.KeyChar = Char.ToUpper(e.KeyChar)
                lAccept = Char.IsLetterOrDigit(e.KeyChar) OrElse e.KeyChar = "_"c
            Case IBExBCRestriction.BExBCRestrictionMode.Integer
                lAccept = Char.IsDigit(e.KeyChar) OrElse (e.KeyChar = "-"c AndAlso iSelectionStart = 0)
            Case IBExBCRestriction.BExBCRestrictionMode.Numeric
                lAccept = Char.IsDigit(e.KeyChar) OrElse CStr(e.KeyChar) = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Case IBExBCRestriction.BExBCRestrictionMode.PDLNoApostroph
                lAccept = e.KeyChar <> "'"c
        End Select
        If Not String.IsNullOrEmpty(iCharlist) AndAlso iCharlist.IndexOf(e.KeyChar) < 0 Then lAccept = False
        e.Handled = Not lAccept
    End Sub

#Region "IBExBCRegSetGet"
    Public Property RegKeyAppKey As String = "" Implements IBExBCRegSetGet.RegKeyAppKey
    Public Property RegKeyValueKey As String = "" Implements IBExBCRegSetGet.RegKeyValueKey
    Public Property RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal Implements IBExBCRegSetGet.RegMode

    ''' <summary>
    ''' Puts the stored text back.
    ''' </summary>
    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        ShowRegistryValue(Nothing)
    End Sub

    ''' <summary>
    ''' Sets the registry keys up and puts the stored text back, or InitReg where nothing is stored
    ''' and InitReg isn't empty.
    ''' </summary>
    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements IBExBCRegSetGet.RegGetValue
        RegKeyAppKey = iRegKeyAppKey
        RegKeyValueKey = iRegKeyValueKey
        RegMode = iRegMode
        ShowRegistryValue(If(InitReg <> "", InitReg, Nothing))
    End Sub

    Private Sub ShowRegistryValue(ByVal iDefault As String)
        Dim lValue As String = BExBCRegSetGet.RegGetValue(RegKeyAppKey, RegKeyValueKey, RegMode, iDefault)
        If lValue IsNot Nothing Then Me.Text = lValue
    End Sub

    Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
        BExBCRegSetGet.RegSetValue(RegKeyAppKey, RegKeyValueKey, RegMode, Me.Text)
    End Sub
#End Region

End Class
