' Stands in for ADODB.Field (ActiveX Data Objects): one column of the recordset's current row.
Namespace Global.ADODB
    Public Class Field
        Private ReadOnly recordset As Recordset
        Private ReadOnly column As DataColumn

        Friend Sub New(recordset As Recordset, column As DataColumn)
            Me.recordset = recordset
            Me.column = column
        End Sub

        Public Property Value As Object
            Get
                Return recordset.Table.Rows(recordset.Position)(column)
            End Get
            Set(value As Object)
                recordset.Table.Rows(recordset.Position)(column) = value
            End Set
        End Property
    End Class
End Namespace
