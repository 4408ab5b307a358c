' Stands in for System.Data.OleDb.OleDbDataReader: the program only declares a variable of this type.
Namespace Global.System.Data.OleDb
    Public Class OleDbDataReader
    End Class
End Namespace
