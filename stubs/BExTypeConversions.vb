' Stand-in for the maker's type conversions in dramevel.bi.et.common, which can't be had here:
' only the conversions that the controls call.
Imports System.Drawing

Namespace dramevel.bi.et.common

    Public Class BExTypeConversions

        ''' <summary>
        ''' True for "X" (the form that the controls and the grid write), "1" and "true" in any
        ''' case; False for anything else.
        ''' </summary>
        Public Shared Function StringToBool(ByVal iValue As String) As Boolean
            Select Case LCase(iValue)
                Case "x", "1", "true"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Class ColorConversion
            ''' <summary>
            ''' "#RRGGBB" or a colour name; anything else throws.
            ''' </summary>
            Public Shared Function ParseColor(ByVal iValue As String) As Color
                Dim lColor As Color = ColorTranslator.FromHtml(iValue)
                If Not iValue.StartsWith("#") AndAlso Not lColor.IsKnownColor Then
                    Throw New FormatException("Not a colour: " & iValue)
                End If
                Return lColor
            End Function
        End Class

    End Class

    Public Class HelperFunctions
        Public Shared Function IIfString(ByVal iCondition As Boolean, ByVal iTrue As String, ByVal iFalse As String) As String
            If iCondition Then Return iTrue
            Return iFalse
        End Function
    End Class

End Namespace
