' Stands in for System.Data.OleDb.OleDbDataAdapter: fills tables from the translated SELECT and writes added or changed rows back.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        ''' <summary>A name two columns share is given as table.name; declared columns keep their types; a computed column takes the type its values share (dates, numbers), else text, as Access types it. A closed connection is opened for the fill and closed again.</summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Dim rows As New List(Of Object()), names As New List(Of String), created As New List(Of Boolean)
            Dim closed = SelectCommand.Connection.State <> ConnectionState.Open
            If closed Then SelectCommand.Connection.Open()
            Using c = SelectCommand.ToSqlite(), r = c.ExecuteReader()
                Dim tables = r.GetSchemaTable().Rows.Cast(Of DataRow).Select(Function(x) x("BaseTableName").ToString()).ToList()
                For i = 0 To r.FieldCount - 1
                    Dim name = r.GetName(i), k = i
                    If tables(i) <> "" AndAlso Enumerable.Range(0, r.FieldCount).Count(Function(j) String.Equals(r.GetName(j), r.GetName(k), StringComparison.OrdinalIgnoreCase)) > 1 Then name = tables(i) & "." & name
                    names.Add(name)
                    created.Add(Not dataTable.Columns.Contains(name))
                    If created(i) Then dataTable.Columns.Add(name, r.GetFieldType(i))
                Next
                While r.Read()
                    Dim values(r.FieldCount - 1) As Object
                    r.GetValues(values)
                    rows.Add(values)
                End While
                For i = 0 To r.FieldCount - 1
                    If r.GetDataTypeName(i) <> "" OrElse Not created(i) Then Continue For
                    Dim k = i, found = rows.Select(Function(v) v(k)).Where(Function(v) Not IsDBNull(v)).ToList()
                    Dim type As Type = Nothing
                    If found.Count > 0 AndAlso found.All(Function(v) AccessFunctions.AsDate(v).HasValue) Then
                        type = GetType(Date)
                        For Each v In rows
                            If Not IsDBNull(v(i)) Then v(i) = AccessFunctions.AsDate(v(i)).Value
                        Next
                    ElseIf found.Count > 0 Then
                        Dim types = found.Select(Function(v) v.GetType()).Distinct().ToList()
                        type = If(types.Count = 1, types(0), If(types.All(Function(x) x Is GetType(Long) OrElse x Is GetType(Double)), GetType(Double), GetType(String)))
                    ElseIf rows.Count > 0 Then
                        type = GetType(String)
                    End If
                    If type IsNot Nothing Then dataTable.Columns(names(i)).DataType = type
                Next
            End Using
            If closed Then SelectCommand.Connection.Close()
            dataTable.BeginLoadData()
            For Each v In rows
                Dim row = dataTable.NewRow()
                For i = 0 To v.Length - 1
                    row(names(i)) = v(i)
                Next
                dataTable.Rows.Add(row)
                row.AcceptChanges()
            Next
            dataTable.EndLoadData()
            Return rows.Count
        End Function

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(srcTable)
            Return Fill(dataSet.Tables(srcTable))
        End Function

        Public Function Update(dataSet As DataSet, srcTable As String) As Integer
            Return Update(dataSet.Tables(srcTable))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Inserts the added rows and updates the changed ones of the table the SELECT reads.</summary>
        Friend Function Update(t As DataTable) As Integer
            ' Statements are built here from the table's columns, so no InsertCommand or
            ' UpdateCommand need be set, unlike the real adapter, which throws without them.
            Dim cols = t.Columns.Cast(Of DataColumn).Select(Function(c) "[" & c.ColumnName & "]").ToList()
            Dim n = 0
            For Each r In t.Rows.Cast(Of DataRow).ToList()
                Dim sql As String, values As New List(Of Object)(r.ItemArray)
                If r.RowState = DataRowState.Added Then
                    sql = InsertText(TableName(), cols)
                ElseIf r.RowState = DataRowState.Modified Then
                    ' Only the first row that matches all original values is changed, and a count
                    ' of zero raises nothing, where the real adapter throws DBConcurrencyException
                    ' when an update affects no row.
                    sql = "UPDATE " & TableName() & " SET " & String.Join(", ", cols.Select(Function(c) c & " = ?")) & " WHERE rowid = (SELECT rowid FROM " & TableName() & " WHERE " & String.Join(" AND ", cols.Select(Function(c) c & " IS ?")) & " LIMIT 1)"
                    values.AddRange(t.Columns.Cast(Of DataColumn).Select(Function(c) r(c, DataRowVersion.Original)))
                Else
                    ' Deleted rows run no statement here, where the real adapter issues its
                    ' DeleteCommand for each of them.
                    Continue For
                End If
                Using c = SelectCommand.ToSqlite(sql, values)
                    n += c.ExecuteNonQuery()
                End Using
            Next
            t.AcceptChanges()
            Return n
        End Function

        Friend Function TableName() As String
            Return Regex.Match(SelectCommand.CommandText, "\bfrom\s+(\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase).Groups(1).Value
        End Function

        Friend Shared Function InsertText(table As String, cols As IEnumerable(Of String)) As String
            Return "INSERT INTO " & table & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", cols.Select(Function(c) "?")) & ")"
        End Function
    End Class
End Namespace
