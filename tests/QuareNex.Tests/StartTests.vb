''' <summary>
''' Showing the main window must set the shared ADOStrcnn connection string, and each click of the
''' Supplier Report item must open its own report window as an MDI child.
''' </summary>
<Collection("Windows")>
Public Class StartTests
    <Fact>
    Public Sub RetailCounterReportsOpensANewReportWindowOnEachClick()
        Dim main As New QuareNex.MDIParent1
        main.Show()
        Assert.Equal("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=D:\Sample\PMSWNET\pms4.accdb;Persist Security Info=False", QuareNex.ADOStrcnn)
        main.SupplierReportToolStripMenuItem.PerformClick()
        main.SupplierReportToolStripMenuItem.PerformClick()
        Dim windows = main.MdiChildren.OfType(Of QuareNex.pmsdisplayRNew)().ToList()
        Assert.Equal(2, windows.Count)
        Assert.NotSame(windows(0), windows(1))
        main.Close()
    End Sub
End Class
