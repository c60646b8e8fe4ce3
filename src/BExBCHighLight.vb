''' <summary>
''' Changes a control's look to mark it, and gives back the look it had.
''' </summary>
Public Class BExBCHighLight

    Private Shared ReadOnly mBackColors As New Dictionary(Of String, Color)

    ''' <summary>
    ''' HighLightOn colours the control and keeps its colour under iGUID; HighLightOff gives the
    ''' kept colour back.
    ''' </summary>
    Public Shared Sub Highlight(ByVal iControl As Control, ByVal iMode As IBExBCHighlightControl.BExBCHighLightStyle, ByVal iGUID As String)
        If iMode = IBExBCHighlightControl.BExBCHighLightStyle.HighLightOn Then
            If Not mBackColors.ContainsKey(iGUID) Then mBackColors.Add(iGUID, iControl.BackColor)
            iControl.BackColor = Color.Yellow
        ElseIf mBackColors.ContainsKey(iGUID) Then
            iControl.BackColor = mBackColors(iGUID)
            mBackColors.Remove(iGUID)
        End If
    End Sub

End Class
