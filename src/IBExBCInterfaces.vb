''' <summary>
''' Controls that keep their value in the user's registry under an application key and a value key.
''' </summary>
Public Interface IBExBCRegSetGet
    Sub RegGetValue()
    Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal)
    Property RegKeyAppKey() As String
    Property RegKeyValueKey() As String
    Property RegMode() As BExControlsConst.EnumRegMode
    Sub RegSetValue()
End Interface

''' <summary>
''' Controls that limit what the user can type.
''' </summary>
Public Interface IBExBCRestriction
    Enum BExBCRestrictionMode
        NONE
        UPPERCASE_IQ_REF_DB
        Numeric
        [Integer]
        PDLNoApostroph
    End Enum
    Property RestrictionMode() As BExBCRestrictionMode
End Interface

Public Interface IBExBCValidateInput
    Function ValidateInput() As Boolean
End Interface

Public Interface IBExBCHighlightControl
    Enum BExBCHighLightStyle
        HighLightOff
        HighLightOn
    End Enum
    Sub HighLight(ByVal iHighLightMode As BExBCHighLightStyle)
End Interface
