' Stands in for ADODB.Connection (ActiveX Data Objects): an open database for recordsets, through the OleDb stand-in.
Imports System.Data.OleDb

Namespace Global.ADODB
    Public Class Connection
        Friend Db As OleDbConnection

        Public Property ConnectionString As String

        Public Sub Open(Optional ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Db = New OleDbConnection(Me.ConnectionString)
            Db.Open()
        End Sub

        Public Sub Close()
            Db.Close()
        End Sub
    End Class
End Namespace
