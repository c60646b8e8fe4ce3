''' <summary>
''' Combo box whose items are picked by key: the ValueMember value of a bound item, else the item's
''' text.
''' </summary>
Public Class BExBCDataBoundComboBox
    Inherits ComboBox

    ''' <summary>
    ''' True while the SelectedKey setter changes the selection.
    ''' </summary>
    Protected mSettingText As Boolean = False

    Public Sub New()
        MyBase.New()
        ' A binding context of its own lets a DataSource fill the list before the box is on a form.
        Me.BindingContext = New BindingContext()
    End Sub

    ''' <summary>
    ''' The selected item's key; "" when nothing is selected.
    ''' </summary>
    Public Property SelectedKey() As String
        Get
            If Me.SelectedIndex < 0 Then Return ""
            Return KeyOf(Me.SelectedItem)
        End Get
        Set(ByVal Value As String)
            Dim lIndex As Integer = -1
            For lItem As Integer = 0 To Me.Items.Count - 1
                If KeyOf(Me.Items(lItem)) = Value Then
                    lIndex = lItem
                    Exit For
                End If
            Next
            mSettingText = True
            Try
                Me.SelectedIndex = lIndex
            Finally
                mSettingText = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' An index outside the list selects nothing instead of throwing.
    ''' </summary>
    Public Overrides Property SelectedIndex() As Integer
        Get
            Return MyBase.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            If Value < -1 OrElse Value >= Me.Items.Count Then Value = -1
            MyBase.SelectedIndex = Value
            ' A box bound to data goes back to its current row on the first -1; the second holds.
            If Value = -1 Then MyBase.SelectedIndex = -1
        End Set
    End Property

    Private Function KeyOf(ByVal iItem As Object) As String
        If Me.DataSource IsNot Nothing AndAlso Me.ValueMember <> "" Then
            Return CStr(Me.FilterItemOnProperty(iItem, Me.ValueMember))
        End If
        Return Me.GetItemText(iItem)
    End Function
End Class
