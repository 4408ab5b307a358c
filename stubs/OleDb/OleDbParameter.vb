' Stands in for System.Data.OleDb.OleDbParameter: a value bound to a "?" by position.
Namespace Global.System.Data.OleDb
    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class
End Namespace
