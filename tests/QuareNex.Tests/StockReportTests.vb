''' <summary>
''' Drives the stock, ledger and order reports of the report window over a seeded database and
''' checks the grid row by row. Each test seeds tables with NewDatabase and queues answers with
''' DialogAnswers for the dialogs a report opens: a date range, then ticks in a selection form's
''' grids or its Check1 box. It then clicks a report item and checks that no queued answer is left
''' pending. StockRows is the common data; LedgerRows adds one document of each movement kind for
''' product 101, batch Z3. Rows are compared as cells joined by '|', so an empty cell shows as an
''' empty slot.
''' </summary>
<Collection("Windows")>
Public Class StockReportTests
    Private Shared Function Row(ByVal grid As DataGridView, ByVal r As Integer) As String
        Return String.Join("|", Cells(grid, r))
    End Function

    ''' <summary>
    ''' Products name their company by pcode in the fourth value: 101 to 104 are Alpha's, 201 is
    ''' Beta's and 301 is Gamma's. Only Amoxy's batch A1 holds stock (3.5); every other stock row is
    ''' at 0.
    ''' </summary>
    Private Shared ReadOnly StockRows As String() = {
        "INSERT INTO company VALUES ('2019-04-01 00:00:00','2020-03-31 00:00:00','')",
        "INSERT INTO parameter (batchprintname) VALUES (NULL)",
        "INSERT INTO party (pcode, pname, accounttype) VALUES (1,'Alpha',2),(2,'Beta',2),(3,'Gamma',2),(10,'Medico',1),(20,'Cash',1)",
        "INSERT INTO unit VALUES (1,'TAB')",
        "INSERT INTO product VALUES (101,101,'Zincovit',1,'VIT',1,10,1,'M',55.5,5,50,12,0),(102,102,'Amoxy',1,'ANTI',1,10,2,'M',120,2,20,5,1),(103,103,'Calcium',1,'VIT',1,15,1,'M',30,0,0,0,0),(104,104,'Dolo',1,'TAB',1,15,1,'M',30,0,0,0,0),(201,201,'Cough Syp',2,'SYR',1,1,1,'M',80,1,10,12,0),(301,301,'Gamma Tab',3,'TAB',1,10,1,'G',10,0,0,0,0)",
        "INSERT INTO prodstockopening VALUES (101,'Z1','',10,0),(102,'A1','',5,0),(301,'G1','',2,0)",
        "INSERT INTO stock (pno1,pno2,batchno,quantity,mrp,salerate,purchaserate,scheme,discount) VALUES (101,1,'Z1',0,55.5,50,40,'10+1',2),(101,2,'Z2',0,56,51,41,'5+1',3),(102,1,'A1',3.5,120,110,90,'',0),(201,1,'C1',0,80,70,60,'',0)",
        "INSERT INTO purchase (sno,sdate,invno,invdate,type,pcode) VALUES ('1','2019-12-01 00:00:00','INV9','2019-11-30 00:00:00','GST',10)",
        "INSERT INTO purchasedetail (sno,pno1,batchno,qtybilled,qtyfree,qtyrepl) VALUES ('1',101,'Z2',10,0,0),('1',201,'C1',20,0,0)",
        "INSERT INTO sale (invno,invdate,type,pcode) VALUES ('S1','2020-01-10 00:00:00','CA',20),('S2','2020-01-20 00:00:00','CR',20),('S0','2019-12-15 00:00:00','CA',20)",
        "INSERT INTO saledetail (invno,pno1,batchno,quantity,freequantity,repqty) VALUES ('S1',101,'Z1',20,0,0),('S1',201,'C1',20,0,0),('S2',102,'A1',2,0,0),('S2',301,'G1',2,0,0),('S0',104,'',1,0,0),('S2',103,'',1,0,0)"}

    ''' <summary>
    ''' All added movements are for Zincovit batch Z3, against Medico (10) or Cash (20), and all but
    ''' purchase 3 of 5 February fall in January 2020.
    ''' </summary>
    Private Shared ReadOnly LedgerRows As String() = StockRows.Concat({
        "INSERT INTO purchase (sno,sdate,invno,invdate,type,pcode,remarks) VALUES ('2','2020-01-05 00:00:00','INV12','2020-01-04 00:00:00','GST',10,'first'),('3','2020-02-05 00:00:00','INV13','2020-02-04 00:00:00','GST',10,'')",
        "INSERT INTO purchasedetail (sno,pno1,batchno,qtybilled,qtyfree,qtyrepl,purchaserate,excise,godownname) VALUES ('2',101,'Z3',30,2,0,40,0,''),('3',101,'Z3',7,0,0,40,0,'')",
        "INSERT INTO breakage VALUES (1,'2020-01-25 00:00:00',10,'')",
        "INSERT INTO breakagedetail VALUES (1,101,'Z3',3,0,40,120,'')",
        "INSERT INTO credit VALUES ('C1','2020-01-06 00:00:00',20,0,'')",
        "INSERT INTO creditdetail VALUES ('C1',101,'Z3',4,0,40,160,'F','')",
        "INSERT INTO transferin (sno,sdate,invno,invdate,type,pcode,postinginreport) VALUES ('7','2020-01-07 00:00:00','TI1','2020-01-07 00:00:00','BR',10,1)",
        "INSERT INTO transferindetail (sno,pno1,batchno,qtybilled,qtyfree,qtyrepl,purchaserate,excise) VALUES ('7',101,'Z3',5,0,0,40,0)",
        "INSERT INTO surplus VALUES (1,'2020-01-08 00:00:00',10,'')",
        "INSERT INTO surplusdetail VALUES (1,101,'Z3',1,0,40,40,'')",
        "INSERT INTO challan VALUES (1,'2020-01-09 00:00:00','CH1','2020-01-09 00:00:00',10,0,'',0)",
        "INSERT INTO challandetail VALUES (1,101,'Z3',2,0,0,0,40,80,'')",
        "INSERT INTO salesreturndetail VALUES ('S1',101,'Z1',1,0,50,50,'F','')",
        "INSERT INTO sample VALUES (1,'2020-01-11 00:00:00',20,0,'',1)",
        "INSERT INTO sampledetail VALUES (1,101,'Z3',1,0,0,0,0,'')",
        "INSERT INTO transferout (invno,invdate,type,pcode,postinginreport) VALUES ('O1','2020-01-12 00:00:00','BR',20,1)",
        "INSERT INTO transferoutdetail (invno,pno1,batchno,quantity,freequantity,repqty,rate) VALUES ('O1',101,'Z3',2,0,0,45)",
        "INSERT INTO debit VALUES ('D1','2020-01-13 00:00:00',10,0,0,'')",
        "INSERT INTO debitdetail VALUES ('D1',101,'Z3',1,0,40,40,'F','')",
        "INSERT INTO shortage VALUES (1,'2020-01-14 00:00:00',10,'')",
        "INSERT INTO shortagedetail VALUES (1,101,'Z3',1,0,40,40,'')",
        "INSERT INTO pack VALUES (1,'2020-01-15 00:00:00',20,0,'',0,0)",
        "INSERT INTO packdetail VALUES (1,101,'Z3',1,0,0,0,NULL,50,50,'','')",
        "INSERT INTO hold VALUES (1,'2020-01-16 00:00:00',20,'')",
        "INSERT INTO holddetail VALUES (1,101,'Z3',1,0,50,50,'')",
        "INSERT INTO PurReturnDetail VALUES ('2',101,'Z3',2,0,40,80,'F','')",
        "INSERT INTO replaceout VALUES (1,'2020-01-17 00:00:00',0,NULL,10,'')",
        "INSERT INTO replaceoutdetail VALUES (1,0,101,'Z3',1,0,0,40,40,'F','')",
        "INSERT INTO replacein VALUES (1,'2020-01-18 00:00:00',10,'')",
        "INSERT INTO replaceindetail VALUES (1,101,'Z3',1,0,40,40,'F','')",
        "INSERT INTO release VALUES (1,'2020-01-19 00:00:00',10,'')",
        "INSERT INTO releasedetail VALUES (1,101,'Z3',1,0,40,40,'')"}).ToArray()

    <Fact>
    Public Sub ProductDetailListsTheTickedCompaniesOrAllWhenNoneTicked()
        TestSupport.NewDatabase(StockRows)
        Dim w = TestSupport.OpenReportWindow()
        ' Ticking Beta and Gamma limits the list to their products, each under a row naming its
        ' company.
        Dim answers = New DialogAnswers().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Beta", "Gamma"))
        w.ProductDetailToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(7, w.dg.RowCount)
        Assert.Equal("|Beta|||||||||", Row(w.dg, 1))
        Assert.Equal("201|Cough Syp|1 X 1|TAB|SYR|M|80.00|1|10|12|", Row(w.dg, 2))
        Assert.Equal("|Gamma|||||||||", Row(w.dg, 3))
        Assert.Equal("301|Gamma Tab|10 X 1|TAB|TAB|G|10.00|0|0|0|", Row(w.dg, 4))
        Assert.Equal("|Total : 2|||||||||", Row(w.dg, 6))

        ' With nothing ticked, all six products are listed; Amoxy shows YES in its last cell,
        ' being the only product whose last value is 1.
        answers = New DialogAnswers().Selection()
        w.ProductDetailToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("102|Amoxy|10 X 2|TAB|ANTI|M|120.00|2|20|5|YES", Row(w.dg, 2))
        Assert.Equal("|Total : 6|||||||||", Row(w.dg, 11))
    End Sub

    <Fact>
    Public Sub ShortListCompanyWiseShowsMovedProductsWithoutStockWithAndWithoutBatch()
        TestSupport.NewDatabase(StockRows)
        Dim w = TestSupport.OpenReportWindow()
        ' Over January 2020 for Alpha and Beta, products sold with no stock are listed: Calcium
        ' and Zincovit for Alpha, Cough Syp for Beta. Amoxy is left out while A1 holds 3.5, and
        ' Dolo's only sale, S0, is in December.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Alpha", "Beta"))
        w.CompanyWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(9, w.dg.RowCount)
        ' Calcium has no stock or purchase, so only its sale CR-S2 is filled. Zincovit takes
        ' purchase INV9 and the rates, scheme and discount of batch Z2, the batch INV9 brought in.
        Assert.Equal("103|Calcium|15X1|Alpha||||||CR-S2|20/01/20|||||", Row(w.dg, 1))
        Assert.Equal("101|Zincovit|10X1|Alpha|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|56.00|51.0000|41.0000|5+1|3", Row(w.dg, 2))
        Assert.Equal("|Total : 2||||||||||||||", Row(w.dg, 3))
        Assert.Equal("201|Cough Syp|1X1|Beta|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|80.00|70.0000|60.0000||0", Row(w.dg, 5))
        Assert.Equal("|G Total - 3||||||||||||||", Row(w.dg, 7))

        ' Check1 adds a BATCH column after NAME. With no company ticked, Gamma Tab joins the list
        ' for G Total - 4, its batch cell empty because G1 has an opening row but no stock row.
        answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) f.Check1.Checked = True)
        w.CompanyWiseToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("NO,NAME,BATCH,PACKING,COMPANY", String.Join(",", w.dg.Columns.Cast(Of DataGridViewColumn)().Take(5).Select(Function(c) c.HeaderText)))
        Assert.Equal("101|Zincovit|Z1|10X1|Alpha|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|56.00|51.0000|41.0000|5+1|3", Row(w.dg, 2))
        Assert.Equal("201|Cough Syp|C1|1X1|Beta|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|80.00|70.0000|60.0000||0", Row(w.dg, 5))
        Assert.Equal("301|Gamma Tab||10X1|Gamma||||||CR-S2|20/01/20|||||", Row(w.dg, 7))
        Assert.Equal("|G Total - 4|||||||||||||||", Row(w.dg, 9))
    End Sub

    <Fact>
    Public Sub ShortListCurrentUsesTheChosenPeriod()
        TestSupport.NewDatabase(StockRows)
        Dim w = TestSupport.OpenReportWindow()
        ' This report opens only the date dialog and covers every company under its own heading
        ' and total; the last cell reads 3.00 here where the company-wise list shows 3.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020")
        w.CurrentToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(11, w.dg.RowCount)
        Assert.Equal("|Alpha||||||||||||||", Row(w.dg, 1))
        Assert.Equal("103|Calcium|15X1|Alpha||||||CR-S2|20/01/20|||||", Row(w.dg, 2))
        Assert.Equal("101|Zincovit|10X1|Alpha|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|56.00|51.0000|41.0000|5+1|3.00", Row(w.dg, 3))
        Assert.Equal("|Total : 2||||||||||||||", Row(w.dg, 4))
        Assert.Equal("201|Cough Syp|1X1|Beta|Medico|GST|01/12/19|INV9|30/11/19|CA-S1|10/01/20|80.00|70.0000|60.0000||0.00", Row(w.dg, 6))
        Assert.Equal("301|Gamma Tab|10X1|Gamma||||||CR-S2|20/01/20|||||", Row(w.dg, 8))
        Assert.Equal("|G Total : 4||||||||||||||", Row(w.dg, 10))
    End Sub

    <Fact>
    Public Sub StockReportForLooseQtySplitsStripsAndLoose()
        TestSupport.NewDatabase(StockRows)
        Dim w = TestSupport.OpenReportWindow()
        ' No dialog opens; only Amoxy has stock, and its 3.5 under packing 10 X 2 is shown split
        ' as 3 and 1.
        w.ALLToolStripMenuItem1.PerformClick()
        Assert.Equal(5, w.dg.RowCount)
        Assert.Equal("|Alpha|||", Row(w.dg, 1))
        Assert.Equal("102|Amoxy|10 X 2|3|1", Row(w.dg, 2))
        Assert.Equal("|G Total : 1|||", Row(w.dg, 4))
    End Sub

    <Fact>
    Public Sub StockLedgerRunsTheBalanceThroughEachMovementFiltersByPartyAndRunsWithOneParty()
        ' These add February movements for Z3: sale S4 to Cash on 10 February, pack 3 of 16
        ' February with a return of 1, pack 2 with a return of 2, and challan 4 entered on 1 March
        ' but carrying 12 February as its second date.
        TestSupport.NewDatabase(LedgerRows.Concat({"INSERT INTO sale (invno,invdate,type,pcode) VALUES ('S4','2020-02-10 00:00:00','CA',20)",
                                                   "INSERT INTO saledetail (invno,pno1,batchno,quantity,freequantity,repqty) VALUES ('S4',101,'Z3',1,0,0)",
                                                   "INSERT INTO pack VALUES (2,'2020-02-15 00:00:00',20,0,'',1,0)",
                                                   "INSERT INTO packreturndetail VALUES (2,101,'Z3',2,0,50,100,'F',''),(3,101,'Z3',1,0,50,50,'F','')",
                                                   "INSERT INTO pack VALUES (3,'2020-02-16 00:00:00',20,0,'',0,0)",
                                                   "INSERT INTO challan VALUES (4,'2020-03-01 00:00:00','CH4','2020-02-12 00:00:00',20,0,'',0)",
                                                   "INSERT INTO challandetail VALUES (4,101,'Z3',2,0,0,0,40,80,'')"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        ' The January opening balance is 20: opening stock 10 of Z1 plus the 10 of Z2 bought on
        ' INV9 in December.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Zincovit"))
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("||Zincovit|20|||||||||||||||", Row(w.dg, 1))
        ' Purchase return 2 is dated by purchase 2's invoice date 04/01, so it comes first: 2 out
        ' takes 20 to 18, then 30 bought plus 2 free brings 50.
        Assert.Equal("04/01/2020|PUR R- 2|Medico|Z3|0|0|0|0|2|0|0|2|40.00|18.0|80.00|first|||", Row(w.dg, 2))
        Assert.Equal("05/01/2020|PUR-2/INV12|Medico|Z3|30|2|0|32|0|0|0|0|40.00|50.0|1200.00|first|||", Row(w.dg, 3))
        ' Each move is cut to document, total in, total out and running balance (cells 1, 7, 11
        ' and 13), in date order from 6 to 25 January.
        Dim moves = Enumerable.Range(4, 16).Select(Function(r) String.Join(" ", {1, 7, 11, 13}.Select(Function(c) Row(w.dg, r).Split("|"c)(c))))
        Assert.Equal({"CDT-C1 4 0 54.0", "TIN-7/TI1 5 0 59.0", "SURPLUS- 1 1 0 60.0", "CH- 1 2 0 62.0", "SALE R-S1 1 0 63.0", "SALE-S1 0 20 43.0",
                      "SAMPLE-1 0 1 42.0", "TOUT-O1 0 2 40.0", "DBT-D1 0 1 39.0", "SHORTAGE- 1 0 1 38.0", "SCHA- 1 0 1 37.0", "HOLD- 1 0 1 36.0",
                      "REPL OUT- 1 0 1 35.0", "REPL IN- 1 1 0 36.0", "REL IN- 1 1 0 37.0", "BREAKAGE- 1 0 3 34.0"}, moves.ToArray())
        ' 45 billed plus 2 free makes 47 in, and 33 go out, so 20 + 47 - 33 leaves the closing
        ' 34.0.
        Assert.Equal("||Total:||45|2|0|47|33|0|0|33||34.0|||||", Row(w.dg, 20))
        Assert.Equal("||GTotal:||45|2|0|47|33|0|0|33|||||||", Row(w.dg, 22))

        answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                       DialogAnswers.TickRows(f.DataGridView1, "Zincovit")
                                                                                       DialogAnswers.TickRows(f.DataGridView2, "Cash")
                                                                                   End Sub)
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Ticking Cash keeps only party 20's documents. In 5 is credit 4 plus sales return 1; out
        ' 25 is sale 20, sample 1, transfer out 2, pack 1 and hold 1.
        Assert.Equal({"CDT-C1", "SALE R-S1", "SALE-S1", "SAMPLE-1", "TOUT-O1", "SCHA- 1", "HOLD- 1"}, Enumerable.Range(2, 7).Select(Function(r) Row(w.dg, r).Split("|"c)(1)).ToArray())
        Assert.Equal("||Total:||5|0|0|5|25|0|0|25||0.0|||||", Row(w.dg, 9))

        ' For 1 to 14 December 2019, each product shows only its INV9 purchase, and both balances
        ' reach 20: 0 + 20 for Cough Syp and 10 + 10 for Zincovit.
        answers = New DialogAnswers().Dates("01/12/2019", "14/12/2019").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Zincovit", "Cough Syp"))
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Only the first 34 characters are compared: date, document, party, batch and billed
        ' quantity.
        Assert.Equal({"01/12/2019|PUR-1/INV9|Medico|C1|20", "01/12/2019|PUR-1/INV9|Medico|Z2|10"}, {2, 4}.Select(Function(r) Row(w.dg, r).Substring(0, 34)).ToArray())
        Assert.Equal("||GTotal:||30|0|0|30|0|0|0|0|||||||", Row(w.dg, 6))
        Assert.Equal({"20.0", "20.0"}, {2, 4}.Select(Function(r) Cells(w.dg, r)(13)).ToArray())

        ' February opens at January's closing 34; purchase 3 adds 7 to reach 41, and sale S4 then
        ' takes it to 40.
        answers = New DialogAnswers().Dates("01/02/2020", "29/02/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Zincovit"))
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("05/02/2020|PUR-3/INV13|Medico|Z3|7|0|0|7|0|0|0|0|40.00|41.0|280.00||||", Row(w.dg, 2))
        Assert.Equal({"SALE-S4", "40.0"}, {1, 13}.Select(Function(c) Cells(w.dg, 3)(c)).ToArray())

        answers = New DialogAnswers().Dates("01/02/2020", "29/02/2020").Selection(Sub(f)
                                                                                       DialogAnswers.TickRows(f.DataGridView1, "Zincovit")
                                                                                       DialogAnswers.TickRows(f.DataGridView2, "Cash")
                                                                                   End Sub)
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' With Cash ticked, only Cash's rows are listed, yet the balance runs from the full
        ' opening 34. S4 leaves 33, challan 4, placed on 12 February, adds 2, and pack return 3
        ' adds 1; pack 2's return of 2 is not among them.
        Assert.Equal("10/02/2020|SALE-S4|Cash|Z3|0|0|0|0|1|0|0|1||33.0|||||", Row(w.dg, 2))
        Assert.Equal("12/02/2020|CH- 4|Cash|Z3|2|0|0|2|0|0|0|0|40.00|35.0|80.00||||", Row(w.dg, 3))
        Assert.Equal("16/02/2020|PACK RT- 3|Cash|Z3|1|0|0|1|0|0|0|0|50.00|36.0|50.00||||", Row(w.dg, 4))
        Assert.Equal("||GTotal:||3|0|0|3|1|0|0|1|||||||", Row(w.dg, 7))
    End Sub

    <Fact>
    Public Sub StockLedgerTotalsAProductWithAnApostropheInItsName()
        TestSupport.NewDatabase(StockRows.Concat({
            "INSERT INTO product VALUES (401,401,'Baby''s Oil',1,'OIL',1,1,1,'M',90,0,0,0,0)",
            "INSERT INTO purchase (sno,sdate,invno,invdate,type,pcode,remarks) VALUES ('5','2020-01-05 00:00:00','INV15','2020-01-04 00:00:00','GST',10,'')",
            "INSERT INTO purchasedetail (sno,pno1,batchno,qtybilled,qtyfree,qtyrepl,purchaserate,excise,godownname) VALUES ('5',401,'B1',6,0,0,40,0,'')",
            "INSERT INTO replacein VALUES (1,'2020-01-18 00:00:00',10,'')",
            "INSERT INTO replaceindetail VALUES (1,401,'B1',1,0,40,40,'F','')",
            "INSERT INTO release VALUES (1,'2020-01-19 00:00:00',10,'')",
            "INSERT INTO releasedetail VALUES (1,401,'B1',1,0,40,40,'')"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        ' The product is ticked by a name holding an apostrophe. Its January moves, 6 bought plus
        ' 1 replaced in and 1 released, total 8 in from an opening of 0.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Baby's Oil"))
        w.StockLedgerProductToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("||Baby's Oil|0|||||||||||||||", Row(w.dg, 1))
        Assert.Equal("||Total:||8|0|0|8|0|0|0|0||8.0|||||", Row(w.dg, 5))
    End Sub

    <Fact>
    Public Sub ProductAnalysisListsTheTickedProductsBySourceAndBatch()
        TestSupport.NewDatabase(LedgerRows.Concat({
            "INSERT INTO purchase (sno,sdate,invno,invdate,type,pcode) VALUES ('4','2019-11-15 00:00:00','INV8','2019-11-15 00:00:00','GST',10)",
            "INSERT INTO purchasedetail (sno,pno1,batchno,qtybilled,mrp,netrate,discountper,scheme) VALUES ('1',102,'A1',5,120,90,5,'2+1'),('1',101,'Z1',4,60,45,0,''),('4',102,'A0',1,120,90,0,''),('2',102,'A2',1,120,90,0,'')",
            "INSERT INTO transferin (sno,sdate,invno,invdate,type,pcode,postinginreport) VALUES ('8','2020-02-07 00:00:00','TI2','2020-02-07 00:00:00','BR',10,1)",
            "INSERT INTO transferindetail (sno,pno1,batchno,qtybilled) VALUES ('8',101,'Z3',1)"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        ' Amoxy and Zincovit are ticked in the second grid for December 2019 to January 2020. Each
        ' product row is followed by its batches, labelled with the source's type and sno. A0 is
        ' absent because purchase 4 of 15 November falls before the period.
        Dim answers = New DialogAnswers().Dates("01/12/2019", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView2, "Amoxy", "Zincovit"))
        w.ProductAnalysisReportToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal({"", "Amoxy", "A1", "A2", "Zincovit", "Z1", "Z2", "Z3", ""}, Column(w.dg, 0))
        Assert.Equal({"", "", "GST-1", "GST-2", "", "GST-1", "GST-1", "GST-2", ""}, Column(w.dg, 1))
        ' The price cells come from that purchasedetail row: mrp 120, netrate 90, discountper 5
        ' and scheme 2+1.
        Assert.Equal("A1|GST-1|01/12/19|INV9|30/11/19|Medico|120.00|90.00|5|2+1", Row(w.dg, 2))
        Assert.Equal("Z1|GST-1|01/12/19|INV9|30/11/19|Medico|60.00|45.00|0|", Row(w.dg, 5))

        answers = New DialogAnswers().Dates("01/12/2019", "31/01/2020").Selection(Sub(f)
                                                                                       ' Moving the tick in the first grid from its first
                                                                                       ' row to its second leaves only transfer-in TI1 of 7
                                                                                       ' January (BR-7); TI2 of 7 February is outside the
                                                                                       ' period.
                                                                                       f.DataGridView1.Rows(0).Cells(0).Value = False
                                                                                       f.DataGridView1.Rows(1).Cells(0).Value = True
                                                                                   End Sub)
        w.ProductAnalysisReportToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(4, w.dg.RowCount)
        Assert.Equal("Z3|BR-7|07/01/20|TI1|07/01/20|Medico||||", Row(w.dg, 2))

        ' Check1 brings a second selection dialog, and ticking Z1 there narrows Zincovit to that
        ' one batch.
        answers = New DialogAnswers().Dates("01/12/2019", "31/01/2020").Selection(Sub(f)
                                                                                       DialogAnswers.TickRows(f.DataGridView2, "Zincovit")
                                                                                       f.Check1.Checked = True
                                                                                   End Sub).Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Z1"))
        w.ProductAnalysisReportToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal({"", "Zincovit", "Z1", ""}, Column(w.dg, 0))
        Assert.Equal("Z1|GST-1|01/12/19|INV9|30/11/19|Medico|60.00|45.00|0|", Row(w.dg, 2))
    End Sub

    <Fact>
    Public Sub PurchaseOrderDailyWantingSumsOpenOrdersOfThePeriod()
        TestSupport.NewDatabase(StockRows.Concat({
            "INSERT INTO purchasedetail (sno,pno1,batchno,qtybilled,mrp,netrate) VALUES ('1',102,'A1',5,120,90)",
            "INSERT INTO Prodsupplier VALUES (101,20,0),(0,10,2)",
            "INSERT INTO OrderGenTemp VALUES (101,3,'BLANK','2020-01-15 00:00:00',0),(101,12,'urgent','2020-01-16 00:00:00',0),(102,5,'BLANK','2020-01-20 00:00:00',0),(201,3,'x','2020-01-20 00:00:00',1),(301,4,'old','2020-01-01 00:00:00',0)"}).ToArray())
        Dim w = TestSupport.OpenReportWindow()
        ' Orders dated 2 to 31 January are summed per product: Zincovit's 3 and 12 make (15), and
        ' Amoxy has (5). The 301 order of 1 January falls before the period, and the 201 order,
        ' with 1 in its last value, is not listed either.
        Dim answers = New DialogAnswers().Dates("02/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                       f.DataGridView1.Rows(1).Cells(0).Value = True
                                                                                       f.DataGridView2.Rows(0).Cells(0).Value = True
                                                                                   End Sub)
        w.PurchaseOrderToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(3, w.dg.RowCount)
        ' A remark of BLANK shows as an empty cell, while Zincovit shows 'urgent', the remark of
        ' one of its two orders.
        Assert.Equal("Amoxy [Alpha] (5) [Medico] []|", Row(w.dg, 1))
        Assert.Equal("Zincovit [Alpha] (15) [] [Cash]|urgent", Row(w.dg, 2))
    End Sub
End Class
