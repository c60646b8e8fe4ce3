''' <summary>
''' Check box that keeps Checked in the registry as "X" or "", the form the XML uses.
''' </summary>
Public Class BExBCCheckBox
    Inherits CheckBox
    Implements IBExBCRegSetGet

    Public Property RegKeyAppKey As String = "" Implements IBExBCRegSetGet.RegKeyAppKey
    Public Property RegKeyValueKey As String = "" Implements IBExBCRegSetGet.RegKeyValueKey
    Public Property RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal Implements IBExBCRegSetGet.RegMode

    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        ' Passing Nothing as the default leaves Checked untouched when nothing is stored, the mode
        ' is no_reg or RegKeyAppKey is empty. Otherwise "X", "1" or "true" in any case checks the
        ' box, and anything else, "" included, clears it.
        Dim lValue As String = BExBCRegSetGet.RegGetValue(RegKeyAppKey, RegKeyValueKey, RegMode, Nothing)
        If lValue IsNot Nothing Then Me.Checked = BExTypeConversions.StringToBool(lValue)
    End Sub

    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements IBExBCRegSetGet.RegGetValue
        RegKeyAppKey = iRegKeyAppKey
        RegKeyValueKey = iRegKeyValueKey
        RegMode = iRegMode
        ' The keys are set first so that the parameterless read uses them.
        RegGetValue()
    End Sub

    Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
        ' The no_reg and no_regset modes and an empty RegKeyAppKey skip this write.
        BExBCRegSetGet.RegSetValue(RegKeyAppKey, RegKeyValueKey, RegMode, HelperFunctions.IIfString(Me.Checked, "X", ""))
    End Sub
End Class
