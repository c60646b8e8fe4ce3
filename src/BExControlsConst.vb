Public Class BExControlsConst
    ''' <summary>
    ''' How a control uses the registry. Names with the same value are one mode: NORegistry,
    ''' NO_STORE_NO_READ and no_reg neither read nor store; STOREONLY stores; no_regset doesn't store.
    ''' </summary>
    Public Enum EnumRegMode
        NORegistry = 0
        NO_STORE_NO_READ = 0
        no_reg = 0
        STOREONLY = 1
        no_regset = 2
        BOTH = 3
        APPDEFAULT = 3
        Normal = 3
        ForceRest = 4
        GetValuesFromMaster = 5
        SetValuesAtSlave = 6
    End Enum
End Class

Public Class BExBCRegSetGet
    ''' <summary>
    ''' The value stored under iAppKey/iValueKey, or iDefault when nothing is stored or the mode
    ''' reads nothing.
    ''' </summary>
    Public Shared Function RegGetValue(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iMode As BExControlsConst.EnumRegMode, ByVal iDefault As String) As String
        If iMode = BExControlsConst.EnumRegMode.no_reg OrElse String.IsNullOrEmpty(iAppKey) Then Return iDefault
        Return BExRegistryServices.RegistryGet(iAppKey, iValueKey, iDefault)
    End Function

    ''' <summary>
    ''' Stores iValue unless the mode keeps it from storing.
    ''' </summary>
    Public Shared Sub RegSetValue(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iMode As BExControlsConst.EnumRegMode, ByVal iValue As String)
        If iMode = BExControlsConst.EnumRegMode.no_reg OrElse iMode = BExControlsConst.EnumRegMode.no_regset OrElse String.IsNullOrEmpty(iAppKey) Then Exit Sub
        BExRegistryServices.RegistrySet(iAppKey, iValueKey, iValue)
    End Sub
End Class
