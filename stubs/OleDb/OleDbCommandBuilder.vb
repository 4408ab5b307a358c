' Stands in for System.Data.OleDb.OleDbCommandBuilder: the INSERT for the table its adapter reads.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbCommandBuilder
        Private ReadOnly adapter As OleDbDataAdapter

        Public Property QuotePrefix As String = ""
        Public Property QuoteSuffix As String = ""

        Public Sub New()
        End Sub

        Public Sub New(adapter As OleDbDataAdapter)
            Me.adapter = adapter
        End Sub

        Public Function GetInsertCommand() As OleDbCommand
            Dim t As New DataTable
            Using c = adapter.SelectCommand.ToSqlite(), a As New SqliteDataAdapter(c)
                a.FillSchema(t, SchemaType.Source)
            End Using
            Dim cols = t.Columns.Cast(Of DataColumn).Select(Function(col) QuotePrefix & col.ColumnName & QuoteSuffix)
            ' Its Parameters stay empty, while the real builder adds one parameter per column.
            Return New OleDbCommand(OleDbDataAdapter.InsertText(adapter.TableName(), cols), adapter.SelectCommand.Connection)
        End Function
    End Class
End Namespace
