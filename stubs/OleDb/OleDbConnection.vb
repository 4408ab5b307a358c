' Stands in for System.Data.OleDb.OleDbConnection (Access/ACE provider): opens the SQLite file the connection string names.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Implements IDisposable
        Private Shared ReadOnly TextColumnsByFile As New Dictionary(Of String, Dictionary(Of String, Boolean))
        Friend Sqlite As SqliteConnection
        Friend TextColumns As Dictionary(Of String, Boolean)

        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, Sqlite.State)
            End Get
        End Property

        ''' <summary>Data Source is used when the file exists; otherwise its file name is looked up in the folder PMS_DATA_DIR.</summary>
        Public Sub Open()
            Dim part = ConnectionString.Split(";"c).First(Function(p) p.Split("="c)(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))
            Dim file = part.Substring(part.IndexOf("="c) + 1).Trim()
            If Not IO.File.Exists(file) Then file = Path.Combine(Environment.GetEnvironmentVariable("PMS_DATA_DIR"), file.Substring(file.LastIndexOfAny({"\"c, "/"c}) + 1))
            ' A missing file raises FileNotFoundException here, where the real provider raises an
            ' OleDbException with this message.
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Could not find file '" & file & "'.", file)
            AccessFunctions.Register()
            ' Opening twice replaces the connection without error, where the real class throws
            ' InvalidOperationException when it is already open.
            Sqlite = New SqliteConnection("Data Source=" & file)
            Sqlite.Open()
            SyncLock TextColumnsByFile
                If Not TextColumnsByFile.TryGetValue(file, TextColumns) Then
                    TextColumns = New Dictionary(Of String, Boolean)
                    For Each table In TableNames()
                        Using c As New SqliteCommand("PRAGMA table_info([" & table & "])", Sqlite), r = c.ExecuteReader()
                            While r.Read()
                                Dim isText = r("type").ToString().ToUpper() = "TEXT"
                                TextColumns((table & "." & r("name").ToString()).ToLower()) = isText
                                TextColumns(r("name").ToString().ToLower()) = isText
                            End While
                        End Using
                    Next
                    TextColumnsByFile(file) = TextColumns
                End If
            End SyncLock
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>restrictions(2), when given, is the table name.</summary>
        Public Function GetSchema(collectionName As String, restrictions As String()) As DataTable
            Return Tables(collectionName, If(restrictions IsNot Nothing AndAlso restrictions.Length > 2, restrictions(2), Nothing))
        End Function

        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Return Tables("Tables", If(restrictions IsNot Nothing AndAlso restrictions.Length > 2, restrictions(2), Nothing))
        End Function

        ''' <summary>
        ''' Any collection or schema GUID yields only this table list, with two of the real rowset's
        ''' columns, every type reported as TABLE, and only the name restriction honored.
        ''' </summary>
        Private Function Tables(collectionName As String, name As Object) As DataTable
            Dim t As New DataTable(collectionName)
            t.Columns.Add("TABLE_NAME")
            t.Columns.Add("TABLE_TYPE")
            For Each table In TableNames()
                If name Is Nothing OrElse String.Equals(table, CStr(name), StringComparison.OrdinalIgnoreCase) Then t.Rows.Add(table, "TABLE")
            Next
            Return t
        End Function

        Private Function TableNames() As List(Of String)
            Dim names As New List(Of String)
            Using c As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table'", Sqlite), r = c.ExecuteReader()
                While r.Read()
                    names.Add(r.GetString(0))
                End While
            End Using
            Return names
        End Function
    End Class
End Namespace
