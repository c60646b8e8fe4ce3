''' <summary>
''' Tables of the value help.
''' </summary>
Public Class BExBCDTS

    ''' <summary>
    ''' Value-help entries: their position, key and caption.
    ''' </summary>
    Public Class F4VALUEKEYCAPTIONDataTable
        Inherits DataTable

        ''' <summary>
        ''' The columns are added in the order INDEX, VALUEKEY, CAPTION, which is the order
        ''' AddF4VALUEKEYCAPTIONRow passes its values.
        ''' </summary>
        Public Sub New()
            MyBase.New("F4VALUEKEYCAPTION")
            Me.Columns.Add("INDEX", GetType(Integer))
            Me.Columns.Add("VALUEKEY", GetType(String))
            Me.Columns.Add("CAPTION", GetType(String))
        End Sub

        Public ReadOnly Property VALUEKEYColumn() As DataColumn
            Get
                ' The lookup is by name, so it must match the name given in the constructor.
                Return Me.Columns("VALUEKEY")
            End Get
        End Property

        Public ReadOnly Property CAPTIONColumn() As DataColumn
            Get
                Return Me.Columns("CAPTION")
            End Get
        End Property

        Public Sub AddF4VALUEKEYCAPTIONRow(ByVal iIndex As Integer, ByVal iValueKey As String, ByVal iCaption As String)
            ' The values fill the columns in order, so (1, "A", "Alpha") gives INDEX 1, VALUEKEY
            ' "A", CAPTION "Alpha". No key is set, so duplicate keys stay.
            Me.Rows.Add(iIndex, iValueKey, iCaption)
        End Sub
    End Class

End Class
