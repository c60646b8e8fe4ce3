' Stand-in for the server's value help (dramevel.bi.et.common.F4Service), which is not here: each
' service asks the user for the value in a plain input dialog, starting from the value passed in.
Imports System.Windows.Forms

Namespace dramevel.bi.et.common.F4Service

    Public Interface IF_F4StandardInterfaces
        Delegate Function F4DialogReturnValueService(ByVal iValue As String, ByVal iParent As Form) As String
        Delegate Function F4DialogReturnValuesService(ByVal iValues As Object(), ByVal iParent As Form) As Object()
    End Interface

    Public Class F4DefaultServiceProvider

        Private Shared ReadOnly mInstance As New F4DefaultServiceProvider

        Public Shared ReadOnly Property DefInstance() As F4DefaultServiceProvider
            Get
                Return mInstance
            End Get
        End Property

        ''' <summary>
        ''' A delegate of iServiceType for the value help named by iKey (a layout element or a
        ''' fixed key such as "F4:OD:QV"); Nothing for a type it does not serve.
        ''' </summary>
        Public Function ObtainF4Service(ByVal iKey As Object, ByVal iServiceType As Type) As Object
            Dim lTitle As String = If(TypeOf iKey Is XmlElement, CType(iKey, XmlElement).GetAttribute("NAME"), CStr(iKey))
            If iServiceType Is GetType(IF_F4StandardInterfaces.F4DialogReturnValueService) Then
                Return New IF_F4StandardInterfaces.F4DialogReturnValueService(Function(iValue, iParent) Ask(lTitle, iValue))
            ElseIf iServiceType Is GetType(IF_F4StandardInterfaces.F4DialogReturnValuesService) Then
                Return New IF_F4StandardInterfaces.F4DialogReturnValuesService(Function(iValues, iParent) Array.ConvertAll(iValues, Function(iValue) CObj(Ask(lTitle, CStr(iValue)))))
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Cancel (an empty answer) keeps the value passed in.
        ''' </summary>
        Private Shared Function Ask(ByVal iTitle As String, ByVal iValue As String) As String
            Dim lAnswer As String = Microsoft.VisualBasic.Interaction.InputBox("Value", iTitle, iValue)
            If lAnswer = "" Then Return iValue
            Return lAnswer
        End Function

    End Class

End Namespace
