''' <summary>
''' Checks the plain list reports, which open no dialog. Each test fills a few tables, clicks one
''' menu item on the report window and reads single rows of its grid. Each list is expected to end
''' with a Total row counting its entries, with one row between it and the last entry.
''' </summary>
<Collection("Windows")>
Public Class ListReportTests
    <Fact>
    Public Sub AreaListShowsEachAreaWithItsStateAndTheTotal()
        TestSupport.NewDatabase(
            "INSERT INTO state (stateno, statename) VALUES (1,'Kerala'),(2,'Goa')",
            "INSERT INTO area (areano, areaname, stateno) VALUES (10,'North',1),(11,'Beach',2),(12,'Hills',NULL)")
        Dim w = TestSupport.OpenReportWindow()
        w.AreaToolStripMenuItem.PerformClick()
        Assert.Equal("List Of The Area", w.Text)
        ' Hills has no state, so its state cell is empty; it is expected as the first row, ahead
        ' of areas 10 and 11.
        Assert.Equal(New String() {"12", "Hills", ""}, Cells(w.dg, 0))
        Assert.Equal(New String() {"10", "North", "Kerala"}, Cells(w.dg, 1))
        Assert.Equal(New String() {"11", "Beach", "Goa"}, Cells(w.dg, 2))
        Assert.Equal("Total : 3", Cells(w.dg, 4)(1))
    End Sub

    <Fact>
    Public Sub HeadQuarterListShowsEachDistrictWithItsAreaAndTheTotal()
        TestSupport.NewDatabase(
            "INSERT INTO area (areano, areaname, stateno) VALUES (10,'North',1)",
            "INSERT INTO district (districtno, districtname, areano) VALUES (2,'Kochi',10),(1,'Panaji',NULL)")
        Dim w = TestSupport.OpenReportWindow()
        w.HeadQuaterToolStripMenuItem.PerformClick()
        ' Panaji has no area and shows an empty area cell.
        Assert.Equal(New String() {"1", "Panaji", ""}, Cells(w.dg, 0))
        Assert.Equal(New String() {"2", "Kochi", "North"}, Cells(w.dg, 1))
        Assert.Equal("Total : 2", Cells(w.dg, 3)(1))
    End Sub

    <Fact>
    Public Sub DiscountListShowsPartyProductAndRates()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (5,'City Clinic')",
            "INSERT INTO product (pno1, pname) VALUES (7,'Paracetamol')",
            "INSERT INTO discount (partycode, prodcode, groupname, cash, credit, lessby) VALUES (5,7,'TABS',2.5,1,0.25)")
        Dim w = TestSupport.OpenReportWindow()
        w.DiscountToolStripMenuItem.PerformClick()
        ' The party name is expected twice, in columns 0 and 3, and the rates show two decimals.
        Assert.Equal(New String() {"City Clinic", "Paracetamol", "TABS", "City Clinic", "2.50", "1.00", "0.25"}, Cells(w.dg, 0))
        Assert.Equal("Total : 1", Cells(w.dg, 2)(1))
    End Sub

    <Fact>
    Public Sub SchemeListShowsOnlyBatchesWithAScheme()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (3,'Acme Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (7,'Paracetamol',3),(8,'Cough Syrup',3)",
            "INSERT INTO stock (pno1, batchno, scheme) VALUES (7,'B1','10+1'),(7,'B2',''),(8,'C1','5')")
        Dim w = TestSupport.OpenReportWindow()
        w.SchemeToolStripMenuItem.PerformClick()
        ' Batch B2 has an empty scheme and is left out; Cough Syrup's batch is expected first.
        Assert.Equal(New String() {"Cough Syrup", "Acme Pharma", "C1", "5"}, Cells(w.dg, 0))
        Assert.Equal(New String() {"Paracetamol", "Acme Pharma", "B1", "10+1"}, Cells(w.dg, 1))
        ' Here the count sits in column 0, not column 1 as in the other lists.
        Assert.Equal("Total : 2", Cells(w.dg, 3)(0))
    End Sub
End Class
