''' <summary>
''' Drives the doctor commission report from start to finish. It builds a database from fixed rows,
''' opens the report window, queues answers for the date dialog and two selection dialogs, clicks
''' the menu item and compares the whole grid. Pending is checked as 0 after each click. The second
''' run changes only the first selection dialog, which moves the amount columns from makers to the
''' products' groups, while each bill's gross and commission stay the same.
''' </summary>
<Collection("Windows")>
Public Class CommissionReportTests
    ''' <summary>
    ''' Invoice 4 (1 Feb) lies outside the January period and invoice 6 belongs to Dr Cole, who is
    ''' never ticked, so neither shows. Commission 2 only starts on 15 Jan. The expected figures
    ''' read the fifth Commissiondetail value as a percent and the sixth as an amount per unit, for
    ''' a product, a company, a group or, with all three empty, the default.
    ''' </summary>
    Private Shared ReadOnly Rows As String() = {
        "INSERT INTO Doctor (sno, pname) VALUES (1,'Dr Adams'),(2,'Dr Brown'),(3,'Dr Cole')",
        "INSERT INTO party (pcode, pname, accounttype, supplier) VALUES (10,'Alpha',1,0),(11,'Beta',1,0),(12,'Gamma',1,0),(20,'Maker A',2,0),(21,'Maker B',2,0)",
        "INSERT INTO [group] (gno, groupname) VALUES (1,'Tabs'),(2,'Liquids')",
        "INSERT INTO product (pno1, pname, company, groupname) VALUES (100,'Pill',20,'Tabs'),(101,'Syrup',20,'Liquids'),(102,'Cream',21,'Tabs')",
        "INSERT INTO sale VALUES ('1','2020-01-05 00:00:00','SALE',10,1,'','',0,100.5,''),('2','2020-01-06 00:00:00','SALE',10,1,'','',0,50,''),('3','2020-01-07 00:00:00','SALE',11,1,'','',0,20,''),('4','2020-02-01 00:00:00','SALE',10,1,'','',0,999,''),('5','2020-01-31 00:00:00','SALE',12,2,'','',0,70,''),('6','2020-01-20 00:00:00','SALE',12,3,'','',0,40,'')",
        "INSERT INTO transferout VALUES ('1','2020-01-08 00:00:00','TOUT',11,2,'','',0,30,'',0)",
        "INSERT INTO saledetail (invno, pno1, quantity, freequantity, rate, amount, discount, discountper, scheme) VALUES ('1',100,2,0,25,50,0,0,''),('1',101,1,0,50.5,50.5,0,0,''),('2',100,2,0,25,50,0,0,''),('3',102,4,0,5,20,0,0,''),('4',100,10,0,99.9,999,0,0,''),('5',102,7,0,10,70,0,0,''),('6',100,1,0,40,40,0,0,'')",
        "INSERT INTO transferoutdetail (invno, pno1, quantity, freequantity, rate, amount, discount, discountper, scheme) VALUES ('1',101,3,0,10,30,0,0,'')",
        "INSERT INTO Commission VALUES (1,1,'2020-01-01 00:00:00','2020-01-31 00:00:00'),(2,2,'2020-01-15 00:00:00','2020-12-31 00:00:00'),(3,3,'2020-01-01 00:00:00','2020-12-31 00:00:00')",
        "INSERT INTO Commissiondetail VALUES (1,100,0,NULL,10,0),(1,0,21,NULL,0,2),(1,0,0,NULL,2,0),(2,0,0,'Tabs',10,0),(2,0,0,'Liquids',0,1),(3,0,0,NULL,5,0)"}

    <Fact>
    Public Sub CommissionGivesEachTickedDoctorsSaleAmountAndCommissionPerCompany()
        TestSupport.NewDatabase(Rows)
        Dim w = TestSupport.OpenReportWindow()
        ' The first selection dialog is left as it opens and the second ticks the two doctors; all
        ' answers are queued before the click that opens the dialogs.
        Dim answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Dr Adams", "Dr Brown"))
        w.CommissionToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal("Doctor Sales Commission From : 01/01/20 To 31/01/20", w.lblGSTR.Text)
        Assert.Equal("DOCTOR / INV NO|INV DATE|GROSS|Maker A(AMT)|COMM0|Maker B(AMT)|COMM1|TOTAL AMT|TOTAL COMM", String.Join("|", w.dg.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)))
        ' SALE-1 is Pill 50.00 at product 100's 10% (5.00) plus Syrup 50.50 at the 2% default
        ' (1.01), so 6.01, all under Maker A. SALE-3 is 4 Creams of company 21 at 2 per unit,
        ' 8.00. Dr Brown's SALE-5 of 70.00 takes the Tabs 10%, 7.00, and the grand commission is
        ' 19.01 + 7.00 = 26.01.
        Assert.Equal(String.Join(vbLf,
            "||||||||", "||||||||", "||||||||", "||||||||", "Dr Adams||||||||",
            "SALE-1|05/01/20|100.50|100.50|6.01|||100.50|6.01", "SALE-2|06/01/20|50.00|50.00|5.00|||50.00|5.00", "SALE-3|07/01/20|20.00|||20.00|8.00|20.00|8.00",
            "TOTAL :||170.50|150.50|11.01|20.00|8.00|170.50|19.01", "||||||||",
            "Dr Brown||||||||", "SALE-5|31/01/20|70.00|||70.00|7.00|70.00|7.00", "||||||||",
            "G TOTAL :||240.50|150.50|11.01|90.00|15.00|240.50|26.01"), Grid(w.dg))

        ' Ticking GROUP WISE after unticking the second grid's first row splits SALE-1 into 50.50
        ' with 1.01 and 50.00 with 5.00, the Syrup (Liquids) and Pill (Tabs) lines of that bill.
        answers = New DialogAnswers().Dates("01/01/2020", "31/01/2020").Selection(Sub(f)
                                                                                       DialogAnswers.TickRows(f.DataGridView1, "Distribution")
                                                                                       f.DataGridView2.Rows(0).Cells(0).Value = False
                                                                                       DialogAnswers.TickRows(f.DataGridView2, "GROUP WISE")
                                                                                   End Sub).Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "Dr Adams", "Dr Brown"))
        w.CommissionToolStripMenuItem.PerformClick()
        Assert.Equal(0, answers.Pending)
        Assert.Equal(String.Join(vbLf,
            "||||||||", "||||||||", "Dr Adams||||||||",
            "SALE-1|05/01/20|100.50|50.50|1.01|50.00|5.00|100.50|6.01", "SALE-2|06/01/20|50.00|||50.00|5.00|50.00|5.00", "SALE-3|07/01/20|20.00|||20.00|8.00|20.00|8.00",
            "TOTAL :||170.50|50.50|1.01|120.00|18.00|170.50|19.01", "||||||||",
            "Dr Brown||||||||", "SALE-5|31/01/20|70.00|||70.00|7.00|70.00|7.00", "||||||||",
            "G TOTAL :||240.50|50.50|1.01|190.00|25.00|240.50|26.01"), Grid(w.dg))
    End Sub
End Class
