''' <summary>
''' Grid text column whose cell is typed under the same rule as BExBCTextBox.
''' </summary>
Public Class BExDataGridStyleBCTextBox
    Inherits DataGridTextBoxColumn
    Implements IBExBCRestriction

    Public Sub New()
        MyBase.New()
        AddHandler Me.TextBox.KeyPress, AddressOf TextBox_KeyPress
    End Sub

    Public Property RestrictionMode As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode

    Public Property MaxLength() As Integer
        Get
            Return Me.TextBox.MaxLength
        End Get
        Set(ByVal Value As Integer)
            Me.TextBox.MaxLength = Value
        End Set
    End Property

    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        BExBCTextBox.RestrictKeyPress(e, RestrictionMode, "", Me.TextBox.SelectionStart)
    End Sub
End Class

''' <summary>
''' Grid column of the INTEGER type.
''' </summary>
Public Class BExDataGridStyleBCIntBox
    Inherits BExDataGridStyleBCTextBox
End Class
