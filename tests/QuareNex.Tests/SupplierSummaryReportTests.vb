''' <summary>
''' Runs four supplier reports of the report window end to end and checks the grids they produce.
''' Each test seeds a fresh database, opens the window and queues answers for the date and selection
''' dialogs. It then clicks a menu item and reads the grid back as trimmed text. Pending being zero
''' shows that every queued dialog appeared and was answered. Rows dated in February fall outside
''' the 01/01–31/01/2020 period, so they test the period filter.
''' </summary>
<Collection("Windows")>
Public Class SupplierSummaryReportTests
    ''' <summary>
    ''' Shared seed for the two supplier summary tests: four suppliers, one customer, purchases,
    ''' transfers in, a debit note and a voucher payment. P3 is dated outside January.
    ''' </summary>
    Private Shared Sub Data()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname, supplier) VALUES (1,'Alpha Dist',1),(2,'Beta Dist',1),(3,'Gamma Dist',1),(4,'Delta Dist',1),(5,'Cust A',0)",
            "INSERT INTO product (pno1, pname) VALUES (100,'Para'),(101,'Dolo'),(102,'Crocin'),(103,'Amla')",
            "INSERT INTO purchase (sno, sdate, pcode, gross, paid) VALUES ('P1','2020-01-05 00:00:00',1,123.45,100),('P2','2020-01-10 00:00:00',2,50.5,0),('P3','2020-02-10 00:00:00',1,999,0)",
            "INSERT INTO purchasedetail (sno, pno1, mrp, netrate) VALUES ('P1',100,10,6),('P1',101,15,9.5),('P2',100,10,7.5),('P3',102,30,20)",
            "INSERT INTO transferin (sno, sdate, pcode, gross, paid) VALUES ('T1','2020-01-15 00:00:00',2,80.25,80),('T2','2020-01-16 00:00:00',4,42,0)",
            "INSERT INTO transferindetail (sno, pno1, mrp, netrate) VALUES ('T1',103,20,8),('T2',102,30,21)",
            "INSERT INTO debit (creditno, creditdate, pcode, gross) VALUES ('D1','2020-01-20 00:00:00',1,12.5)",
            "INSERT INTO Voucherdetail (pcode, mdate, dramount) VALUES (1,'2020-01-25 00:00:00',30)")
    End Sub

    <Fact>
    Public Sub SupplierSummaryGivesEachSuppliersPurchaseFiguresAndItsBestAndSoleSuppliedProducts()
        Data()
        Dim w = TestSupport.OpenReportWindow()
        ' The answers are queued before the click. The dialogs are modal, so the click does not
        ' return until the queue's timer has filled them and pressed OK. The date text is
        ' day/month/year.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.SupplierSummaryToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Gamma Dist has no January documents and Delta Dist has only a transfer in, so neither
        ' gets a block under the default selection. P3's 999 gross is left out by its February
        ' date.
        Assert.Equal(New String() {"", "Alpha Dist", "NO OF PURCHASES", "NO OF PRODUCTS", "GROSS VALUE", "NO OF UNIQUE PRODUCTS", "DEBIT NOTE MADE", "PAYMENT MADE", "OUTSTANDING",
                                   "NO OF PRODUCTS OF BEST SUPPLIER", "NO OF PRODUCTS FOR UNIQUE SUPPLIER", "", "Dolo [ 15-9.5 ]", "Para [ 10-6 ]", "",
                                   "Beta Dist", "NO OF PURCHASES", "NO OF PRODUCTS", "GROSS VALUE", "NO OF UNIQUE PRODUCTS", "DEBIT NOTE MADE", "PAYMENT MADE", "OUTSTANDING",
                                   "NO OF PRODUCTS OF BEST SUPPLIER", "NO OF PRODUCTS OF 2ND BEST SUPPLIER", "NO OF PRODUCTS FOR UNIQUE SUPPLIER", "", ""}, Column(w.dg, 0))
        ' Outstanding is gross less paid: 123.45 − 100 = 23.45 for Alpha and 50.50 − 0 = 50.50 for
        ' Beta. The third number in a product label is the margin on MRP, so Dolo gives (15 − 9.5)
        ' / 15 × 100 = 36.67.
        Assert.Equal(New String() {"", "", "1", "2", "123.45", "2", "12.50", "30.00", "23.45", "2", "1", "", "Dolo [ 15-9.5-36.67 ]", "", "",
                                   "", "1", "1", "50.50", "1", "0.00", "0.00", "50.50", "0", "1", "0", "", ""}, Column(w.dg, 1))
    End Sub

    <Fact>
    Public Sub SupplierSummaryWithTransferInOnlyGivesTheTickedSuppliersTransferFigures()
        Data()
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                ' Unticks the first document type so that only the transfer-in type ticked below
                ' stays selected.
                f.DataGridView1.Rows(0).Cells(0).Value = False
                DialogAnswers.TickRows(f.DataGridView1, "TRANSFERIN")
                DialogAnswers.TickRows(f.DataGridView2, "Alpha Dist", "Beta Dist")
            End Sub)
        w.SupplierSummaryToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(New String() {"", "Alpha Dist", "NO OF PURCHASES", "NO OF PRODUCTS", "GROSS VALUE", "NO OF UNIQUE PRODUCTS", "DEBIT NOTE MADE", "PAYMENT MADE", "OUTSTANDING",
                                   "NO OF PRODUCTS OF BEST SUPPLIER", "NO OF PRODUCTS FOR UNIQUE SUPPLIER", "", "",
                                   "Beta Dist", "NO OF PURCHASES", "NO OF PRODUCTS", "GROSS VALUE", "NO OF UNIQUE PRODUCTS", "DEBIT NOTE MADE", "PAYMENT MADE", "OUTSTANDING",
                                   "NO OF PRODUCTS OF BEST SUPPLIER", "NO OF PRODUCTS OF 2ND BEST SUPPLIER", "NO OF PRODUCTS FOR UNIQUE SUPPLIER", "", "Amla [ 20-8 ]", ""}, Column(w.dg, 0))
        ' Alpha's debit note and payment still show with no transfers. Beta's outstanding is 80.25
        ' − 80 = 0.25, and Amla's margin is (20 − 8) / 20 × 100 = 60.00. Delta's T2 drops out
        ' because only Alpha and Beta are ticked.
        Assert.Equal(New String() {"", "", "0", "0", "0.00", "0", "12.50", "30.00", "0.00", "0", "0", "", "",
                                   "", "1", "1", "80.25", "1", "0.00", "0.00", "0.25", "1", "1", "1", "", "Amla [ 20-8-60.00 ]", ""}, Column(w.dg, 1))
    End Sub

    <Fact>
    Public Sub BreakageSupplierWithTransferOutOnlyGivesEachProductItsOwnReturnsAndDebitNotes()
        ' D2 and its Crocin quantity of 9 fall in February. Crocin's only January figure therefore
        ' comes from the purchase return, whose creditno P1 matches the purchase number.
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname, accounttype) VALUES (1,'Alpha Dist',2),(2,'Beta Dist',2)",
            "INSERT INTO product (pno1, pname, pack1, pack2) VALUES (100,'Para',10,1),(101,'Crocin',20,1),(102,'Dolo',15,1)",
            "INSERT INTO debit (creditno, creditdate, pcode) VALUES ('D1','2020-01-10 00:00:00',1),('D2','2020-02-10 00:00:00',1)",
            "INSERT INTO debitdetail (creditno, pno1, quantity, quantityfree, amount, status) VALUES ('D1',100,2,0,20,'B'),('D1',102,4,0,40,'F'),('D2',101,9,0,90,'E')",
            "INSERT INTO purchase (sno, sdate, pcode) VALUES ('P1','2020-01-12 00:00:00',1)",
            "INSERT INTO PurReturnDetail (creditno, pno1, quantity, quantityfree, amount, status) VALUES ('P1',101,3,1,30,'E')")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                f.DataGridView1.Rows(0).Cells(0).Value = False
                DialogAnswers.TickRows(f.DataGridView1, "TransferOut")
            End Sub)
        w.SupplierToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(New String() {"", "Alpha Dist", "Crocin", "", "Dolo", "", "Para", "Total :", "", "G Total :", ""}, Column(w.dg, 1))
        ' Crocin's return counts billed plus free, 3 + 1 = 4, with an amount of 30. Each status
        ' lands in its own column pair: B for Para, E for Crocin, F for Dolo. The last pair sums
        ' them.
        Assert.Equal(New String() {"101", "Crocin", "20 X 1", "0", "0.00", "4", "30.00", "0", "0.00", "4", "30.00"}, Cells(w.dg, 2))
        Assert.Equal(New String() {"102", "Dolo", "15 X 1", "0", "0.00", "0", "0.00", "4", "40.00", "4", "40.00"}, Cells(w.dg, 4))
        Assert.Equal(New String() {"100", "Para", "10 X 1", "2", "20.00", "0", "0.00", "0", "0.00", "2", "20.00"}, Cells(w.dg, 6))
        ' The grand total adds each pair across products: 2 + 4 + 4 = 10 units and 20 + 30 + 40 =
        ' 90.00.
        Assert.Equal(New String() {"", "G Total :", "", "2", "20.00", "4", "30.00", "4", "40.00", "10", "90.00"}, Cells(w.dg, 9))
    End Sub

    <Fact>
    Public Sub SalePurchasePercentWithTransferInOnlyGivesEachTickedSuppliersShareOfTransfersIn()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname, accounttype) VALUES (19,'Anand Medicals',1),(20,'Cust A',1),(1,'Alpha Dist',2),(2,'Beta Dist',2),(3,'Gamma Dist',2)",
            "INSERT INTO Doctor (sno, pname) VALUES (5,'Dr Rao')",
            "INSERT INTO sale (invno, invdate, pcode, doctorno) VALUES ('S1','2020-01-05 00:00:00',20,5),('S2','2020-01-06 00:00:00',19,5)",
            "INSERT INTO saledetail (invno, quantity, freequantity, repqty, rate) VALUES ('S1',2,0,0,10),('S2',3,0,0,10)",
            "INSERT INTO purchase (sno, sdate, pcode) VALUES ('P1','2020-01-05 00:00:00',1)",
            "INSERT INTO purchasedetail (sno, qtybilled, qtyfree, qtyrepl, purchaserate) VALUES ('P1',10,1,0,5)",
            "INSERT INTO transferin (sno, sdate, pcode) VALUES ('T1','2020-01-15 00:00:00',2),('T2','2020-01-16 00:00:00',3),('T3','2020-02-16 00:00:00',2)",
            "INSERT INTO transferindetail (sno, qtybilled, qtyfree, qtyrepl, purchaserate) VALUES ('T1',4,0,1,9),('T2',10,0,0,2),('T3',50,0,0,9)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                DialogAnswers.TickRows(f.DataGridView1, "TRANSFERIN")
                DialogAnswers.TickRows(f.DataGridView3, "Alpha Dist", "Beta Dist")
            End Sub)
        w.SalePurchasePercentToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Sales total 2 × 10 + 3 × 10 = 50.00, so Anand Medicals' 30 is 60.00 percent of it.
        Assert.Equal(New String() {"", "TOTAL SALE", "", "", "50.00", ""}, Cells(w.dg, 1))
        Assert.Equal(New String() {"19", "Anand Medicals", "", "", "30.00", "60.00"}, Cells(w.dg, 2))
        ' Beta's T1 gives (4 billed + 1 replaced) × 9 = 45, which is all of the purchase total.
        ' Gamma is not ticked and T3 is in February.
        Assert.Equal(New String() {"", "TOTAL PURCHASE", "", "", "45.00", ""}, Cells(w.dg, 5))
        Assert.Equal(New String() {"2", "Beta Dist", "", "", "45.00", "100.00"}, Cells(w.dg, 6))
        ' Eight rows in all, so no other supplier or customer row is added.
        Assert.Equal(8, w.dg.Rows.Count)
    End Sub
End Class
