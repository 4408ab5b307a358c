' Stands in for System.Data.OleDb.OleDbCommand: runs the Access SQL, translated, on the SQLite connection.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using c = ToSqlite()
                Return c.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Function ToSqlite() As SqliteCommand
            Return ToSqlite(AccessSql.Translate(CommandText, Connection.TextColumns), Parameters.Items.Select(Function(p) p.Value))
        End Function

        Friend Function ToSqlite(sql As String, values As IEnumerable(Of Object)) As SqliteCommand
            Dim c As New SqliteCommand(sql, Connection.Sqlite)
            For Each v In values
                c.Parameters.Add(New SqliteParameter With {.Value = StoredValue(v)})
            Next
            Return c
        End Function

        ''' <summary>Dates as 'yyyy-MM-dd HH:mm:ss' text, Yes/No as 1/0, as the database holds them.</summary>
        Friend Shared Function StoredValue(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            ' A Decimal is bound as a Double here, while the real class passes it to the provider
            ' as a decimal.
            If TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function
    End Class
End Namespace
