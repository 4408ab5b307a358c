''' <summary>
''' Drives the supplier and purchase reports of the report window end to end: each test seeds a
''' fresh database with literal SQL rows, opens the window, queues answers for the dialogs the
''' report raises, clicks the report's menu item and then reads the result grid dg as text. The
''' answers, a date range and a selection callback that ticks rows in the dialog's grids, have to be
''' queued before the click, because the click is what raises those dialogs. A Pending count of zero
''' afterwards shows that every queued answer was used. The Collection attribute puts these tests in
''' one xUnit collection, so they run one after another rather than in parallel.
''' </summary>
<Collection("Windows")>
Public Class SupplierReportTests
    ''' <summary>
    ''' Alpha billed Para (Cipla) on P1 and P2 and Crocin (Sun Pharma) on P1 and P3, Gamma billed
    ''' Para on P4, and Beta has only transfer T1; with Alpha and Beta ticked, Gamma drops out and
    ''' each company under a supplier carries that supplier's latest January bill.
    ''' </summary>
    <Fact>
    Public Sub SupplierWiseCompanyListShowsTheLastPurchaseOfEachCompanyForTheTickedSuppliers()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(10,'Cipla'),(11,'Sun Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(101,'Crocin',11)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1),('P2','2020-01-20 00:00:00','PB',1),('P3','2020-02-10 00:00:00','PB',1),('P4','2020-01-10 00:00:00','PB',3)",
            "INSERT INTO purchasedetail (sno, pno1) VALUES ('P1',100),('P1',101),('P2',100),('P3',101),('P4',100)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',2)",
            "INSERT INTO transferindetail (sno, pno1) VALUES ('T1',101)")
        Dim w = TestSupport.OpenReportWindow()
        ' Filled inside the callback so the supplier list the dialog offers can be checked after
        ' the dialog closes.
        Dim shown As String() = Nothing
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                shown = Column(f.DataGridView2, 1)
                ' Row 0 of DataGridView1 is left as it is here, and Alpha's purchases still
                ' appear, so purchases stay in the report alongside the ticked transfer-in source.
                DialogAnswers.TickRows(f.DataGridView1, "TRANSFERIN")
                DialogAnswers.TickRows(f.DataGridView2, "Alpha Dist", "Beta Dist")
            End Sub)
        w.SupplierWiseCompanyListToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Supplier Wise Company List  From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' Beta is offered although its only bill is a transfer, and Gamma is offered although it
        ' is left unticked.
        Assert.Equal(New String() {"Alpha Dist", "Beta Dist", "Gamma Dist"}, shown)
        ' Each supplier row is followed by its companies in name order, with a blank row at the
        ' start and at the end.
        Assert.Equal(New String() {"", "Alpha Dist", "Cipla", "Sun Pharma", "Beta Dist", "Sun Pharma", ""}, Column(w.dg, 0))
        ' Para's January bills are P1 on the 5th and P2 on the 20th; P2 wins as the later one.
        Assert.Equal(New String() {"PB-P2", "20/01/20"}, Cells(w.dg, 2).Skip(1).ToArray())
        ' Crocin's later bill P3 falls on 10 February, outside the range, so P1 stays as Alpha's
        ' last Sun Pharma purchase.
        Assert.Equal(New String() {"PB-P1", "05/01/20"}, Cells(w.dg, 3).Skip(1).ToArray())
        ' Transfers show with their TI type prefix, the same way purchases carry PB.
        Assert.Equal(New String() {"TI-T1", "15/01/20"}, Cells(w.dg, 5).Skip(1).ToArray())
    End Sub

    ''' <summary>
    ''' Nothing is ticked, and every supplier with a January purchase is listed, but Beta, whose
    ''' only bill is transfer T1, is not, so transfers are left out when no source is ticked.
    ''' </summary>
    <Fact>
    Public Sub SupplierWiseProductListShowsTheLastPurchaseOfEachProductForAllSuppliersWhenNoneIsTicked()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(10,'Cipla'),(11,'Sun Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(101,'Crocin',11)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1),('P2','2020-01-20 00:00:00','PB',1),('P3','2020-02-10 00:00:00','PB',1),('P4','2020-01-10 00:00:00','PB',3)",
            "INSERT INTO purchasedetail (sno, pno1, qtybilled, qtyfree, purchaserate, netrate, discountper, scheme, taxper) VALUES " &
                "('P1',100,10,1,5.5,6,2,'10+1',12),('P1',101,4,0,20,21,0,'',5),('P2',100,20,2,5.75,6.25,3,'20+2',12),('P3',101,99,9,30,31,0,'',5),('P4',100,7,0,5,5.5,0,'',12)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',2)",
            "INSERT INTO transferindetail (sno, pno1, qtybilled) VALUES ('T1',101,3)")
        Dim w = TestSupport.OpenReportWindow()
        ' Selection without a callback closes the dialog with nothing ticked.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection()
        w.SupplierWiseProductListToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Products are ordered by name, so Crocin comes before Para whatever their product
        ' numbers.
        Assert.Equal(New String() {"", "Alpha Dist", "Crocin", "Para", "Gamma Dist", "Para", ""}, Column(w.dg, 0))
        ' Rates and discount print with two decimals, quantities and tax percent as whole numbers,
        ' and an empty scheme stays blank.
        Assert.Equal(New String() {"Crocin", "Sun Pharma", "PB-P1", "05/01/20", "4", "0", "20.00", "21.00", "0.00", "", "5"}, Cells(w.dg, 2))
        ' For Para from Alpha, P2 (20 January) beats P1 (5 January), so P2's 20+2 scheme and 3
        ' percent discount show.
        Assert.Equal(New String() {"Para", "Cipla", "PB-P2", "20/01/20", "20", "2", "5.75", "6.25", "3.00", "20+2", "12"}, Cells(w.dg, 3))
        ' Gamma's single January bill P4 gives its own Para row under the Gamma heading at row 4.
        Assert.Equal(New String() {"Para", "Cipla", "PB-P4", "10/01/20", "7", "0", "5.00", "5.50", "0.00", "", "12"}, Cells(w.dg, 5))
    End Sub

    ''' <summary>
    ''' Amla reaches Alpha both from purchase P1 and from transfer T1; with both sources ticked it
    ''' must appear once, and Para must follow it directly.
    ''' </summary>
    <Fact>
    Public Sub SupplierWiseProductListShowsAProductFoundInBothSourcesOnceWithNoBlankRowAfterIt()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(10,'Cipla')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(102,'Amla',10)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1)",
            "INSERT INTO purchasedetail (sno, pno1, qtybilled) VALUES ('P1',102,10),('P1',100,5)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',1)",
            "INSERT INTO transferindetail (sno, pno1, qtybilled) VALUES ('T1',102,3)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "PURCHASE", "TRANSFERIN"))
        w.SupplierWiseProductListToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Amla comes before Para by name even though its product number is higher.
        Assert.Equal(New String() {"", "Alpha Dist", "Amla", "Para", ""}, Column(w.dg, 0))
    End Sub

    ''' <summary>
    ''' Only January transfers of Cipla's products count: P1 is a purchase, T3 carries Sun Pharma's
    ''' Crocin and T4 falls in February, which leaves T2 for Dolo and T1 for Para.
    ''' </summary>
    <Fact>
    Public Sub CompanyWiseSupplierListShowsTransfersOnlyWhenOnlyTransferInIsTicked()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(10,'Cipla'),(11,'Sun Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(101,'Crocin',11),(102,'Dolo',10)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1)",
            "INSERT INTO purchasedetail (sno, pno1, qtybilled) VALUES ('P1',100,10)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',2),('T2','2020-01-25 00:00:00','TI',3),('T3','2020-01-12 00:00:00','TI',2),('T4','2020-02-05 00:00:00','TI',2)",
            "INSERT INTO transferindetail (sno, pno1, qtybilled, qtyfree, purchaserate, netrate, discountper, taxper) VALUES " &
                "('T1',100,3,0,4.5,5,1,12),('T2',102,6,1,8,9,0,5),('T3',101,2,0,30,31,0,5),('T4',102,50,0,7,7,0,5)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                ' Clears the tick on row 0 of DataGridView1 before TRANSFERIN is ticked; with it
                ' cleared, purchase P1 does not show in the result.
                f.DataGridView1.Rows(0).Cells(0).Value = False
                DialogAnswers.TickRows(f.DataGridView1, "TRANSFERIN")
                DialogAnswers.TickRows(f.DataGridView2, "Cipla")
            End Sub)
        w.CompanyWiseSupplierListToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(New String() {"", "Cipla", "Dolo", "Para", ""}, Column(w.dg, 0))
        ' This report prints four-digit years, unlike the two-digit dates of the supplier-wise
        ' lists.
        Assert.Equal(New String() {"Dolo", "Gamma Dist", "TI-T2", "25/01/2020", "6", "1", "8.00", "9.00", "0.00", "", "5"}, Cells(w.dg, 2))
        Assert.Equal(New String() {"Para", "Beta Dist", "TI-T1", "15/01/2020", "3", "0", "4.50", "5.00", "1.00", "", "12"}, Cells(w.dg, 3))
    End Sub

    ''' <summary>
    ''' For each product of a ticked company, lists the suppliers with the lowest net rate, up to
    ''' the count typed in Text1. Para's rates are Beta 5.8, Alpha 6 and Gamma 6.5, so with a count
    ''' of 2 Gamma is cut; Delta's rate of 4 on transfer T1 is not among them, so that transfer
    ''' takes no part.
    ''' </summary>
    <Fact>
    Public Sub PurchaseNetDetailListsTheCheapestSuppliersOfEachProductOfTheTickedCompanies()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(4,'Delta Dist'),(10,'Cipla'),(11,'Sun Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(101,'Crocin',11),(102,'Dolo',10)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1),('P2','2020-01-06 00:00:00','PB',2),('P3','2020-01-07 00:00:00','PB',3),('P4','2020-01-08 00:00:00','PB',1)",
            "INSERT INTO purchasedetail (sno, pno1, netrate, purchaserate, mrp, discountper, discountamount, taxper, tax, scheme, excise, lotqty) VALUES " &
                "('P1',100,6,5.5,10,2,1.1,12,6.6,'10+1',0,0),('P1',102,9,8,15,0,0,5,0.4,NULL,NULL,NULL),('P2',100,5.8,5.2,10,0,0,12,6.24,NULL,0.5,10)," &
                "('P3',100,6.5,6,10,0,0,12,7.2,NULL,0,0),('P4',101,20,18,30,0,0,5,1,NULL,0,0)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',4)",
            "INSERT INTO transferindetail (sno, pno1, netrate, purchaserate, mrp, discountper, discountamount, taxper, tax) VALUES ('T1',100,4,4,10,0,0,12,0.5)")
        Dim w = TestSupport.OpenReportWindow()
        ' No Dates call is queued, so only the selection dialog is answered for this report.
        Dim answers = New DialogAnswers().Selection(
            Sub(f)
                ' The 2 in Text1 caps each product at two suppliers, as Para's rows show.
                f.Text1.Text = "2"
                DialogAnswers.TickRows(f.DataGridView1, "Cipla")
            End Sub)
        w.PurchaseNetDetailToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' The second Para supplier gets its own row with a blank product cell, so Para takes rows
        ' 3 and 4.
        Assert.Equal(New String() {"", "Cipla", "Dolo", "Para", "", ""}, Column(w.dg, 0))
        ' Dolo has one supplier, and its NULL scheme, excise and lot quantity print as blanks.
        Assert.Equal(New String() {"Dolo", "Alpha Dist", "9.00", "8.00", "15.00", "0.00", "0.00", "5", "0.40", "", "", ""}, Cells(w.dg, 2))
        ' Beta's 5.80 net rate puts it first, and its excise of 0.5 and lot quantity of 10 print
        ' with two decimals.
        Assert.Equal(New String() {"Para", "Beta Dist", "5.80", "5.20", "10.00", "0.00", "0.00", "12", "6.24", "", "0.50", "10.00"}, Cells(w.dg, 3))
        ' Alpha comes second at 6.00 and carries its 10+1 scheme.
        Assert.Equal(New String() {"", "Alpha Dist", "6.00", "5.50", "10.00", "2.00", "1.10", "12", "6.60", "10+1", "0.00", "0.00"}, Cells(w.dg, 4))
    End Sub

    ''' <summary>
    ''' Margin is (MRP minus net rate) divided by MRP, shown as a whole percent. For Para, Gamma
    ''' gives (10-5)/10 = 50, Alpha 40 and Beta 25, so with two kept Beta is dropped; Delta's 80
    ''' from transfer T1, Alpha's net of 1 on February bill P5 and Delta's December Dolo bill are
    ''' not counted.
    ''' </summary>
    <Fact>
    Public Sub PurchaseNetSummaryRanksTheBestSuppliersOfEachProductByMargin()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(4,'Delta Dist'),(10,'Cipla'),(11,'Sun Pharma')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(101,'Crocin',11),(102,'Dolo',10),(103,'Amla',10)",
            "INSERT INTO purchase (sno, sdate, invno, type, pcode) VALUES ('P1','2020-01-05 00:00:00','A1','PB',1),('P2','2020-01-06 00:00:00','B1','PB',2),('P3','2020-01-07 00:00:00','G1','PB',3)," &
                "('P4','2019-12-20 00:00:00','D0','PB',4),('P5','2020-02-10 00:00:00','A2','PB',1)",
            "INSERT INTO purchasedetail (sno, pno1, netrate, mrp) VALUES ('P1',100,6,10),('P1',102,9,15),('P1',101,1,30),('P2',100,7.5,10),('P2',102,12,15),('P2',103,8,20),('P3',100,5,10),('P4',102,1,15),('P5',100,1,10)",
            "INSERT INTO transferin (sno, sdate, invno, type, pcode) VALUES ('T1','2020-01-15 00:00:00','D1','TI',4)",
            "INSERT INTO transferindetail (sno, pno1, netrate, mrp) VALUES ('T1',100,2,10)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                f.Text1.Text = "2"
                DialogAnswers.TickRows(f.DataGridView1, "Cipla")
            End Sub)
        w.PurchaseNetSummaryToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Supplier Wise Pur Net Summary Report From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        ' One row for the ticked company, one for each of its three products and one more; Crocin
        ' of the unticked Sun Pharma is absent.
        Assert.Equal(5, w.dg.Rows.Count)
        Assert.Equal(New String() {"Cipla", "", ""}, Cells(w.dg, 0))
        ' Amla was billed only by Beta: (20-8)/20 = 60, which leaves the second slot empty.
        Assert.Equal(New String() {"Amla", "Beta Dist [20-8-60]", ""}, Cells(w.dg, 1))
        ' For Dolo, Alpha at (15-9)/15 = 40 ranks above Beta at (15-12)/15 = 20.
        Assert.Equal(New String() {"Dolo", "Alpha Dist [15-9-40]", "Beta Dist [15-12-20]"}, Cells(w.dg, 2))
        Assert.Equal(New String() {"Para", "Gamma Dist [10-5-50]", "Alpha Dist [10-6-40]"}, Cells(w.dg, 3))
    End Sub

    ''' <summary>
    ''' The ticked company's name holds an apostrophe, and the report must still find its product
    ''' Omez; a Text1 of 1 keeps a single supplier.
    ''' </summary>
    <Fact>
    Public Sub PurchaseNetSummaryShowsATickedCompanyWithAnApostropheInItsName()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(10,'Cipla'),(12,'Dr Reddy''s')",
            "INSERT INTO product (pno1, pname, company) VALUES (100,'Para',10),(104,'Omez',12)",
            "INSERT INTO purchase (sno, sdate, invno, type, pcode) VALUES ('P1','2020-01-05 00:00:00','A1','PB',1)",
            "INSERT INTO purchasedetail (sno, pno1, netrate, mrp) VALUES ('P1',100,6,10),('P1',104,6,10)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                f.Text1.Text = "1"
                DialogAnswers.TickRows(f.DataGridView1, "Dr Reddy's")
            End Sub)
        w.PurchaseNetSummaryToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' A company row, the Omez row and one more; Cipla is not ticked, so its Para stays out.
        Assert.Equal(3, w.dg.Rows.Count)
        Assert.Equal(New String() {"Dr Reddy's", ""}, Cells(w.dg, 0))
        Assert.Equal(New String() {"Omez", "Alpha Dist [10-6-40]"}, Cells(w.dg, 1))
    End Sub

    ''' <summary>
    ''' Lists each party flagged as a supplier with its products: those it billed or transferred,
    ''' and those linked in Prodsupplier, either by product or, where the product is NULL, by every
    ''' product of the linked company. Gamma has a bill but is not flagged, so it is absent. A
    ''' linked product with no bill shows a net of 0 and a margin of 100 percent against the
    ''' product's own MRP.
    ''' </summary>
    <Fact>
    Public Sub SupplierListWithProductListsEachSupplierWithTheProductsItBringsAndTheirMargins()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname, address1, address2, city, phone1, phone2, bstno, supplier) VALUES " &
                "(1,'Alpha Dist','Main Rd','Ward 2','Kochi','111','222','TIN9',1),(2,'Beta Dist',NULL,NULL,NULL,NULL,NULL,NULL,1),(4,'Delta Dist',NULL,NULL,NULL,NULL,NULL,NULL,1),(3,'Gamma Dist',NULL,NULL,NULL,NULL,NULL,NULL,0),(10,'Cipla',NULL,NULL,NULL,NULL,NULL,NULL,0),(11,'Sun Pharma',NULL,NULL,NULL,NULL,NULL,NULL,0)",
            "INSERT INTO product (pno1, pname, company, mrp) VALUES (100,'Para',10,12),(101,'Crocin',11,30),(102,'Dolo',10,15)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1),('P3','2020-01-07 00:00:00','PB',3)",
            "INSERT INTO purchasedetail (sno, pno1, netrate, mrp) VALUES ('P1',100,6,10),('P3',101,20,30)",
            "INSERT INTO transferin (sno, sdate, type, pcode) VALUES ('T1','2020-01-15 00:00:00','TI',2)",
            "INSERT INTO transferindetail (sno, pno1, netrate, mrp) VALUES ('T1',101,24,30),('T1',100,7,10)",
            "INSERT INTO Prodsupplier (pno1, pcode, company) VALUES (102,1,NULL),(NULL,2,10),(100,4,NULL)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                ' Clears row 0 and ticks WITH PRODUCT LIST, so each supplier block gets a product
                ' header and product rows.
                f.DataGridView1.Rows(0).Cells(0).Value = False
                DialogAnswers.TickRows(f.DataGridView1, "WITH PRODUCT LIST")
            End Sub)
        w.SupplierListWithProductToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Alpha sits at row 1 with its header at 2 and products at 3 and 4, Beta at 5 with rows 6
        ' to 9, Delta at 10 with rows 11 and 12, and a final row 13.
        Assert.Equal(14, w.dg.Rows.Count)
        ' The two address lines are joined with a comma and the two phones with " , ".
        Assert.Equal(New String() {"Alpha Dist", "Main Rd,Ward 2", "Kochi", "111 , 222", "TIN9", ""}, Cells(w.dg, 1))
        Assert.Equal(New String() {"PRODUCT NAME", "COMPANY", "[MRP - P.NET - MARGIN %]"}, Cells(w.dg, 2).Take(3).ToArray())
        ' Dolo is linked to Alpha only through Prodsupplier, so its net is 0 and the margin
        ' (15-0)/15 = 100 percent uses the product's MRP of 15.
        Assert.Equal(New String() {"Dolo", "Cipla", "15 - 0 - 100.00%"}, Cells(w.dg, 3).Take(3).ToArray())
        ' Para's MRP and net come from bill P1 (10 and 6), not from the product's MRP of 12:
        ' (10-6)/10 = 40 percent.
        Assert.Equal(New String() {"Para", "Cipla", "10 - 6 - 40.00%"}, Cells(w.dg, 4).Take(3).ToArray())
        ' Beta's block comes from its company link to Cipla plus transfer T1, and its heading row
        ' has no address or phone.
        Assert.Equal(New String() {"Beta Dist", "", "", "", "", ""}, Cells(w.dg, 5))
        ' Crocin comes from transfer T1: (30-24)/30 = 20 percent.
        Assert.Equal(New String() {"Crocin", "Sun Pharma", "30 - 24 - 20.00%"}, Cells(w.dg, 7).Take(3).ToArray())
        Assert.Equal(New String() {"Dolo", "Cipla", "15 - 0 - 100.00%"}, Cells(w.dg, 8).Take(3).ToArray())
        ' Beta's Para also comes from T1, at a net of 7: (10-7)/10 = 30 percent.
        Assert.Equal(New String() {"Para", "Cipla", "10 - 7 - 30.00%"}, Cells(w.dg, 9).Take(3).ToArray())
        ' Delta's link names Para directly; with no bill, its row uses the product's MRP of 12 and
        ' a net of 0.
        Assert.Equal(New String() {"Delta Dist", "PRODUCT NAME", "Para", ""}, Column(w.dg, 0).Skip(10).ToArray())
        Assert.Equal(New String() {"Para", "Cipla", "12 - 0 - 100.00%"}, Cells(w.dg, 12).Take(3).ToArray())
    End Sub

    ''' <summary>
    ''' Each January bill of the ticked party is set against the rates other suppliers give for the
    ''' same product. For each line, value is quantity times net, margin percent is (MRP-net)/MRP
    ''' and margin amount is (MRP-net) times quantity, with free goods left out; each other supplier
    ''' gets the same value and margin at its own rate.
    ''' </summary>
    <Fact>
    Public Sub PurchaseMarginComparisonSetsTheTickedPartysBillsAgainstOtherSuppliersRates()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Beta Dist'),(3,'Gamma Dist'),(10,'Cipla')",
            "INSERT INTO product (pno1, pname, company, pack1, pack2) VALUES (100,'Para',10,10,1),(102,'Dolo',10,15,1)",
            "INSERT INTO purchase (sno, sdate, type, pcode) VALUES ('P1','2020-01-05 00:00:00','PB',1),('P2','2020-01-20 00:00:00','PB',1),('P8','2020-02-05 00:00:00','PB',1)," &
                "('P3','2019-12-20 00:00:00','PB',2),('P4','2020-02-20 00:00:00','PB',2),('P7','2020-03-15 00:00:00','PB',2),('P5','2020-01-10 00:00:00','PB',3)",
            "INSERT INTO purchasedetail (sno, pno1, qtybilled, qtyfree, purchaserate, netrate, mrp) VALUES " &
                "('P1',100,10,1,5,6,10),('P1',102,4,0,8,9,15),('P2',100,5,0,5.5,6.5,10),('P8',100,3,0,5,6,10)," &
                "('P3',100,1,0,6,7,10),('P4',100,1,0,5,5.5,10),('P7',100,1,0,1,1,10),('P5',100,1,0,7,8,10),('P5',102,1,0,9,10,16)")
        Dim w = TestSupport.OpenReportWindow()
        ' Collects the column widths of DataGridView2 and DataGridView3 as the dialog first shows
        ' them.
        Dim seen As New List(Of Integer())
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                seen.AddRange({ColumnWidths(f.DataGridView2), ColumnWidths(f.DataGridView3)})
                DialogAnswers.TickRows(f.DataGridView3, "Alpha Dist")
            End Sub)
        w.PurchaseMarginComparisonToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' The bill grid has five columns of 60, 70, 100, 100 and 100, and the party grid one
        ' column of 200.
        Assert.Equal({New Integer() {60, 70, 100, 100, 100}, New Integer() {200}}, seen)
        ' Alpha is at row 1, P1's two lines at 2 and 3, its BILL TOTAL at 4, P2's single line at 5
        ' and TOTAL at 6; P2 gets no BILL TOTAL row, and February bill P8 is left out.
        Assert.Equal(8, w.dg.Rows.Count)
        Assert.Equal("Alpha Dist", Cells(w.dg, 1)(0))
        ' P1 Para: 10 × 6 = 60.00, (10-6)/10 = 40 percent and (10-6) × 10 = 40.00; Beta at 5.5
        ' gives 55.00 and 45.00, Gamma at 8 gives 80.00 and 20.00.
        Assert.Equal(New String() {"PUR-P1", "05/01/20", "Para", "10 X 1", "10.00", "10.0", "1.0", "5.00", "6.00", "60.00", "40.00", "40.00",
                                   "Beta Dist[10-5.5-45.00]", "55.00", "45.00", "Gamma Dist[10-8-20.00]", "80.00", "20.00"}, Cells(w.dg, 2))
        ' Dolo: 4 × 9 = 36.00, (15-9)/15 = 40 percent and 6 × 4 = 24.00; no other supplier is
        ' shown for it, so its comparison cells stay blank.
        Assert.Equal(New String() {"", "", "Dolo", "15 X 1", "15.00", "4.0", "0.0", "8.00", "9.00", "36.00", "40.00", "24.00", "", "", "", "", "", ""}, Cells(w.dg, 3))
        ' BILL TOTAL sums only the amount columns: 60 + 36 = 96 and 40 + 24 = 64, while the
        ' supplier columns carry Para's figures alone.
        Assert.Equal(New String() {"BILL TOTAL", "", "", "", "", "", "", "", "", "96.00", "", "64.00", "", "55.00", "45.00", "", "80.00", "20.00"}, Cells(w.dg, 4))
        ' P2 Para: 5 × 6.5 = 32.50, 35 percent and 17.50; Beta gives 27.50 and 22.50, Gamma 40.00
        ' and 10.00.
        Assert.Equal(New String() {"PUR-P2", "20/01/20", "Para", "10 X 1", "10.00", "5.0", "0.0", "5.50", "6.50", "32.50", "35.00", "17.50",
                                   "Beta Dist[10-5.5-45.00]", "27.50", "22.50", "Gamma Dist[10-8-20.00]", "40.00", "10.00"}, Cells(w.dg, 5))
        ' TOTAL adds both bills: 96 + 32.5 = 128.50, 64 + 17.5 = 81.50, 55 + 27.5 = 82.50, and so
        ' on.
        Assert.Equal(New String() {"TOTAL", "", "", "", "", "", "", "", "", "128.50", "", "81.50", "", "82.50", "67.50", "", "120.00", "30.00"}, Cells(w.dg, 6))
    End Sub

    ''' <summary>
    ''' Ticking one bill number in DataGridView2 limits the report to that bill, here Delta's
    ''' transfer-in T1, so Alpha's purchase P1 is not listed. The suppliers Cipla Ltd and Cipla must
    ''' come out as two separate suppliers, each under its whole name.
    ''' </summary>
    <Fact>
    Public Sub PurchaseMarginComparisonListsOnlyTheTickedTransferInBillAndEachOtherSupplierByItsWholeName()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname) VALUES (1,'Alpha Dist'),(2,'Cipla Ltd'),(3,'Cipla'),(4,'Delta Dist')",
            "INSERT INTO product (pno1, pname, company, pack1, pack2) VALUES (100,'Para',10,10,1)",
            "INSERT INTO purchase (sno, sdate, invno, type, pcode) VALUES ('P1','2020-01-05 00:00:00','A1','PB',1),('P2','2020-01-10 00:00:00','C1','PB',2),('P3','2020-01-12 00:00:00','C2','PB',3)",
            "INSERT INTO purchasedetail (sno, pno1, qtybilled, qtyfree, purchaserate, netrate, mrp) VALUES ('P1',100,10,0,7,8,10),('P2',100,1,0,4,5,10),('P3',100,1,0,6,7,10)",
            "INSERT INTO transferin (sno, sdate, invno, type, pcode) VALUES ('T1','2020-01-15 00:00:00','D1','TI',4)",
            "INSERT INTO transferindetail (sno, pno1, qtybilled, qtyfree, purchaserate, netrate, mrp) VALUES ('T1',100,2,0,5,5.5,10)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView2, "T1"))
        w.PurchaseMarginComparisonToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Transfer bills carry the TIN prefix where purchases carry PUR.
        Assert.Equal(New String() {"", "Delta Dist", "TIN-T1", ""}, Column(w.dg, 0))
        ' T1: 2 × 5.5 = 11.00, (10-5.5)/10 = 45 percent and 4.5 × 2 = 9.00; Cipla Ltd at 5 gives
        ' 10.00 and 10.00, Cipla at 7 gives 14.00 and 6.00.
        Assert.Equal(New String() {"TIN-T1", "15/01/20", "Para", "10 X 1", "10.00", "2.0", "0.0", "5.00", "5.50", "11.00", "45.00", "9.00",
                                   "Cipla Ltd[10-5-50.00]", "10.00", "10.00", "Cipla[10-7-30.00]", "14.00", "6.00"}, Cells(w.dg, 2))
    End Sub

    ''' <summary>
    ''' January sales of the ticked parties and purchases of the ticked suppliers are totalled, and
    ''' each entry is shown as a percent of its side's total. Quantities count billed plus free, and
    ''' on the purchase side replacement as well.
    ''' </summary>
    <Fact>
    Public Sub SalePurchasePercentGivesEachTickedPartysShareOfSalesAndEachTickedSuppliersShareOfPurchases()
        TestSupport.NewDatabase(
            "INSERT INTO district (districtno, districtname) VALUES (1,'North HQ')",
            "INSERT INTO party (pcode, pname, city, partydistrict, accounttype) VALUES (19,'Anand Medicals','Pune',NULL,1),(20,'Cust A','Kochi',1,1),(21,'Cust B','Goa',NULL,1),(22,'Cust C',NULL,NULL,1)," &
                "(1,'Alpha Dist',NULL,NULL,2),(2,'Beta Dist',NULL,NULL,2),(3,'Gamma Dist',NULL,NULL,2)",
            "INSERT INTO Doctor (sno, pname) VALUES (5,'Dr Rao'),(6,'Anil Rao')",
            "INSERT INTO sale (invno, invdate, pcode, doctorno) VALUES ('S1','2020-01-05 00:00:00',20,5),('S2','2020-01-06 00:00:00',21,5),('S3','2020-01-07 00:00:00',22,5),('S4','2020-02-10 00:00:00',20,5),('S5','2020-01-09 00:00:00',19,6)",
            "INSERT INTO saledetail (invno, quantity, freequantity, repqty, rate) VALUES ('S1',2,1,0,10),('S1',1,0,0,20),('S2',3,0,0,50),('S3',10,0,0,10),('S4',7,0,0,10),('S5',20,0,0,10)",
            "INSERT INTO transferout (invno, invdate, pcode, doctorno) VALUES ('O1','2020-01-08 00:00:00',20,5)",
            "INSERT INTO transferoutdetail (invno, quantity, freequantity, repqty, rate) VALUES ('O1',4,0,0,10)",
            "INSERT INTO purchase (sno, sdate, pcode) VALUES ('P1','2020-01-05 00:00:00',1),('P2','2020-01-06 00:00:00',3),('P3','2020-03-01 00:00:00',1)",
            "INSERT INTO purchasedetail (sno, qtybilled, qtyfree, qtyrepl, purchaserate) VALUES ('P1',10,1,0,5),('P2',20,0,0,5),('P3',8,0,0,5)",
            "INSERT INTO transferin (sno, sdate, pcode) VALUES ('T1','2020-01-15 00:00:00',2)",
            "INSERT INTO transferindetail (sno, qtybilled, qtyfree, qtyrepl, purchaserate) VALUES ('T1',4,0,1,9)")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(
            Sub(f)
                DialogAnswers.TickRows(f.DataGridView2, "Anand Medicals", "Cust A", "Cust B")
                DialogAnswers.TickRows(f.DataGridView3, "Alpha Dist", "Beta Dist")
            End Sub)
        w.SalePurchasePercentToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' The title gives months and years only.
        Assert.Equal("Sale Purchase Summary Party/Supplier Wise Precent From : Jan 2020 To Jan 2020", w.lblGSTR.Text)
        Assert.Equal(10, w.dg.Rows.Count)
        ' Total sale covers only the ticked parties: 200 + 50 + 150 = 400, so Cust C's S3 does not
        ' count.
        Assert.Equal(New String() {"", "TOTAL SALE", "", "", "400.00", ""}, Cells(w.dg, 1))
        ' Anand: 20 × 10 = 200, which is 200/400 = 50 percent.
        Assert.Equal(New String() {"19", "Anand Medicals", "Pune", "", "200.00", "50.00"}, Cells(w.dg, 2))
        ' Cust A: S1 gives (2+1) × 10 + 1 × 20 = 50; S4 is in February and transfer-out O1 adds
        ' nothing. The district name comes from the district table.
        Assert.Equal(New String() {"20", "Cust A", "Kochi", "North HQ", "50.00", "12.50"}, Cells(w.dg, 3))
        Assert.Equal(New String() {"21", "Cust B", "Goa", "", "150.00", "37.50"}, Cells(w.dg, 4))
        ' Total purchase is Alpha 55 plus Beta 45; Gamma is unticked and Alpha's bill P3 falls in
        ' March.
        Assert.Equal(New String() {"", "TOTAL PURCHASE", "", "", "100.00", ""}, Cells(w.dg, 6))
        ' Alpha's P1: (10+1) × 5 = 55, which is 55 percent of 100.
        Assert.Equal(New String() {"1", "Alpha Dist", "", "", "55.00", "55.00"}, Cells(w.dg, 7))
        ' Beta's only bill is transfer-in T1: (4+0+1) × 9 = 45, so transfers and replacement
        ' quantity count.
        Assert.Equal(New String() {"2", "Beta Dist", "", "", "45.00", "45.00"}, Cells(w.dg, 8))
    End Sub

    ''' <summary>
    ''' Debit notes of the ticked suppliers in January are grouped per product into three status
    ''' columns, B, E and F, each with a quantity and an amount, followed by a total; quantity is
    ''' quantity plus free.
    ''' </summary>
    <Fact>
    Public Sub BreakageExpirySupplierSumsEachTickedSuppliersDebitNotesByStatus()
        TestSupport.NewDatabase(
            "INSERT INTO party (pcode, pname, accounttype) VALUES (1,'Alpha Dist',2),(2,'Beta Dist',2),(3,'Gamma Dist',2)",
            "INSERT INTO product (pno1, pname, pack1, pack2) VALUES (100,'Para',10,1),(101,'Crocin',20,1),(102,'Dolo',15,1)",
            "INSERT INTO debit (creditno, creditdate, pcode) VALUES ('D1','2020-01-10 00:00:00',1),('D2','2020-01-12 00:00:00',2),('D3','2020-02-15 00:00:00',1),('D4','2020-01-11 00:00:00',3)",
            "INSERT INTO debitdetail (creditno, pno1, quantity, quantityfree, amount, status) VALUES " &
                "('D1',100,2,1,20,'B'),('D1',102,4,0,40,'E'),('D2',101,5,0,50,'F'),('D2',100,1,0,10,'B'),('D3',100,9,0,90,'B'),('D4',101,7,0,70,'B')")
        Dim w = TestSupport.OpenReportWindow()
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView2, "Alpha Dist", "Beta Dist"))
        w.SupplierToolStripMenuItem1.PerformClick()
        Assert.Equal(0, answers.Pending)
        ' Within Alpha, Dolo sorts ahead of Para; each supplier ends with Total : and the report
        ' ends with G Total :.
        Assert.Equal(New String() {"", "Alpha Dist", "Dolo", "", "Para", "", "Total :", "Beta Dist", "Crocin", "", "Para", "Total :", "", "G Total :", ""}, Column(w.dg, 1))
        ' Status E fills the second pair of columns: 4 and 40.00.
        Assert.Equal(New String() {"102", "Dolo", "15 X 1", "0", "0.00", "4", "40.00", "0", "0.00", "4", "40.00"}, Cells(w.dg, 2))
        ' Para from D1 has 2 + 1 = 3 under status B for 20.00; Alpha's D3 is in February and is
        ' dropped.
        Assert.Equal(New String() {"100", "Para", "10 X 1", "3", "20.00", "0", "0.00", "0", "0.00", "3", "20.00"}, Cells(w.dg, 4))
        ' Alpha: 3 + 4 = 7 units and 20 + 40 = 60.00.
        Assert.Equal(New String() {"", "Total :", "", "3", "20.00", "4", "40.00", "0", "0.00", "7", "60.00"}, Cells(w.dg, 6))
        ' Status F fills the third pair: 5 and 50.00.
        Assert.Equal(New String() {"101", "Crocin", "20 X 1", "0", "0.00", "0", "0.00", "5", "50.00", "5", "50.00"}, Cells(w.dg, 8))
        Assert.Equal(New String() {"100", "Para", "10 X 1", "1", "10.00", "0", "0.00", "0", "0.00", "1", "10.00"}, Cells(w.dg, 10))
        ' Grand total of both suppliers: B is 3 + 1 = 4 for 30.00, E is 4 for 40.00 and F is 5 for
        ' 50.00, giving 13 for 120.00; Gamma's D4 is unticked.
        Assert.Equal(New String() {"", "G Total :", "", "4", "30.00", "4", "40.00", "5", "50.00", "13", "120.00"}, Cells(w.dg, 13))
    End Sub
End Class
