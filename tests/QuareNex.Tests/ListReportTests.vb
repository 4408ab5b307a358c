Public Class ListReportTests
    Private Shared Function Cells(ByVal grid As DataGridView, ByVal row As Integer) As String()
        Return grid.Rows(row).Cells.Cast(Of DataGridViewCell)().Select(Function(c) Trim(CStr(If(IsDBNull(c.Value), "", If(c.Value, ""))))).ToArray()
    End Function

    <Fact>
    Public Sub AreaListShowsEachAreaWithItsStateAndTheTotal()
        TestSupport.NewDatabase(
            "INSERT INTO state VALUES (1,'Kerala'),(2,'Goa')",
            "INSERT INTO area VALUES (10,'North',1),(11,'Beach',2),(12,'Hills',NULL)")
        Dim w = TestSupport.OpenReportWindow()
        w.AreaToolStripMenuItem.PerformClick()
        Assert.Equal(New String() {"12", "Hills", ""}, Cells(w.dg, 0))
        Assert.Equal(New String() {"10", "North", "Kerala"}, Cells(w.dg, 1))
        Assert.Equal(New String() {"11", "Beach", "Goa"}, Cells(w.dg, 2))
        Assert.Equal("Total : 3", Cells(w.dg, 4)(1))
    End Sub
End Class
