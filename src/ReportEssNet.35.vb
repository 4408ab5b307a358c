Imports System.Data.OleDb
Imports System.Windows.Forms.DataGridViewContentAlignment
Imports Microsoft.Office.Interop
Imports System.Globalization

Partial Public Class ReportEssNet


    ''' <summary>
    ''' Builds the product-wise prescription register into myform.dg. It asks the selection dialog
    ''' for bill types, groups and products, runs one query over sale lines, transfer-out lines or
    ''' both, then adds the latest earlier purchase date for each line. Rows go into a new table
    ''' that reaches the caller only through myform.dg.DataSource. P_Dt1 and P_Dt2 go into the SQL
    ''' between # marks, so they must already read as date literals; cddt1 and cddt2 only feed the
    ''' caption.
    ''' </summary>
    Public Sub ar_ProductPrescriptionRegister_G29072021(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As DateTime, ByVal cddt2 As DateTime, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' Any failing statement is skipped and execution goes on with the next one, so failed
        ' queries or conversions never reach the caller; a cell whose assignment fails is simply
        ' left empty.
        On Error Resume Next
        ' Set before pmsOpenConnection is called, because that call receives only the connection
        ' object.
        pmsConnectionString = constring

        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)

        Dim adp_ As New OleDbDataAdapter
        Dim cmh As New DataTable
        Dim cms As New DataTable
        Dim datarow As DataRow
        Dim f As Font
        Dim alcolumns As New ArrayList
        Dim cmd As String
        ' These values feed the selection dialog: the bill-type options, the groups that have a
        ' non-empty SpecialRemarks (cmd1), and every product by name (cmd2), each with its labels,
        ' widths and positions.
        Dim strformat As String = "|SL|SALE,TRANSFEROUT"
        Dim strformatwidth As String = "1"
        Dim strformatname As String = "2000"
        Dim lbltext As String = "Select Type"
        Dim cmd1 As String = "SELECT groupname from [group] where SpecialRemarks <> '' order by groupname"
        Dim frmwidth As String = "1,1"
        Dim frmpos As String = "3000,1000"
        Dim txtlbl1 As String = "Select Group"
        Dim cmd2 As String = String.Empty
        cmd2 = "SELECT pname,pno1 from product order by pname"
        Dim wwidth As String = "1,1"
        Dim wfrmpos As String = "3000,1000"
        Dim txtlbl2 As String = "Product Name,Code"

        Dim optname As String = String.Empty

        optname = "Select Invoice Type Group Or Product Wise Report"

        JK_LoadCusparty(strformat, 1, lbltext, strformatname, strformatwidth, 1, cn, 0, "", "SHOW GROUP WISE", cmd1, 0, txtlbl1, frmpos, frmwidth, 1, cn, cmd2, 0, txtlbl2, wfrmpos, wwidth, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", optname)

        JK_LoadCusparty(strformat, 1, lbltext, strformatname, strformatwidth, 1, cn, 0, "", "SHOW GROUP WISE", cmd1, 0, txtlbl1, frmpos, frmwidth, 1, cn, cmd2, 0, txtlbl2, wfrmpos, wwidth, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", optname)

        JK_LoadCusparty(strformat, 1, lbltext, strformatname, strformatwidth, 1, cn, 0, "", "SHOW GROUP WISE", cmd1, 0, txtlbl1, frmpos, frmwidth, 1, cn, cmd2, 0, txtlbl2, wfrmpos, wwidth, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", optname)


        ' When JK_Close is set, the selection was abandoned, so only the connection is closed and
        ' the grid is left untouched.
        If SK_FrmCusparty.JK_Close Then
            cn.Close()
            Exit Sub
        End If
        ' All works as a flag: it is set to 1 once any row in the grid being scanned is ticked.
        Dim billtype As Double
        Dim All As Double

        ' Row 0 of the type grid picks sale and row 1 picks transfer-out. Only row 0 ticked gives
        ' 1 (sale query), only row 1 gives 2 (transfer-out query), and both or neither give 3
        ' (union of the two).
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                billtype = 3
            Else
                billtype = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                billtype = 2
            Else
                billtype = 3
            End If
        End If

        Dim Sel_grp As String = ""
        Dim Sel_pro As String = ""
        Dim GTotalCount As Double
        Dim cnt As Integer
        ' Builds a quoted, comma-separated list for the SQL IN clause, with single quotes doubled.
        ' For example, ticked groups TAB and O'NE give 'TAB','O''NE'.
        For cnt = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(cnt).Cells(0).Value = True Then
                If Sel_grp = "" Then
                    Sel_grp = "'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(cnt).Cells(1).Value).Replace("'", "''") & "'"
                Else
                    Sel_grp = Sel_grp & ",'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(cnt).Cells(1).Value).Replace("'", "''") & "'"
                End If
                All = 1
            End If
        Next
        ' If no group was ticked, every listed group is used, so the report is never filtered down
        ' to nothing.
        If All = 0 Then
            For cnt = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If Sel_grp = "" Then
                    Sel_grp = "'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(cnt).Cells(1).Value).Replace("'", "''") & "'"
                Else
                    Sel_grp = Sel_grp & ",'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(cnt).Cells(1).Value).Replace("'", "''") & "'"
                End If
            Next
        End If
        ' The flag is reset so that the product scan starts fresh.
        All = 0
        ' Product values come from the third cell and are joined with commas without quotes. The
        ' product.pno1 IN list therefore holds them as bare literals.
        For cnt = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows(cnt).Cells(0).Value = True Then
                If Sel_pro = "" Then
                    Sel_pro = SK_FrmCusparty.DataGridView3.Rows(cnt).Cells(2).Value
                Else
                    Sel_pro = Sel_pro & "," & SK_FrmCusparty.DataGridView3.Rows(cnt).Cells(2).Value
                End If
                All = 1
            End If
        Next
        ' If no product is ticked, every listed product goes into the list.
        If All = 0 Then
            For cnt = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
                If Sel_pro = "" Then
                    Sel_pro = SK_FrmCusparty.DataGridView3.Rows(cnt).Cells(2).Value
                Else
                    Sel_pro = Sel_pro & "," & SK_FrmCusparty.DataGridView3.Rows(cnt).Cells(2).Value
                End If
            Next
        End If
        Dim grpwise As Integer = 0

        ' Check1 on the selection form switches on the group-wise layout, which adds group
        ' headers, subtotals and a Group Name column.
        If SK_FrmCusparty.Check1.Checked = True Then
            grpwise = 1
        End If

        myform.lblGSTR.Text = "Product Wise Prescription Report From : " & Strings.Format(cddt1, "dd/MM/yy") & " To " & Strings.Format(cddt2, "dd/MM/yy")
        myform.text = "Shedual H1 Register"
        Dim ro As Integer, sno As Integer = 1, srt As String

        ' Group-wise output sorts by groupname first. The loop below detects a group change by
        ' comparing each row with the previous one, so rows of one group must arrive together.
        Dim strgro As String = ""
        If grpwise = 1 Then
            strgro = " ORDER BY groupname,invdate,csno"
        Else
            strgro = "ORDER BY invdate,csno"
        End If

        If billtype = 1 Then

            ' QuantityStrip is the whole part of quantity+free+replacement, and QuantityTab turns
            ' the fraction into tablets using pack2. For example, 2.5 with pack2 = 10 gives strip
            ' 2 and tab 5, shown as 2-5. The stock join on product and batch supplies the expiry
            ' date.
            cmd = " SELECT sale.invno, sale.invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity, Product.pno1 ,product.pname AS ProdName, saledetail.quantity,saledetail.FREEquantity,saledetail.REPQTY,product.groupname , Saledetail.batchno,saledetail.productpos, product.mfg,stock.expdate,sale.Address1,sale.Address2, sale.csno, Int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY) as QuantityStrip, Format(((saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY)-int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                  " FROM (((sale LEFT JOIN saledetail ON " & _
                  "sale.invno = saledetail.invno)" & _
                  "LEFT JOIN product ON " & _
                  "saledetail.pno1 = product.pno1) " & _
                  "LEFT JOIN Doctor ON " & _
                  "sale.Doctorno = Doctor.sno)  " & _
                  "LEFT JOIN stock ON " & _
                  "(saledetail.pno1 = stock.pno1) " & _
                  "AND (saledetail.batchno = stock.batchno) " & _
                  "WHERE sale.invdate " & _
                  "BETWEEN #" & P_Dt1 & "# " & _
                  "AND #" & P_Dt2 & "# AND product.groupname IN (" & Sel_grp & ") AND  product.pno1 IN (" & Sel_pro & ")" & strgro

        ElseIf billtype = 2 Then

            ' Same columns as the sale query, taken from the transfer-out tables, so the
            ' grid-filling code reads both alike.
            cmd = " SELECT transferout.invno, transferout.invdate as invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity,  product.pno1 as pno1,product.pname AS ProdName,transferoutdetail.quantity,transferoutdetail.FREEquantity,transferoutdetail.RepQty,product.groupname, transferoutdetail.batchno,transferoutdetail.productpos,product.mfg,stock.expdate,transferout.Address1,transferout.Address2, transferout.csno, Int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY) as QuantityStrip, Format(((transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY)-int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                  " FROM (((transferout LEFT JOIN transferoutdetail On " & _
                  "transferout.invno = transferoutdetail.invno) " & _
                  "LEFT JOIN product On " & _
                  "transferoutdetail.pno1 = product.pno1) " & _
                  "LEFT JOIN Doctor On " & _
                  "transferout.Doctorno = Doctor.sno)  " & _
                  "LEFT JOIN stock On " & _
                  "(transferoutdetail.pno1 = stock.pno1) " & _
                  "And (transferoutdetail.batchno = stock.batchno) " & _
                  " WHERE  transferout.invdate " & _
                  "BETWEEN #" & P_Dt1 & "# " & _
                  "And #" & P_Dt2 & "# And product.groupname In (" & Sel_grp & ") And  product.pno1 In (" & Sel_pro & ")" & strgro

        Else
            'Sale====================================================================================================================================================================================================         
            'Transferout====================================================================================================================================================================================================
            cmd = " SELECT 'SALE' AS type,sale.invno, sale.invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity, Product.pno1 ,product.pname AS ProdName, saledetail.quantity,saledetail.FREEquantity,saledetail.REPQTY,product.groupname , Saledetail.batchno,saledetail.productpos, product.mfg,stock.expdate,sale.Address1,sale.Address2, sale.csno, Int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY) as QuantityStrip, Format(((saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY)-int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                    " FROM (((sale LEFT JOIN saledetail ON " & _
                    "sale.invno = saledetail.invno)" & _
                    "LEFT JOIN product ON " & _
                    "saledetail.pno1 = product.pno1) " & _
                    "LEFT JOIN Doctor ON " & _
                    "sale.Doctorno = Doctor.sno)  " & _
                    "LEFT JOIN stock ON " & _
                    "(saledetail.pno1 = stock.pno1) " & _
                    "AND (saledetail.batchno = stock.batchno) " & _
                    "WHERE sale.invdate " & _
                    "BETWEEN #" & P_Dt1 & "# " & _
                    "AND #" & P_Dt2 & "# AND product.groupname IN (" & Sel_grp & ") AND  product.pno1 IN (" & Sel_pro & ") " & _
                    "UNION " & _
                    " SELECT 'TOUT' AS type,transferout.invno, transferout.invdate as invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity,  product.pno1 as pno1,product.pname AS ProdName,transferoutdetail.quantity,transferoutdetail.FREEquantity,transferoutdetail.RepQty,product.groupname, transferoutdetail.batchno,transferoutdetail.productpos,product.mfg,stock.expdate,transferout.Address1,transferout.Address2, transferout.csno, Int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY) as QuantityStrip, Format(((transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY)-int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                  " FROM (((transferout LEFT JOIN transferoutdetail On " & _
                  "transferout.invno = transferoutdetail.invno) " & _
                  "LEFT JOIN product On " & _
                  "transferoutdetail.pno1 = product.pno1) " & _
                  "LEFT JOIN Doctor On " & _
                  "transferout.Doctorno = Doctor.sno)  " & _
                  "LEFT JOIN stock On " & _
                  "(transferoutdetail.pno1 = stock.pno1) " & _
                  "And (transferoutdetail.batchno = stock.batchno) " & _
                  " WHERE  transferout.invdate " & _
                  "BETWEEN #" & P_Dt1 & "# " & _
                  "And #" & P_Dt2 & "# And product.groupname In (" & Sel_grp & ") And  product.pno1 In (" & Sel_pro & ")" & strgro

        End If

        ' Loads every matching line into cmh. The date order, and the group order when used, come
        ' from strgro.
        adp_.SelectCommand = New OleDbCommand(cmd, cn)
        adp_.Fill(cmh)

        dtMain = Nothing
        dtMain = New DataTable
        ' The Sno column is only a placeholder. It is removed before binding, which moves every
        ' later column one place to the left in the grid.
        dtMain.Columns.Add(New DataColumn("Sno", GetType(String)))
        dtMain.Columns.Add(New DataColumn("InvNo", GetType(String)))
        dtMain.Columns.Add(New DataColumn("InvDate", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Prescriber", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Address", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Customer Name", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Cust. Address", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Product Name", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Qty", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Batch", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Mfg Name & Address", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Exp Date", GetType(String)))

        ' Group Name comes before Pur Date, so the purchase date lands in column 13 when grouped
        ' and in column 12 otherwise.
        If grpwise = 1 Then
            dtMain.Columns.Add(New DataColumn("Group Name", GetType(String)))
        End If

        dtMain.Columns.Add(New DataColumn("Pur Date", GetType(String)))

        ' Two blank rows lead the table. datarow is left on the second, and the loop always writes
        ' into datarow and then appends a new empty row, so datarow is always the last row of
        ' dtMain.
        datarow = dtMain.NewRow
        dtMain.Rows.Add(datarow)
        datarow = dtMain.NewRow
        dtMain.Rows.Add(datarow)

        JK_ShowProgressbar("Product Wise Prescription Report ", "Preparing...", (myform), 0, 0, "")
        Dim TotalQuantity, TotalFree, qty, free, GTotalQuantity, GTotalFree As Object
        TotalQuantity = 0
        TotalFree = 0
        GTotalQuantity = 0
        GTotalFree = 0

        Dim grpnm As String, oldgrpnm As String = "", oldgrpcnt As Integer, grpcnt, grptotqty As String

        For ro = 0 To cmh.Rows.Count - 1
            ' A True result from JK_ReSetProgressbar is treated as a cancel: the dialog, the
            ' progress bar and the connection are closed, and the grid is left unchanged.
            If JK_ReSetProgressbar("Product Wise Prescription Report", "Preparing...", 0, 0, "", -1) Then
                SK_FrmCusparty.Close()
                JK_CloseProgressbar()
                cn.Close()
                Exit Sub
            End If
            If grpwise = 1 Then
                grpnm = cmh.Rows(ro).Item("groupname")
                ' On a group change, a subtotal is written only if the previous group had more
                ' than one line, so single-line groups get none. For the first group, oldgrpnm is
                ' empty and oldgrpcnt is 0, so only a header is added.
                If grpnm.Trim <> oldgrpnm.Trim Then
                    If oldgrpcnt > 1 Then
                        'Subtotal

                        datarow.Item(7) = "Total : " & grptotqty
                        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 6 & ":" & "B")
                        datarow.Item(8) = Val(TotalQuantity) & "-" & Val(TotalFree)
                        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 7 & ":" & "B")
                        datarow = dtMain.NewRow
                        dtMain.Rows.Add(datarow)
                        TotalQuantity = 0
                        TotalFree = 0
                    End If
                    ' The current empty row stays as a blank separator. The group name goes into a
                    ' new row marked yellow, and a further new row receives the first record of
                    ' the group.
                    datarow = dtMain.NewRow
                    dtMain.Rows.Add(datarow)
                    datarow.Item(7) = cmh.Rows(ro)("groupname")
                    alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 6 & ":" & "Y")
                    datarow = dtMain.NewRow
                    dtMain.Rows.Add(datarow)
                    oldgrpcnt = 0
                    grptotqty = 0
                    TotalQuantity = 0
                    TotalFree = 0
                End If
                ' The counters record the line just read, so the next change can decide whether a
                ' subtotal is due.
                oldgrpnm = cmh.Rows(ro)("groupname")
                oldgrpcnt = oldgrpcnt + 1
                grptotqty = grptotqty + 1
            End If

            GTotalCount = GTotalCount + 1

            If billtype = 3 Then
                ' Invoice numbers from both tables can coincide in the union, so the SALE- or
                ' TOUT- prefix tells them apart.
                datarow.Item(1) = IIf(cmh.Rows(ro).Item("type") = "SALE", "SALE-" & cmh.Rows(ro)("invno"), "TOUT-" & cmh.Rows(ro)("invno"))
            Else
                datarow.Item(1) = cmh.Rows(ro)("invno")
            End If
            datarow.Item(2) = Strings.Format(cmh.Rows(ro)("invdate"), "dd/MM/yy")
            datarow.Item(3) = IIf(IsDBNull(cmh.Rows(ro)("DName")), "", cmh.Rows(ro)("DName"))
            ' When both address and city are empty, the joined text is only a comma, and it is
            ' cleared.
            datarow.Item(4) = cmh.Rows(ro)("DAddress") & "," & cmh.Rows(ro)("DCity")
            If datarow.Item(4).ToString.Trim = "," Then
                datarow.Item(4) = ""
            End If
            datarow.Item(5) = cmh.Rows(ro)("address1")
            datarow.Item(6) = cmh.Rows(ro)("address2")
            datarow.Item(7) = cmh.Rows(ro)("ProdName")
            datarow.Item(8) = cmh.Rows(ro)("QuantityStrip") & "-" & cmh.Rows(ro)("QuantityTab")
            ' Grand totals and group totals add the same strip and tab values. Val turns a null or
            ' empty value into 0.
            GTotalQuantity = GTotalQuantity + Val(cmh.Rows(ro)("QuantityStrip"))
            GTotalFree = GTotalFree + Val(cmh.Rows(ro)("QuantityTab"))

            TotalQuantity = TotalQuantity + Val(cmh.Rows(ro)("QuantityStrip"))
            TotalFree = TotalFree + Val(cmh.Rows(ro)("QuantityTab"))

            datarow.Item(9) = cmh.Rows(ro)("batchno")
            datarow.Item(10) = cmh.Rows(ro)("mfg")
            datarow.Item(11) = Strings.Format(cmh.Rows(ro)("expdate"), "MM/yyyy")

            'Changes
            Dim partyInvDatenew As DateTime = DateTime.ParseExact(datarow.Item(2), "dd/MM/yy", CultureInfo.InvariantCulture)
            Dim pdatenew As String = partyInvDatenew.ToString("MM/dd/yyyy")
            Dim newbacthnonew As String
            newbacthnonew = cmh.Rows(ro).Item("batchno").ToString.Replace("'", "''")
            'Purchase Date Get
            cmd = "SELECT Last(pdate) AS pdate FROM ( " & _
                  "SELECT TOP 1 pdate FROM " & _
                  "( " & _
                    "SELECT purchase.sdate AS pdate,purchase.sno AS psno FROM purchase " & _
                    "LEFT JOIN purchasedetail ON purchasedetail.sno=purchase.sno " & _
                     " WHERE purchasedetail.pno1=" & cmh.Rows(ro).Item("pno1") & _
                    " AND purchasedetail.batchno='" & newbacthnonew & "' AND purchase.sdate < #" & pdatenew & "# " & _
                    " UNION ALL " & _
                    " SELECT transferin.sdate AS pdate,transferin.sno AS psno FROM transferin " & _
                    "LEFT JOIN transferindetail ON transferindetail.sno=transferin.sno " & _
                    " WHERE transferindetail.pno1=" & cmh.Rows(ro).Item("pno1") & _
                    " AND transferindetail.batchno='" & newbacthnonew & "' AND transferin.sdate < #" & pdatenew & "# " & _
                    ") ORDER BY pdate DESC,psno DESC" & _
                    ")"

            adp_.SelectCommand = New OleDbCommand(cmd, cn)
            ' Fill adds rows to a table that already has them, so the previous line's result is
            ' cleared first; otherwise row 0 would still hold an older date.
            cms.Clear()
            adp_.Fill(cms)
            If grpwise = 1 Then
                datarow.Item(12) = cmh.Rows(ro)("groupname")
                ' If no earlier receipt exists, or its date is null, Pur Date is left blank.
                If cms.Rows.Count > 0 Then
                    If Not IsDBNull(cms.Rows(0).Item("pdate")) Then
                        datarow.Item(13) = Strings.Format(cms.Rows(0).Item("pdate"), "dd/MM/yy")
                    End If
                End If
            Else
                If cms.Rows.Count > 0 Then
                    If Not IsDBNull(cms.Rows(0).Item("pdate")) Then
                        datarow.Item(12) = Strings.Format(cms.Rows(0).Item("pdate"), "dd/MM/yy")
                    End If
                End If
            End If

            ' Adds the next empty row; the following record or a total will fill it.
            datarow = dtMain.NewRow
            dtMain.Rows.Add(datarow)

            sno = sno + 1

        Next
        ' Closes the last group in the same way as a group change does inside the loop, because no
        ' later row triggers it.
        If grpwise = 1 Then
            If oldgrpcnt > 1 Then
                'Subtotal
                datarow.Item(7) = "Total : " & grptotqty
                alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 6 & ":" & "B")
                datarow.Item(8) = Val(TotalQuantity) & "-" & Val(TotalFree)
                alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 7 & ":" & "B")
                datarow = dtMain.NewRow
                dtMain.Rows.Add(datarow)
                TotalQuantity = 0
                TotalFree = 0
            End If
        End If
        ' Adds the grand-total row after a blank one: the record count in Product Name and the
        ' summed strip-tab values in Qty. Both cells get a yellow entry and a bold entry, so they
        ' end up yellow and bold.
        datarow = dtMain.NewRow
        dtMain.Rows.Add(datarow)
        datarow.Item(7) = "G Total : " & GTotalCount
        datarow.Item(8) = Val(GTotalQuantity) & "-" & Val(GTotalFree)
        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 6 & ":" & "Y")
        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 7 & ":" & "Y")

        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 6 & ":" & "B")
        alcolumns.Add((dtMain.Rows.Count - 1).ToString & ":" & 7 & ":" & "B")

        datarow = dtMain.NewRow
        dtMain.Rows.Add(datarow)

        ' Once Sno is removed, grid column 6 is Product Name and column 7 is Qty, matching the
        ' indexes stored in alcolumns.
        dtMain.Columns.RemoveAt(0)

        ' The grid is emptied before dtMain is bound, so no columns from an earlier report stay
        ' behind.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Widths and alignments apply to grid columns 0 to 11. In the group-wise layout, Pur Date
        ' moves to column 12 and keeps the default width.
        myform.dg.Columns(0).Width = 100
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 200
        myform.dg.Columns(3).Width = 120
        myform.dg.Columns(4).Width = 180
        myform.dg.Columns(5).Width = 220
        myform.dg.Columns(6).Width = 180
        myform.dg.Columns(7).Width = 120
        myform.dg.Columns(8).Width = 120
        myform.dg.Columns(9).Width = 220
        myform.dg.Columns(10).Width = 120
        myform.dg.Columns(11).Width = 80

        myform.dg.Columns(0).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = MiddleLeft
        ' Qty is right-aligned, header included, so the totals line up under it.
        myform.dg.Columns(7).DefaultCellStyle.Alignment = MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(9).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(10).DefaultCellStyle.Alignment = MiddleLeft
        myform.dg.Columns(11).DefaultCellStyle.Alignment = MiddleLeft

        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = MiddleRight

        Dim isbar, isbarcol As Integer
        Dim fbrk As String()
        For cntro As Integer = 0 To alcolumns.Count - 1
            fbrk = alcolumns(cntro).ToString.Split(":")
            isbar = Val(fbrk(0))
            isbarcol = Val(fbrk(1))
            If fbrk(2) = "BY" Then
                f = New Font("Arial", 8, FontStyle.Bold)
                myform.dg.Rows(isbar).Cells(isbarcol).Style.font = f
                myform.dg.Rows(isbar).Cells(isbarcol).Style.backcolor = Color.Yellow
            ElseIf fbrk(2) = "B" Then
                f = New Font("Arial", 8, FontStyle.Bold)
                myform.dg.Rows(isbar).Cells(isbarcol).Style.font = f
            ElseIf fbrk(2) = "Y" Then
                myform.dg.Rows(isbar).Cells(isbarcol).Style.backcolor = Color.Yellow
            ElseIf fbrk(2) = "I" Then
                f = New Font("Arial", 8, FontStyle.Italic)
                myform.dg.Rows(isbar).Cells(isbarcol).Style.font = f
            End If
        Next

        ' The selection dialog and progress bar are closed only after the grid is filled. Then the
        ' working tables and the connection are released.
        SK_FrmCusparty.Close()
        JK_CloseProgressbar()

        cms.Dispose()
        cmh.Dispose()
        cn.Close()

    End Sub

End Class
