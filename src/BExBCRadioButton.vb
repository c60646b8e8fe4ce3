''' <summary>
''' Radio button that keeps Checked in the registry as "X" or "". Radio buttons of one container
''' exclude each other only within the same Group.
''' </summary>
Public Class BExBCRadioButton
    Inherits RadioButton
    Implements IBExBCRegSetGet

    Public Sub New()
        MyBase.New()
        ' The exclusion is done here by Group, not by the container.
        Me.AutoCheck = False
    End Sub

    Public Property Group As String = ""

    ''' <summary>
    ''' A click checks the button. Checked is set after the base, which under Mono toggles a radio
    ''' button that does not check itself.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Me.Checked = True
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
        If Me.Checked AndAlso Me.Parent IsNot Nothing Then
            For Each lSibling As Control In Me.Parent.Controls
                If lSibling IsNot Me AndAlso TypeOf lSibling Is BExBCRadioButton AndAlso CType(lSibling, BExBCRadioButton).Group = Me.Group Then
                    CType(lSibling, BExBCRadioButton).Checked = False
                End If
            Next
        End If
        MyBase.OnCheckedChanged(e)
    End Sub

    Public Property RegKeyAppKey As String = "" Implements IBExBCRegSetGet.RegKeyAppKey
    Public Property RegKeyValueKey As String = "" Implements IBExBCRegSetGet.RegKeyValueKey
    Public Property RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal Implements IBExBCRegSetGet.RegMode

    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        Dim lValue As String = BExBCRegSetGet.RegGetValue(RegKeyAppKey, RegKeyValueKey, RegMode, Nothing)
        If lValue IsNot Nothing Then Me.Checked = BExTypeConversions.StringToBool(lValue)
    End Sub

    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements IBExBCRegSetGet.RegGetValue
        RegKeyAppKey = iRegKeyAppKey
        RegKeyValueKey = iRegKeyValueKey
        RegMode = iRegMode
        RegGetValue()
    End Sub

    Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
        BExBCRegSetGet.RegSetValue(RegKeyAppKey, RegKeyValueKey, RegMode, HelperFunctions.IIfString(Me.Checked, "X", ""))
    End Sub
End Class
