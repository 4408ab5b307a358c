''' <summary>
''' Covers the regular-customer menu of the report window, with the non-moving and no-billing lists,
''' the prescription register and the Schedule H1 register. Each test builds the database from Base,
''' sometimes with extra rows, and calls Run, which clicks one menu item with the answers queued,
''' checks that every answer was used and returns each grid row as its cells joined by |. Window
''' holds the window of the last Run, so a test can read its heading afterwards.
''' </summary>
<Collection("Windows")>
Public Class RegularCustomerReportTests
    ''' <summary>Opens a report window, clicks the item with the answers queued, and returns the grid's rows as "a|b|c".</summary>
    Private Shared Function Run(ByVal item As Func(Of QuareNex.pmsdisplayRNew, ToolStripMenuItem), ByVal answers As DialogAnswers) As String()
        Dim w = TestSupport.OpenReportWindow()
        Window = w
        item(w).PerformClick()
        Assert.Equal(0, answers.Pending)
        ' An empty cell gives an empty field, so a blank six-column row reads |||||.
        Return Enumerable.Range(0, w.dg.Rows.Count).Select(Function(i) String.Join("|", Cells(w.dg, i))).ToArray()
    End Function

    ''' <summary>The window the last Run opened.</summary>
    Private Shared Window As QuareNex.pmsdisplayRNew

    ''' <summary>Ticks only the given row of a list grid, as a click on a single-choice list does.</summary>
    Private Shared Sub Choose(ByVal grid As DataGridView, ByVal row As Integer)
        For Each r As DataGridViewRow In grid.Rows
            ' A row index outside the grid, such as -1, unticks every row.
            r.Cells(0).Value = (r.Index = row)
        Next
    End Sub

    ''' <summary>
    ''' Queues the June 2020 period for the date dialog; tests chain their selection answers after
    ''' it.
    ''' </summary>
    Private Shared Function June() As DialogAnswers
        Return New DialogAnswers().Dates("01/06/2020", "30/06/2020")
    End Function

    ''' <summary>
    ''' Customers 1, 2 and 4 are dated in June and customer 3 on 1 Aug; customer 2 has null dates.
    ''' Aspirin is Schedule H and Brufen is not. S1 sells 2.5 Aspirins from batch B1, which purchase
    ''' P1 brought in on INV9. Money 77 is tied to prescription N1 through adjustvalue, and O1 is
    ''' the visit the register lists as Old.
    ''' </summary>
    Private Shared ReadOnly Base As String() = {
        "INSERT INTO company (yearfrom, yearto, prefix) VALUES ('2020-04-01 00:00:00','2021-03-31 00:00:00','A')",
        "INSERT INTO district (districtno, districtname) VALUES (1,'North Goa')",
        "INSERT INTO party (pcode, pname, address1, address2, city, phone1, accounttype, supplier, partydistrict, P_LastInvno) VALUES (1,'Alpha','A1','A2','Pune','111',1,0,NULL,NULL),(2,'Beta','B1','B2','Goa','222',1,0,1,'S0'),(3,'Gamma','G1','G2','Agra','333',1,0,NULL,NULL),(9,'Cipla','C1',NULL,'Mumbai','',2,1,NULL,NULL),(8,'Zydus','Z1','','Surat','',2,1,NULL,NULL),(7,'Omega','O1','','Delhi','',2,0,NULL,NULL)",
        "INSERT INTO Doctor (sno, pname, address1, address2, city, phone1, qualification, regno, specname) VALUES (5,'Dr Rao','','','','','MD','R1',''),(6,'Dr Shah','','','','','MS','R2','')",
        "INSERT INTO [group] (gno, groupname) VALUES (1,'Tabs'),(2,'Caps')",
        "INSERT INTO product (pno1, pno, pname, company, groupname, unit, pack1, pack2, mfg, mrp, minimum, maximum, purchasetax, ScheduleH) VALUES (11,11,'Aspirin',9,'Tabs',1,1,10,'Bayer',5,0,0,0,1),(12,12,'Brufen',9,'Caps',1,10,1,'Abbott',8,0,0,0,0)",
        "INSERT INTO RegularCust (sno, sdate, fromdate, todate, pcode, doctorno, noitem, remarks) VALUES (1,'2020-06-05 00:00:00','2020-06-01 00:00:00','2020-06-30 00:00:00',1,5,2,'r1'),(2,'2020-06-10 00:00:00',NULL,NULL,2,6,1,''),(3,'2020-08-01 00:00:00','2020-08-01 00:00:00','2020-08-31 00:00:00',3,5,1,''),(4,'2020-06-20 00:00:00','2020-06-20 00:00:00','2020-07-19 00:00:00',1,6,1,'')",
        "INSERT INTO RegularCustdetail (sno, pno1, quantity, fordays) VALUES (1,11,2,30),(1,12,1,15),(2,12,3,10),(3,11,9,9),(4,11,4,20)",
        "INSERT INTO stock (pno1, batchno, expdate, mrp) VALUES (11,'B1','2022-05-31 00:00:00',5),(11,'B0',NULL,6)",
        "INSERT INTO sale (invno, invdate, type, pcode, doctorno, address1, address2) VALUES ('S0','2020-05-10 00:00:00','SL',2,5,'Beta','Goa'),('S1','2020-06-02 00:00:00','SL',1,5,'Alpha','Pune'),('S2','2020-06-25 00:00:00','SL',1,6,'Alpha','Pune')",
        "INSERT INTO saledetail (invno, pno1, batchno, quantity, freequantity, repqty) VALUES ('S0',11,'B1',1,0,0),('S1',11,'B1',2.5,0,0),('S2',12,'B2',3,0,0)",
        "INSERT INTO transferout (invno, invdate, pcode) VALUES ('T1','2020-06-15 00:00:00',2)",
        "INSERT INTO pack (invno, invdate, pcode) VALUES (1,'2020-07-02 00:00:00',3)",
        "INSERT INTO purchase (sno, sdate, invno, pcode) VALUES ('P1','2020-05-20 00:00:00','INV9',9),('P2','2020-06-12 00:00:00','INV10',3)",
        "INSERT INTO purchasedetail (sno, pno1, batchno) VALUES ('P1',11,'B1')",
        "INSERT INTO challan (sno, sdate, pcode) VALUES (1,'2020-06-18 00:00:00',8)",
        "INSERT INTO patient (regno, patientname, fatherhusbandname, address, city, sex, agetext, weight) VALUES ('P1','Ravi','Mohan','X St','Pune','M','30Y','70'),('P2','Sita','Ram','Y St','Goa','F','25Y','50')",
        "INSERT INTO doctorprescription (sno, sdate, regno, doctorname, problem, diagnosis, prescription, consultfees, validdays, nextvisitdate) VALUES ('N1','2020-06-03 00:00:00','P1',5,'Fever','Flu','Rest',100,7,'2020-06-10 00:00:00'),('N2','2020-06-15 00:00:00','P2',5,'Cough','Cold','Syrup',150,5,NULL),('N3','2020-06-20 00:00:00','P1',6,'Pain','Sprain','Ice',200,3,NULL),('O1','2020-06-10 00:00:00','P2',5,'Check','OK','None',50,1,NULL),('N4','2020-07-01 00:00:00','P1',5,'Fever','Flu','Rest',80,7,NULL)",
        "INSERT INTO money (mno, mdate) VALUES (77,'2020-06-03 00:00:00')",
        "INSERT INTO adjustvalue (fromno, tono, totype) VALUES (77,'N1','Prescription')"}

    <Fact>
    Public Sub RegularCustomerListsEveryDoctorsCustomersWithTheirProducts()
        TestSupport.NewDatabase(Base)
        ' Customer 3 is left out, customer 2's null dates show as the company year, and Alpha
        ' appears under both doctors.
        Assert.Equal(New String() {
            "|||||", "Dr Rao|||||", "Alpha|||||",
            "01/06/20 - 30/06/20|Aspirin|2|30|Tabs|Cipla", "|Brufen|1|15|Caps|Cipla", "|||||",
            "Dr Shah|||||", "Alpha|||||", "20/06/20 - 19/07/20|Aspirin|4|20|Tabs|Cipla",
            "Beta|||||", "01/04/20 - 31/03/21|Brufen|3|10|Caps|Cipla", "|||||"},
            Run(Function(w) w.RegularCustomerToolStripMenuItem, June()))
    End Sub

    <Fact>
    Public Sub PartyAndProductWiseWithNothingTickedShowEveryEntry()
        TestSupport.NewDatabase(Base)
        Dim seen As Integer() = Nothing
        ' Both dialogs left as they open give the party-wise view: Alpha's lines total 2 + 1 + 4 =
        ' 7 units and 30 + 15 + 20 = 65 days, Beta's single line gets no total, and the G Total
        ' counts 4 lines, 10 units and 75 days.
        Assert.Equal(New String() {
            "|||||||", "||Alpha|||||",
            "1|05/06/20|Dr Rao|01/06/20|30/06/20|Aspirin|2|30", "|||||Brufen|1|15", "4|20/06/20|Dr Shah|20/06/20|19/07/20|Aspirin|4|20", "||Party Total: 3||||7|65",
            "||Beta|||||", "2|10/06/20|Dr Shah|||Brufen|3|10",
            "|||||||", "||G Total : 4||||10|75", "|||||||"},
            Run(Function(w) w.PartyProductWiseToolStripMenuItem1, June().Selection().Selection()))
        ' Choosing row 1 switches to product-wise: Aspirin totals 2 + 4 = 6 units and 50 days,
        ' Brufen 1 + 3 = 4 and 25.
        Assert.Equal(New String() {
            "|||||", "Aspirin|||||",
            "Alpha|Dr Rao|01/06/20|30/06/20|2|30", "Alpha|Dr Shah|20/06/20|19/07/20|4|20", "Product Total : 2||||6|50",
            "Brufen|||||",
            "Alpha|Dr Rao|01/06/20|30/06/20|1|15", "Beta|Dr Shah|||3|10", "Product Total : 2||||4|25",
            "|||||", "G Total : 4||||10|75", "|||||"},
            Run(Function(w) w.PartyProductWiseToolStripMenuItem1, June().Selection(Sub(f) Choose(f.DataGridView1, 1)).Selection(Sub(f) seen = ColumnWidths(f.DataGridView1))))
        Assert.Equal(New Integer() {200, 200, 100, 100, 100, 100}, seen)
    End Sub

    <Fact>
    Public Sub ConjuctionSumsEachProductAtItsLastMrp()
        TestSupport.NewDatabase(Base)
        ' No dialog is answered and customer 3's August entry counts: Aspirin is 2 + 9 + 4 = 15
        ' units at 6.00, batch B0's MRP from the later stock row, giving 90.00. Brufen has no
        ' stock row, so 0.00.
        Assert.Equal(New String() {"||", "Aspirin|15|90.00", "Brufen|4|0.00", "||", "Total :|19|90.00", "||"},
                     Run(Function(w) w.RegularCustomerConjuctionToolStripMenuItem, New DialogAnswers()))
    End Sub

    <Fact>
    Public Sub ListOfRegularCustomerShowsEachProductLineInThePeriodWhenProductDetailIsTicked()
        TestSupport.NewDatabase(Base)
        ' With Product Detail ticked, each product line gets a row and customer 1's remark r1
        ' repeats on both lines; without it, each entry gets one row with an empty product cell.
        Assert.Equal(New String() {
            "|||||", "Alpha|A1|Pune|111|Aspirin|r1", "Alpha|A1|Pune|111|Brufen|r1",
            "Alpha|A1|Pune|111|Aspirin|", "Beta|B1|Goa|222|Brufen|", "|||||"},
            Run(Function(w) w.ListOfRegularCustomerToolStripMenuItem, June().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Product Detail"))))
        Assert.Equal(New String() {"|||||", "Alpha|A1|Pune|111||r1", "Alpha|A1|Pune|111||", "Beta|B1|Goa|222||", "|||||"},
                     Run(Function(w) w.ListOfRegularCustomerToolStripMenuItem, June().Selection()))
    End Sub

    <Fact>
    Public Sub MissingShowsEachDoseWithTheCustomersLastSale()
        TestSupport.NewDatabase(Base.Concat({"INSERT INTO sale (invno, invdate, type, pcode) VALUES ('S3','2020-07-03 00:00:00','SL',1)"}).ToArray())
        ' S3 on 3 July is Alpha's latest sale and Beta's is S0 in May; Gamma's August entry is
        ' listed with no sale date, as Gamma has no sale.
        Assert.Equal(New String() {
            "Jun20|Alpha|Aspirin|2|03/07/2020", "Jun20|Alpha|Aspirin|4|03/07/2020", "Jun20|Alpha|Brufen|1|03/07/2020",
            "Jun20|Beta|Brufen|3|10/05/2020", "Aug20|Gamma|Aspirin|9|", "||||"},
            Run(Function(w) w.RegularCustomerMissingToolStripMenuItem1, June().Selection()))
    End Sub

    <Fact>
    Public Sub NonMovingListsPartiesAndSuppliersWithoutDocumentsAndTransferOutCounts()
        TestSupport.NewDatabase(Base)
        ' Beta has only a June transfer and Alpha sold in June; Cipla's only purchase is in May,
        ' Zydus has a June challan and Omega is not a supplier. With TRANSFEROUT ticked Beta's
        ' transfer counts and the party section goes.
        Assert.Equal(New String() {"NON MOVING PARTY||||", "Beta|B1, B2|Goa|S0|", "||||", "NON MOVING SUPPLIER||||", "Cipla|C1|Mumbai||", "||||"},
                     Run(Function(w) w.NonMovingPartySupplierAccountToolStripMenuItem, June().Selection()))
        Assert.Equal(New String() {"NON MOVING SUPPLIER||||", "Cipla|C1|Mumbai||", "||||"},
                     Run(Function(w) w.NonMovingPartySupplierAccountToolStripMenuItem, June().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "TRANSFEROUT"))))
    End Sub

    <Fact>
    Public Sub NoBillingLeavesOutPartiesBilledByTheTickedTypes()
        TestSupport.NewDatabase(Base)
        ' Beta's only sale is in May, so Beta and Gamma are listed, Beta with district North Goa.
        ' In the 1 to 15 June run, TRANSFEROUT ticked, Beta's transfer on 15 June removes it.
        Assert.Equal(New String() {"||||", "Beta|B1|Goa|North Goa|222", "Gamma|G1|Agra||333", "||||", "|G TOTAL : 2|||", "||||"},
                     Run(Function(w) w.CustomerWithNoBillingToolStripMenuItem1, June().Selection()))
        Assert.Equal(New String() {"||||", "Gamma|G1|Agra||333", "||||", "|G TOTAL : 1|||", "||||"},
                     Run(Function(w) w.CustomerWithNoBillingToolStripMenuItem1, New DialogAnswers().Dates("01/06/2020", "15/06/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "TRANSFEROUT"))))
        ' Only the heading's start is compared; the text after As On is not set by the test data.
        Assert.StartsWith("NONE TRANSACTED PARTY FROM : 01/06/20 To : 15/06/20 As On : ", Window.lblGSTR.Text)
    End Sub

    <Fact>
    Public Sub PrescriptionRegisterShowsVisitsByDoctorWithFeeTotalsAndReceipt()
        TestSupport.NewDatabase(Base)
        Dim seen As New List(Of Integer())
        ' By default the June N visits are listed by doctor, Dr Rao's fees 100 + 150 = 250 and 450
        ' with Dr Shah's 200; N4 and O1 are left out. N1 carries receipt 77 of 03/06/20, and M and
        ' F read Male and Female.
        Assert.Equal(New String() {
            "|||||||||||||||||", "|||Dr Rao||||||||||||||",
            "N1|03/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|7|100.00|10/06/20|Fever|Flu|Rest|77|03/06/20",
            "N2|15/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|5|150.00||Cough|Cold|Syrup||",
            "|||D.Total : 2||||||||250.00||||||", "|||Dr Shah||||||||||||||",
            "N3|20/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|3|200.00||Pain|Sprain|Ice||",
            "|||Total : 3||||||||450.00||||||", "|||||||||||||||||"},
            Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, June().Selection(Sub(f) seen.AddRange({ColumnWidths(f.DataGridView1), ColumnWidths(f.DataGridView2)}))))
        Assert.Equal({New Integer() {200, 50}, New Integer() {200, 50}}, seen)
        Dim blank = "|||||||||||||||||"
        ' New and Old sections follow each other, and the G Total adds O1's 50 to 450, 500 over 4
        ' visits.
        Assert.Equal(New String() {
            "|||New||||||||||||||", blank, "|||Dr Rao||||||||||||||",
            "N1|03/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|7|100.00|10/06/20|Fever|Flu|Rest|77|03/06/20",
            "N2|15/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|5|150.00||Cough|Cold|Syrup||",
            "|||D.Total : 2||||||||250.00||||||", "|||Dr Shah||||||||||||||",
            "N3|20/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|3|200.00||Pain|Sprain|Ice||",
            "|||Total : 3||||||||450.00||||||", blank, "|||Old||||||||||||||", blank, "|||Dr Rao||||||||||||||",
            "O1|10/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|1|50.00||Check|OK|None||",
            "|||G Total : 4||||||||500.00||||||", blank},
            Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, June().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "NEW", "OLD"))))
        ' Ending on 14 June keeps only N1 and O1, with no doctor or section total, and the G Total
        ' is 100 + 50 = 150.
        Assert.Equal(New String() {
            "|||New||||||||||||||", blank, "|||Dr Rao||||||||||||||",
            "N1|03/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|7|100.00|10/06/20|Fever|Flu|Rest|77|03/06/20",
            "|||Old||||||||||||||", blank, "|||Dr Rao||||||||||||||",
            "O1|10/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|1|50.00||Check|OK|None||",
            "|||G Total : 2||||||||150.00||||||", blank},
            Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, New DialogAnswers().Dates("01/06/2020", "14/06/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "NEW", "OLD"))))
        ' With the detail ticked, each prescription lists its own medicines and diagnoses beside them.
        TestSupport.NewDatabase(Base.Concat({
            "INSERT INTO prescriptionDiagnosisDetail (sno, diagnosisName, diagnosisValue) VALUES ('N1','Fever','High'),('N1','Flu','Mild'),('N2','Cough','Dry')",
            "INSERT INTO Dosage (dosageno, dosagename) VALUES (1,'BD'),(2,'OD')",
            "INSERT INTO medicineRecommended (sno, medicinename, dosage, noofdays) VALUES ('N1',11,1,5),('N1',12,2,3),('N2',12,2,2)"}).ToArray())
        ' N1's medicines and diagnoses are paired row by row, Aspirin BD 5 beside Fever High, and
        ' the receipt moves to the last detail row; medicine and dosage numbers show as names.
        Dim detail = New String() {
            "N1|03/06/20|P1|Ravi|Mohan|30Y|Male|Pune|X St|70|7|100.00|10/06/20|Fever|Flu|Rest|||||||",
            "||||||||||||||||Aspirin|BD|5|Fever|High||", "||||||||||||||||Brufen|OD|3|Flu|Mild|77|03/06/20",
            "N2|15/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|5|150.00||Cough|Cold|Syrup|||||||",
            "||||||||||||||||Brufen|OD|2|Cough|Dry||", "|||D.Total : 2||||||||250.00|||||||||||"}
        Assert.Equal(detail,
            Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, June().Selection(Sub(f) f.Check1.Checked = True)).Skip(2).Take(6))
        ' The same detail with a doctor ticked and no diagnosis ticked.
        Assert.Equal(detail, Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, June().Selection(
            Sub(f)
                f.Check1.Checked = True
                DialogAnswers.TickRows(f.DataGridView2, "Dr Rao")
            End Sub)).Skip(2).Take(6))
        ' Old visits only: a prescription with two diagnoses is listed once.
        TestSupport.NewDatabase(Base.Concat({"INSERT INTO prescriptionDiagnosisDetail (sno, diagnosisName, diagnosisValue) VALUES ('O1','BP','Normal'),('O1','Sugar','High')"}).ToArray())
        Assert.Equal(New String() {"|||||||||||||||||", "|||Dr Rao||||||||||||||", "O1|10/06/20|P2|Sita|Ram|25Y|Female|Goa|Y St|50|1|50.00||Check|OK|None||", "|||||||||||||||||"},
            Run(Function(w) w.PrescriptionRegisterToolStripMenuItem1, June().Selection(Sub(f) Choose(f.DataGridView1, 1))))
    End Sub

    <Fact>
    Public Sub ScheduleH1RegisterListsSalesByGroupOrByScheduleHAndLogsTheRun()
        ' The folder is kept to open the database file afterwards and read the run log.
        Dim dir = TestSupport.NewDatabase(Base)
        ' With both dialogs left alone, June's S1 and S2 are listed. A quantity's decimal point
        ' shows as a dash, so 2.5 reads 2-5 and the total 2.5 + 3 = 5.5 reads 5-5. Batch B1 brings
        ' expiry 05/2022 and purchase INV9 of 20/05/20; batch B2 has neither.
        Assert.Equal(New String() {
            "||||||||||||",
            "S1|02/06/20|Dr Rao||Alpha|Pune|Aspirin|2-5|B1|Bayer|05/2022|INV9|20/05/20",
            "S2|25/06/20|Dr Shah||Alpha|Pune|Brufen|3-0|B2|Abbott|||",
            "||||||||||||", "||||||G Total : 2|5-5|||||", "||||||||||||"},
            Run(Function(w) w.ShedualH1RegisterToolStripMenuItem, June().Selection().Selection()))
        ' Reads, with the SQLite provider, the USERLOG row the report wrote: user NA, the report
        ' type and the period as year/month/day.
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(dir, "pmsur4.accdb"))
            cn.Open()
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "SELECT Username || '|' || Rtype || '|' || Recno FROM USERLOG"
                Assert.Equal("NA|Product Verification|2020/06/01 - 2020/06/30", CStr(cmd.ExecuteScalar()))
            End Using
        End Using
        ' Choosing row 1 keeps the Schedule H product, Aspirin, and drops Brufen.
        Assert.Equal(New String() {
            "||||||||||||",
            "S1|02/06/20|Dr Rao||Alpha|Pune|Aspirin|2-5|B1|Bayer|05/2022|INV9|20/05/20",
            "||||||||||||", "||||||G Total : 1|2-5|||||", "||||||||||||"},
            Run(Function(w) w.ShedualH1RegisterToolStripMenuItem, June().Selection(Sub(f) Choose(f.DataGridView1, 1)).Selection()))
    End Sub

    <Fact>
    Public Sub ScheduleH1RegisterDefaultsToGroupWiseAndSubtotalsOnlyEachGroupsOwnLines()
        ' Adds S4, one more Aspirin sold to Alpha on 28 June.
        TestSupport.NewDatabase(Base.Concat({
            "INSERT INTO sale (invno, invdate, type, pcode, doctorno, address1, address2) VALUES ('S4','2020-06-28 00:00:00','SL',1,5,'Alpha','Pune')",
            "INSERT INTO saledetail (invno, pno1, batchno, quantity, freequantity, repqty) VALUES ('S4',11,'B1',1,0,0)"}).ToArray())
        ' Neither type ticked: group-wise, so Brufen (not Schedule H) is listed too.
        Assert.Equal(New String() {
            "||||||||||||",
            "S1|02/06/20|Dr Rao||Alpha|Pune|Aspirin|2-5|B1|Bayer|05/2022|INV9|20/05/20",
            "S2|25/06/20|Dr Shah||Alpha|Pune|Brufen|3-0|B2|Abbott|||",
            "S4|28/06/20|Dr Rao||Alpha|Pune|Aspirin|1-0|B1|Bayer|05/2022|INV9|20/05/20",
            "||||||||||||", "||||||G Total : 3|6-5|||||", "||||||||||||"},
            Run(Function(w) w.ShedualH1RegisterToolStripMenuItem, June().Selection(Sub(f) Choose(f.DataGridView1, -1)).Selection()))
        ' Grouped: Caps has one line, and Tabs' subtotal counts only its own two lines.
        Dim grouped = Run(Function(w) w.ShedualH1RegisterToolStripMenuItem, June().Selection().Selection(Sub(f) f.Check1.Checked = True))
        ' Caps comes first, and Tabs' subtotal is 2.5 + 1 = 3.5, shown as 3-5.
        Assert.Equal("||||||Caps|||||||", grouped(2))
        Assert.Equal("||||||Tabs|||||||", grouped(5))
        Assert.Equal("||||||Total : 2|3-5||||||", grouped(8))
    End Sub
End Class
