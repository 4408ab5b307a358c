' Stands in for ADODB.Recordset (ActiveX Data Objects): the rows of a query, with the current row's fields to read and write back.
Imports System.Data.OleDb

Namespace Global.ADODB
    Public Class Recordset
        Private adapter As OleDbDataAdapter
        Private ownConnection As OleDbConnection
        Friend Table As DataTable
        Friend Position As Integer

        ''' <summary>ActiveConnection is a Connection or a connection string.</summary>
        Public Sub Open(Source As Object, ActiveConnection As Object, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            Dim cn As OleDbConnection
            If TypeOf ActiveConnection Is Connection Then
                cn = DirectCast(ActiveConnection, Connection).Db
            Else
                ownConnection = New OleDbConnection(CStr(ActiveConnection))
                ownConnection.Open()
                cn = ownConnection
            End If
            adapter = New OleDbDataAdapter(CStr(Source), cn)
            Table = New DataTable
            adapter.Fill(Table)
            Position = 0
        End Sub

        ''' <summary>
        ''' Always the row count here; ADO returns -1 for a forward-only cursor.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return Table.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Fields(Index As Object) As Field
            Get
                Return New Field(Me, If(TypeOf Index Is String, Table.Columns(CStr(Index)), Table.Columns(CInt(Index))))
            End Get
        End Property

        Public Sub AddNew()
            Table.Rows.Add(Table.NewRow())
            Position = Table.Rows.Count - 1
        End Sub

        Public Sub Update()
            adapter.Update(Table)
        End Sub

        ''' <summary>
        ''' AffectRecords is ignored; ADO's adAffectCurrent would write only the current record.
        ''' </summary>
        Public Sub UpdateBatch(Optional AffectRecords As AffectEnum = AffectEnum.adAffectAll)
            adapter.Update(Table)
        End Sub

        Public Sub Close()
            Table = Nothing
            If ownConnection IsNot Nothing Then ownConnection.Close()
        End Sub
    End Class
End Namespace
