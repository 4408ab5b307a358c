''' <summary>
''' Covers the doctor reports: bill-wise, product-wise, company-wise, commission by product, the
''' summary, and the regular-customer reports by company, group, doctor and product. Each test
''' builds the database from SaleRows, RegularRows or SaleRows with CommissionRows, queues a date
''' answer and one selection answer, clicks a menu item and compares the grid written one row per
''' line with cells joined by |. TickOnly sets a dialog grid's ticks exactly, while Selection() with
''' no action leaves the dialog as it opens.
''' </summary>
<Collection("Windows")>
Public Class ReffByReportTests
    ''' <summary>
    ''' Joins expected rows with line feeds, the form the grid text is compared in.
    ''' </summary>
    Private Shared Function Join(ParamArray Lines() As String) As String
        Return String.Join(vbLf, Lines)
    End Function

    ''' <summary>Ticks exactly the rows of the grid that show one of the texts.</summary>
    Private Shared Sub TickOnly(ByVal grid As DataGridView, ParamArray Texts() As String)
        For Each r As DataGridViewRow In grid.Rows
            ' A row is ticked when any cell, the tick cell included, trims to one of the texts;
            ' with no texts every row is unticked, which the tests use to clear a grid.
            r.Cells(0).Value = r.Cells.Cast(Of DataGridViewCell)().Any(Function(c) Texts.Contains(Trim(Convert.ToString(c.Value))))
        Next
    End Sub

    ''' <summary>
    ''' Invoice 4 (1 Feb) lies outside the January period, so its 999 never shows. TOUT-1 is Dr
    ''' Brown's 3 Syrups for 30. Invoice 1's Syrup line has 1 free unit, discount percent 5 and
    ''' scheme 1+1, which the company-wise report shows as quantity 2 and 5.0.
    ''' </summary>
    Private Shared ReadOnly SaleRows As String() = {
        "INSERT INTO Doctor (sno, pname) VALUES (1,'Dr Adams'),(2,'Dr Brown')",
        "INSERT INTO party (pcode, pname, accounttype, supplier) VALUES (10,'Alpha',1,0),(11,'Beta',1,0),(12,'Gamma',1,0),(20,'Maker A',2,0),(21,'Maker B',2,0)",
        "INSERT INTO product (pno1, pname, company, groupname) VALUES (100,'Pill',20,'Tabs'),(101,'Syrup',20,'Liquids'),(102,'Cream',21,'Tabs')",
        "INSERT INTO sale VALUES ('1','2020-01-05 00:00:00','SALE',10,1,'Pat One','',0,100.5,'r1'),('2','2020-01-06 00:00:00','SALE',10,1,'Pat Two','',0,50,''),('3','2020-01-07 00:00:00','SALE',11,1,'Pat Three','',0,20,''),('4','2020-02-01 00:00:00','SALE',10,1,'Late','',0,999,''),('5','2020-01-31 00:00:00','SALE',12,2,'Pat Five','',0,70,'')",
        "INSERT INTO transferout VALUES ('1','2020-01-08 00:00:00','TOUT',11,2,'Pat Six','',0,30,'',0)",
        "INSERT INTO saledetail (invno, pno1, quantity, freequantity, rate, amount, discount, discountper, scheme) VALUES ('1',100,2,0,25,50,0,0,''),('1',101,1,1,50.5,50.5,0,5,'1+1'),('2',100,2,0,25,50,0,0,''),('3',102,4,0,5,20,0,0,''),('4',100,10,0,99.9,999,0,0,''),('5',102,7,0,10,70,0,0,'')",
        "INSERT INTO transferoutdetail (invno, pno1, quantity, freequantity, rate, amount, discount, discountper, scheme) VALUES ('1',101,3,0,10,30,0,0,'')"}

    ''' <summary>
    ''' The company year is 1 Apr 2019 to 31 Mar 2020, shown as the period of customer 2, whose own
    ''' dates are null. Customer 4, dated 5 Feb, falls outside January; customer 3, dated 31 Jan, is
    ''' kept.
    ''' </summary>
    Private Shared ReadOnly RegularRows As String() = {
        "INSERT INTO company VALUES ('2019-04-01 00:00:00','2020-03-31 00:00:00','')",
        "INSERT INTO Doctor (sno, pname) VALUES (1,'Dr Adams'),(2,'Dr Brown'),(3,'Dr Cole')",
        "INSERT INTO party (pcode, pname, address1, address2, city, phone1, accounttype, supplier) VALUES (10,'Alpha','Main St','Near Park','Kochi','111',1,0),(11,'Beta','','','','',1,0),(12,'Gamma','','','','',1,0),(20,'Maker A','','','','',2,0),(21,'Maker B','','','','',2,0)",
        "INSERT INTO product (pno1, pname, company, groupname) VALUES (100,'Pill',20,'Tabs'),(101,'Syrup',20,'Liquids'),(102,'Cream',21,'Tabs')",
        "INSERT INTO RegularCust VALUES (1,'2020-01-10 00:00:00','2020-01-01 00:00:00','2020-03-31 00:00:00',10,1,2,'monthly'),(2,'2020-01-15 00:00:00',NULL,NULL,11,1,1,''),(3,'2020-01-31 00:00:00','2020-01-20 00:00:00','2020-02-20 00:00:00',12,2,1,'x'),(4,'2020-02-05 00:00:00','2020-02-05 00:00:00','2020-03-05 00:00:00',10,3,1,'late')",
        "INSERT INTO RegularCustdetail VALUES (1,100,30,30),(1,102,2,15),(2,101,1,10),(3,102,5,20),(4,100,1,1)"}

    ''' <summary>
    ''' Both commissions cover 2020. Commission 1 gives 10% on product 100, 2 per unit on company 21
    ''' and 2% otherwise; commission 2 gives 10% on Tabs and 1 per unit on Liquids.
    ''' </summary>
    Private Shared ReadOnly CommissionRows As String() = {
        "INSERT INTO Commission VALUES (1,1,'2020-01-01 00:00:00','2020-12-31 00:00:00'),(2,2,'2020-01-01 00:00:00','2020-12-31 00:00:00')",
        "INSERT INTO Commissiondetail VALUES (1,100,0,NULL,10,0),(1,0,21,NULL,0,2),(1,0,0,NULL,2,0),(2,0,0,'Tabs',10,0),(2,0,0,'Liquids',0,1)"}

    <Fact>
    Public Sub BillWiseGroupsSaleBillsByDoctorAndPartyForThePeriodChosen()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        ' With the selection left as it opens, the expected grid holds sales only, without TOUT-1.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.BillWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor/Party Wise Sale Report From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Bills come under doctor, then party. Alpha's two bills get a Total of 150.50 and Beta's
        ' one bill none; Dr Adams' DOCTOR TOTAL is 150.50 + 20.00 = 170.50, while Dr Brown, with
        ' one party and one bill, gets none.
        Assert.Equal(Join(
            "||||", "Dr Adams||||", "Alpha||||", "SALE-1|05/01/20|Pat One|100.50|r1", "SALE-2|06/01/20|Pat Two|50.00|", "Total :|||150.50|",
            "Beta||||", "SALE-3|07/01/20|Pat Three|20.00|", "DOCTOR TOTAL|||170.50|", "||||",
            "Dr Brown||||", "Gamma||||", "SALE-5|31/01/20|Pat Five|70.00|", "G Total :|||240.50|", "||||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub ProductWiseSumsEachDoctorsProductsByCompany()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.ProductWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor/Product Wise Sale Report From : 01/01/20 To 31/01/20", Trim(w.lblGSTR.Text))
        ' Lines are summed per product under doctor and maker, giving quantity, amount and bill
        ' count: Pill is 2 + 2 = 4 over bills 1 and 2, 100.00.
        Assert.Equal(Join(
            "|||", "Dr Adams|||", "Maker A|||", "Pill|4|100.00|2", "Syrup|1|50.50|1", "TOTAL :||150.50|", "Maker B|||", "Cream|4|20.00|1", "DOCTOR TOTAL :||170.50|", "|||",
            "Dr Brown|||", "Maker B|||", "Cream|7|70.00|1", "|||", "G TOTAL :||240.50|", "|||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub ProductWiseTakesBothSourcesWhenNoInvoiceTypeIsTicked()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        ' Clearing the third grid's ticks brings transfers in beside sales, so Dr Brown gains
        ' TOUT-1's 3 Syrups under Maker A.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) TickOnly(f.DataGridView3))
        w.ProductWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' The first ten rows match the previous test; DOCTOR TOTAL is 30 + 70 = 100.00 and G TOTAL
        ' 240.50 + 30 = 270.50.
        Assert.Equal(Join(
            "Dr Brown|||", "Maker A|||", "Syrup|3|30.00|1", "Maker B|||", "Cream|7|70.00|1", "DOCTOR TOTAL :||100.00|", "|||", "G TOTAL :||270.50|"),
            Join(Grid(w.dg).Split(CChar(vbLf)).Skip(10).Take(8).ToArray()))
    End Sub

    <Fact>
    Public Sub BillAndProductWiseWithOnlyTransfersTickedLeaveOutSalesWithoutADoctor()
        ' Adds doctor 0, BLANK, and a walk-in sale 6 under him inside the period.
        TestSupport.NewDatabase(SaleRows.Concat({
            "INSERT INTO Doctor (sno, pname) VALUES (0,'BLANK')",
            "INSERT INTO sale VALUES ('6','2020-01-09 00:00:00','SALE',10,0,'Walk In','',0,15,'')",
            "INSERT INTO saledetail (invno, pno1, quantity, freequantity, rate, amount, discount, discountper, scheme) VALUES ('6',100,1,0,15,15,0,0,'')"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) TickOnly(f.DataGridView3, "TRANSFEROUT"))
        w.BillWiseToolStripMenuItem.PerformClick()
        ' With only TRANSFEROUT ticked, just TOUT-1 remains; sale 6 and the other sales stay out.
        Assert.Equal(Join("||||", "Dr Brown||||", "Beta||||", "TOUT-1|08/01/20|Pat Six|30.00|", "G Total :|||30.00|", "||||"), Grid(w.dg))
        answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) TickOnly(f.DataGridView3, "TRANSFEROUT"))
        w.ProductWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' This product-wise grid has no G TOTAL row.
        Assert.Equal(Join("|||", "Dr Brown|||", "Maker A|||", "Syrup|3|30.00|1", "|||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CompanyWiseListsEachMakersSaleAndTransferLines()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        ' With Transferout ticked, the expected grid holds the sale lines and the transfer line.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Transferout"))
        w.CompanyWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Lines come by maker and date with quantity including free units, amount, discount
        ' percent, scheme and doctor. Maker A totals 50 + 50.50 + 50 + 30 = 180.50, Maker B 20 +
        ' 70 = 90, and the G. Total is 270.50.
        Assert.Equal(Join(
            "||||||", "|Maker A|||||",
            "05/01/20|Pill|2|50.00|0.0||Dr Adams", "05/01/20|Syrup|2|50.50|5.0|1+1|Dr Adams", "06/01/20|Pill|2|50.00|0.0||Dr Adams", "08/01/20|Syrup|3|30.00|0.0||Dr Brown",
            "||||||", "|Total :||180.50|||", "||||||", "|Maker B|||||",
            "07/01/20|Cream|4|20.00|0.0||Dr Adams", "31/01/20|Cream|7|70.00|0.0||Dr Brown",
            "||||||", "|Total :||90.00|||", "||||||", "|G. Total||270.50|||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CompanyWiseKeepsToTheTickedInvoiceTypeAndMaker()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        ' One type and one maker ticked leave only TOUT-1's line, and no G. Total row follows.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                         TickOnly(f.DataGridView1, "Transferout")
                                                                                         TickOnly(f.DataGridView2, "Maker A")
                                                                                     End Sub)
        w.CompanyWiseToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(Join("||||||", "|Maker A|||||", "08/01/20|Syrup|3|30.00|0.0||Dr Brown", "||||||", "|Total :||30.00|||", "||||||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CommissionProductAppliesTheDoctorsProductCompanyAndDefaultRates()
        TestSupport.NewDatabase(SaleRows.Concat(CommissionRows).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.CommissionProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor Sales Commission (Product) From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Pill 100.00 at 10% is 10.00, Syrup 50.50 at the 2% default is 1.01, and Beta's 4 Creams
        ' at company 21's 2 per unit are 8.00. Dr Brown's Cream 70.00 takes the Tabs 10%, 7.00.
        ' Quantities total 9 and 7, 16 in all.
        Assert.Equal(Join(
            "|||", "Dr Adams|||", "Alpha|||", "Pill|4|100.00|10.00", "Syrup|1|50.50|1.01", "Beta|||", "Cream|4|20.00|8.00", "DOCTOR TOTAL :|9|170.50|19.01", "|||",
            "Dr Brown|||", "Gamma|||", "Cream|7|70.00|7.00", "DOCTOR TOTAL :|7|70.00|7.00", "|||", "G TOTAL :|16|240.50|26.01"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CommissionProductWithBothTypesAndATickedDoctorAddsTransfersOfThatDoctorOnly()
        TestSupport.NewDatabase(SaleRows.Concat(CommissionRows).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        ' Dr Adams drops out and Dr Brown gains TOUT-1 under Beta: 3 Liquids Syrups at 1 per unit
        ' give 3.00, totals 10 units, 100.00 and 10.00.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                         TickOnly(f.DataGridView3, "SALE", "TRANSFEROUT")
                                                                                         TickOnly(f.DataGridView1, "Dr Brown")
                                                                                     End Sub)
        w.CommissionProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(Join(
            "|||", "Dr Brown|||", "Beta|||", "Syrup|3|30.00|3.00", "Gamma|||", "Cream|7|70.00|7.00", "DOCTOR TOTAL :|10|100.00|10.00", "|||", "G TOTAL :|10|100.00|10.00"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub SummaryCountsBillsAndGrossOfSalesAndTransfersPerDoctor()
        TestSupport.NewDatabase(SaleRows)
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.SummaryToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Reff By Summary From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Columns are doctor, sale bills and gross, transfer bills and gross, then all bills and
        ' gross; Dr Brown's 70.00 sale and 30.00 transfer give 2 bills and 100.00.
        Assert.Equal(Join(
            "||||||", "Dr Adams|3|170.50|||3|170.50", "Dr Brown|1|70.00|1|30.00|2|100.00", "||||||", "G Total :|4|240.50|1|30.00|5|270.50"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CompanyGroupWiseListsRegularCustomerProductsByCompany()
        TestSupport.NewDatabase(RegularRows)
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.CompanyGroupWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Company/Group Wise Regular Customer Detail From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Lines come under their maker with period, product, quantity, days, group, party and
        ' doctor; customer 2's null dates show as the company year.
        Assert.Equal(Join(
            "||||||", "Maker A||||||", "01/04/19 - 31/03/20|Syrup|1|10|Liquids|Beta|Dr Adams", "01/01/20 - 31/03/20|Pill|30|30|Tabs|Alpha|Dr Adams",
            "Maker B||||||", "01/01/20 - 31/03/20|Cream|2|15|Tabs|Alpha|Dr Adams", "20/01/20 - 20/02/20|Cream|5|20|Tabs|Gamma|Dr Brown", "||||||"), Grid(w.dg))
        ' No regular customer falls in June 2020, so the grid is empty.
        answers = New DialogAnswers().Dates("01/06/2020", "30/06/2020").Selection()
        w.CompanyGroupWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("", Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CompanyGroupWiseWithNeitherGroupingTickedHeadsEachGroupOnce()
        TestSupport.NewDatabase(RegularRows)
        Dim w = TestSupport.OpenReportWindow()
        ' Clearing the fourth grid heads lines by group, and the maker moves to column 4.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) TickOnly(f.DataGridView4))
        w.CompanyGroupWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' The Pill line shows no period because it is part of the same customer entry as the Cream
        ' line above.
        Assert.Equal(Join(
            "||||||", "Liquids||||||", "01/04/19 - 31/03/20|Syrup|1|10|Maker A|Beta|Dr Adams",
            "Tabs||||||", "01/01/20 - 31/03/20|Cream|2|15|Maker B|Alpha|Dr Adams", "|Pill|30|30|Maker A|Alpha|Dr Adams", "20/01/20 - 20/02/20|Cream|5|20|Maker B|Gamma|Dr Brown", "||||||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub CompanyGroupWiseWithDoctorGroupingHeadsEachDoctorsGroups()
        TestSupport.NewDatabase(RegularRows)
        Dim w = TestSupport.OpenReportWindow()
        ' GROUP WISE with Check1 heads each doctor, then his groups; Dr Brown has only Tabs.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                         TickOnly(f.DataGridView4, "GROUP WISE")
                                                                                         f.Check1.Checked = True
                                                                                     End Sub)
        w.CompanyGroupWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor Wise Regular Customer Detail From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        Assert.Equal(Join(
            "||||||", "Dr Adams||||||", "Liquids||||||", "01/04/19 - 31/03/20|Syrup|1|10|Maker A|Beta|Dr Adams",
            "Tabs||||||", "01/01/20 - 31/03/20|Cream|2|15|Maker B|Alpha|Dr Adams", "|Pill|30|30|Maker A|Alpha|Dr Adams", "||||||",
            "Dr Brown||||||", "Tabs||||||", "20/01/20 - 20/02/20|Cream|5|20|Maker B|Gamma|Dr Brown", "||||||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub ProductDetailListsEachDoctorsCustomersWithTheirProducts()
        TestSupport.NewDatabase(RegularRows)
        Dim w = TestSupport.OpenReportWindow()
        Dim seen As Integer() = Nothing
        ' Records the first grid's column widths while the dialog is open.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) seen = ColumnWidths(f.DataGridView1))
        w.ToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Regular Customer Doctor Wise And Product Wise Listing From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Lines come under doctor and party, with group and maker last.
        Assert.Equal(Join(
            "|||||", "Dr Adams|||||", "Alpha|||||", "01/01/20 - 31/03/20|Cream|2|15|Tabs|Maker B", "|Pill|30|30|Tabs|Maker A",
            "Beta|||||", "01/04/19 - 31/03/20|Syrup|1|10|Liquids|Maker A", "|||||",
            "Dr Brown|||||", "Gamma|||||", "20/01/20 - 20/02/20|Cream|5|20|Tabs|Maker B", "|||||"), Grid(w.dg))
        Assert.Equal(New Integer() {228, 228, 228, 200, 200, 200, 200, 200}, seen)
    End Sub

    <Fact>
    Public Sub ProductDetailShowsATickedDoctorWithAnApostropheInHisName()
        ' Adds Dr D'Souza, the quote doubled in the SQL literal, and his Beta customer dated 20
        ' Jan with null dates; Dr Adams, unticked, drops out.
        TestSupport.NewDatabase(RegularRows.Concat({"INSERT INTO Doctor (sno, pname) VALUES (4,'Dr D''Souza')",
            "INSERT INTO RegularCust VALUES (5,'2020-01-20 00:00:00',NULL,NULL,11,4,1,'')", "INSERT INTO RegularCustdetail VALUES (5,100,3,7)"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) TickOnly(f.DataGridView1, "Dr Brown", "Dr D'Souza"))
        w.ToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(Join(
            "|||||", "Dr Brown|||||", "Gamma|||||", "20/01/20 - 20/02/20|Cream|5|20|Tabs|Maker B", "|||||",
            "Dr D'Souza|||||", "Beta|||||", "01/04/19 - 31/03/20|Pill|3|7|Tabs|Maker A", "|||||"), Grid(w.dg))
    End Sub

    <Fact>
    Public Sub RefBySaleListsEachDoctorsRegularCustomers()
        ' Regular customer 6 names doctor 9, who is not in the Doctor table, so its group is BLANK.
        TestSupport.NewDatabase(RegularRows.Concat({"INSERT INTO RegularCust VALUES (5,'2020-01-20 00:00:00',NULL,NULL,11,2,3,''),(6,'2020-01-21 00:00:00',NULL,NULL,12,9,4,'')"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.RefBySaleToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor Wise Regular Customer Detail From : 01/01/20 To 31/01/20", Trim(w.lblGSTR.Text))
        ' The BLANK group comes first. Dr Adams' and Dr Brown's groups each end with a count of 2,
        ' while the BLANK group has no count row, and null dates leave the period cells empty.
        Assert.Equal(Join(
            "||||||||", "BLANK||||||||", "Gamma|||||||4|", "||||||||", "Dr Adams||||||||", "Alpha|01/01/20|31/03/20|Main St|Near Park|Kochi|111|2|monthly", "Beta|||||||1|", "TOTAL NO OF CUSTOMERS : 2||||||||", "||||||||",
            "Dr Brown||||||||", "Beta|||||||3|", "Gamma|20/01/20|20/02/20|||||1|x", "TOTAL NO OF CUSTOMERS : 2||||||||", "||||||||"), Grid(w.dg))
    End Sub
End Class
