' Stands in for System.Data.OleDb.OleDbParameterCollection: the parameters of a command in "?" order.
Namespace Global.System.Data.OleDb
    Public Class OleDbParameterCollection
        Friend ReadOnly Items As New List(Of OleDbParameter)

        Public Function Add(value As OleDbParameter) As OleDbParameter
            ' Nothing is accepted here, while the real Add throws.
            Items.Add(value)
            Return value
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter With {.ParameterName = parameterName, .Value = value})
        End Function
    End Class
End Namespace
