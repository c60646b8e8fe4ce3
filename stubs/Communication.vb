' Stand-in for the backend connection (dramevel.bi.et.Communication): there is no backend here, so
' it is never connected and a text report gives back the text it was handed.
Namespace dramevel.bi.et.Communication

    Public Class CommunicationFactory
        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class BExTextPool
        Public Shared Function BWTextReport(ByVal iProgram As String, ByVal iKey As String, ByVal iText As String) As String
            Return iText
        End Function
    End Class

End Namespace
