' Stands in for the MSHFlexGrid ActiveX wrapper AxMSHierarchicalFlexGridLib.AxMSHFlexGrid: the members the resize code calls (sizes in twips).
Namespace Global.AxMSHierarchicalFlexGridLib
    Public Class AxMSHFlexGrid
        Inherits System.Windows.Forms.Control
        Private ReadOnly colWidths As New Dictionary(Of Integer, Integer)
        Private ReadOnly rowHeights As New Dictionary(Of Integer, Integer)

        Public Property Cols As Integer = 2
        Public Property Rows As Integer = 2

        Public Function get_ColWidth(ByVal index As Integer) As Integer
            Return If(colWidths.ContainsKey(index), colWidths(index), 960)
        End Function

        Public Sub set_ColWidth(ByVal index As Integer, ByVal value As Integer)
            ' Only recorded here; the real control redraws the column at the new width.
            colWidths(index) = value
        End Sub

        Public Function get_RowHeight(ByVal index As Integer) As Integer
            Return If(rowHeights.ContainsKey(index), rowHeights(index), 240)
        End Function

        Public Sub set_RowHeight(ByVal index As Integer, ByVal value As Integer)
            rowHeights(index) = value
        End Sub
    End Class
End Namespace
