' Builds a product-wise prescription register from sales and/or transfer-out invoices and shows it
' in the grid of the form passed in. Two rounds of JK_LoadCusparty, each read back from the grids
' of SK_FrmCusparty, choose the filter mode (group list or Schedule H flag), the source (sale,
' transfer out or both), the groups, the products and whether the layout is group-wise. A Jet SQL
' query fills dttbl. The loop then copies each row into dtMain, adds group subtotals and a grand
' total, and looks up the most recent earlier purchase or transfer-in of the same batch. Cell
' styles are queued in mylist as text codes and applied only after dtMain is bound to myform.dg,
' because the codes hold grid row and column indexes.
Imports System.Data.OleDb
Imports System.Drawing
Imports Microsoft.Office.Interop
Partial Public Class ReportEssNet

    ''' <summary>
    ''' myform is late bound and must expose lblGSTR, text and a DataGridView named dg. P_Dt1 and
    ''' P_Dt2 are pasted between # delimiters in the WHERE clauses, so they must already be date
    ''' text that Jet accepts.
    ''' </summary>
    Public Sub ar_ProductPrescriptionRegister(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Every runtime error is skipped and execution continues at the next statement. A failed
        ' query therefore leaves its table empty and the report is still laid out, for example
        ' with only the grand-total row.
        On Error Resume Next

        ' The connection string is stored in pmsConnectionString before pmsOpenConnection receives
        ' the new connection. That one oledbcon serves every query below and is closed on each
        ' exit path.
        pmsConnectionString = constring
        Dim oledbcon As New System.Data.OleDb.OleDbConnection
        pmsOpenConnection(oledbcon)
        Dim dadpt As New OleDb.OleDbDataAdapter
        Dim dttbl As New DataTable

        Dim dttblItem As New DataTable
        Dim row, sumRow As DataRow
        Dim font1 As Font
        Dim mylist As New ArrayList
        Dim cquery, cqheading, cqtype As String
        Dim cqvalue, cqwidth, ctitle, cqselqry, tbltext As String
        Dim strStatus As String = String.Empty
        Dim cqltype, cqlvalue, cqlwidth, cqlstmt, cqltitle, clabel As String
        Dim chitem, chitemname As String
        ' opt1 picks the source (1 sale, 2 transfer out, 3 both), and opt3 is 1 for the group-wise
        ' layout. Both are Doubles but are only ever compared with whole numbers.
        Dim opt1, opt2, opt3, i, tprow, taxopt, ccalnew As Double
        Dim forid, chlitem, Strfitem, remarks As String
        Dim k, j, k1, i1 As Integer
        Dim efdtp, eftyp, cmpselstr As String
        Dim barcode As Integer
        Dim cproname As String = ""
        Dim cprogcount As Integer
        Dim GDesc As String = String.Empty
        ' gtotal1 counts the detail rows of the current group and is printed as that group's
        ' "Total :" figure.
        Dim gtotal1 As Double
        Dim Gtot As Double
        Dim SelGRoup As String = String.Empty
        ' ExpDate ends up holding the quoted group-name list for the IN clause, and str1 holds the
        ' comma-separated product codes.
        Dim str1, ExpDate, str2 As String
        Dim Strfitem1, igroup As String
        Dim Qty1StripTot As Double = 0
        Dim Qty2TabTot As Double = 0
        Dim Qty1Strip, Qty2Tab As Double
        Dim GTotalQty1StripTot As Double = 0
        Dim GTotalQty2TabTot As Double = 0
        ' lastxid counts rows in the current group and decides whether a subtotal row is written
        ' when the group changes.
        Dim Strfitem11, igrp1 As String : Dim lastxid As Integer

        Dim Get_Radio_val As String = String.Empty
        ' The first round offers two entries in this order: group-wise filtering, then the
        ' Schedule H flag. Rows 0 and 1 of DataGridView1 are read back in that order.
        cqtype = "|SL|GROUP WISE,BY SCHEDULE H SETTING"
        cqheading = "1"
        cqwidth = "2000"
        ctitle = "Select Type"
        strStatus = "Select Group For Filter Report"
        Call JK_LoadCusparty(cqtype, 1, ctitle, cqwidth, cqheading, 2, oledbcon, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, oledbcon, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strStatus)
        ' When JK_Close is set after the call, the report stops before any query runs.
        If SK_FrmCusparty.JK_Close Then oledbcon.Close() : Exit Sub
        '================ One CheckBox Selection============
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            ' A tick on row 0 selects group mode, and no tick at all also falls back to 1. Only a
            ' lone tick on row 1 selects the Schedule H filter.
            Get_Radio_val = 1
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                Get_Radio_val = 2
            Else
                Get_Radio_val = 1
            End If
        End If
        '=========================================Combo List Type Fill===========================
        cqtype = "|SL|SALE,TRANSFEROUT"
        ' The second round lists SALE then TRANSFEROUT, and the opt1 decoding below depends on
        ' that order.
        cqheading = "1"
        cqwidth = "2000"
        ctitle = "Select Type"
        If Get_Radio_val = 1 Then
            ' Only in group mode is a group list (name, code) passed for DataGridView2. In
            ' Schedule H mode the Else call passes empty group arguments.
            cquery = "SELECT groupname,gno from [group] order by groupname"
            forid = "1,1"
            chitem = "3000,1000"
            chitemname = "Group Name,Code"
            strStatus = "Select Group For Filter Report"
        End If
        '======================================================================
        tbltext = "SELECT pname,pno1 from product order by pname"
        cqvalue = "1,1"
        cqlwidth = "3000,1000"
        cqltitle = "Product Name,Code"
        ' The product list (name, code) is passed in both modes. Its ticks are read from Cells(0)
        ' of DataGridView3 and its codes from Cells(2).
        strStatus = "Select Product For Filter Report"
        If Get_Radio_val = 1 Then
            Call JK_LoadCusparty(cqtype, 1, ctitle, cqwidth, cqheading, 1, oledbcon, 0, "", "SHOW GROUP WISE", cquery, 0, chitemname, chitem, forid, 1, oledbcon, tbltext, 0, cqltitle, cqlwidth, cqvalue, 1, oledbcon, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strStatus)
        Else
            Call JK_LoadCusparty(cqtype, 1, ctitle, cqwidth, cqheading, 1, oledbcon, 0, "", "SHOW GROUP WISE", "", 0, "", "", "", 0, oledbcon, tbltext, 0, cqltitle, cqlwidth, cqvalue, 1, oledbcon, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strStatus)
        End If
        If SK_FrmCusparty.JK_Close Then oledbcon.Close() : Exit Sub
        ' ''=========== One Option Select End ==================================
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                ' Decoding: both rows ticked gives 3, only SALE gives 1, only TRANSFEROUT gives 2,
                ' and neither ticked also gives 3, so an empty choice reports both sources.
                opt1 = 3
            Else
                opt1 = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                opt1 = 2
            Else
                opt1 = 3
            End If
        End If
        i = 0
        ' ''================= Combo List Final Select String==========
        If Get_Radio_val = 1 Then
            ' Each ticked group name is quoted with its single quotes doubled, so a name AB'C
            ' becomes 'AB''C' inside the IN list.
            igrp1 = 0
            For i1 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If SK_FrmCusparty.DataGridView2.Rows(i1).Cells(0).Value = True Then
                    If ExpDate = "" Then
                        ExpDate = "'" & CStr(SK_FrmCusparty.DataGridView2.Rows(i1).Cells(1).Value & "").Replace("'", "''") & "'"
                    Else
                        ExpDate = ExpDate & ",'" & CStr(SK_FrmCusparty.DataGridView2.Rows(i1).Cells(1).Value & "").Replace("'", "''") & "'"
                    End If
                    igrp1 = 1
                End If
            Next
            ' When nothing is ticked, every listed group goes into the IN list instead.
            If igrp1 = 0 Then 'if no one group selected then this condition executed
                For i1 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                    If ExpDate = "" Then
                        ExpDate = "'" & CStr(SK_FrmCusparty.DataGridView2.Rows(i1).Cells(1).Value & "").Replace("'", "''") & "'"
                    Else
                        ExpDate = ExpDate & ",'" & CStr(SK_FrmCusparty.DataGridView2.Rows(i1).Cells(1).Value & "").Replace("'", "''") & "'"
                    End If
                Next
            End If
            SelGRoup = " product.groupname in(" & ExpDate & ") "
        Else
            ' Schedule H mode ignores groups and keeps only products whose ScheduleH field is
            ' true.
            SelGRoup = " product.ScheduleH=true "
        End If
        igrp1 = 0
        ' Product codes are joined without quotes, so pno1 is compared as a number. As with
        ' groups, no tick means every listed product.
        For j = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows(j).Cells(0).Value = True Then
                If str1 = "" Then
                    str1 = SK_FrmCusparty.DataGridView3.Rows(j).Cells(2).Value
                Else
                    str1 = str1 & "," & SK_FrmCusparty.DataGridView3.Rows(j).Cells(2).Value
                End If
                igrp1 = 1
            End If
        Next
        If igrp1 = 0 Then 'if no one group selected then this condition executed
            For j = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
                If str1 = "" Then
                    str1 = SK_FrmCusparty.DataGridView3.Rows(j).Cells(2).Value
                Else
                    str1 = str1 & "," & SK_FrmCusparty.DataGridView3.Rows(j).Cells(2).Value
                End If
            Next
        End If
        opt3 = 0
        ' opt3 turns on the group-wise layout: sorting by group, the extra Group Name column,
        ' group headers and subtotals.
        If SK_FrmCusparty.Check1.Checked = True Then
            opt3 = 1
        End If
        ' The caption dates come from JK_ModCommonForAll.cdt1 and cdt2.
        myform.lblGSTR.Text = "Product Wise Prescription Report From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")
        myform.text = "Shedual H1 Register"
        i = 0 : k = 1
        If opt3 = 1 Then
            ' Sorting by groupname first keeps each group's rows together. The loop starts a new
            ' group whenever the name changes, so unsorted rows would repeat headers and split
            ' subtotals.
            cqlstmt = " ORDER BY groupname,invdate,csno"
        Else
            cqlstmt = "ORDER BY invdate,csno"

        End If
        If opt1 = 1 Then
            ' Quantity, free and replacement quantities are added as strips with a fractional
            ' part. For a sum of 2.5 and pack2 of 10, QuantityStrip is 2 and QuantityTab is
            ' Format(0.5*10), which is 5, shown later as "2-5".
            cquery = " SELECT sale.invno, sale.invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity, Product.pno1 ,product.pname AS ProdName," & _
                                " saledetail.quantity,saledetail.FREEquantity,saledetail.REPQTY,product.groupname , Saledetail.batchno,saledetail.productpos," & _
                                " product.mfg,stock.expdate,sale.Address1,sale.Address2, sale.csno," & _
                             " Int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY) as QuantityStrip," & _
                             " Format(((saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY)-int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                             " FROM (((sale LEFT JOIN saledetail ON sale.invno = saledetail.invno)" & _
                             "LEFT JOIN product ON saledetail.pno1 = product.pno1) LEFT JOIN Doctor ON sale.Doctorno = Doctor.sno) " & _
                             " LEFT JOIN stock ON (saledetail.pno1 = stock.pno1) AND (saledetail.batchno = stock.batchno)" & _
                             " WHERE sale.invdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND " & SelGRoup & " AND  product.pno1 IN (" & str1 & ")" & cqlstmt

        ElseIf opt1 = 2 Then
            ' Transfer-out rows are selected with the same column names as the sale query, so the
            ' loop reads both sources alike.
            cquery = " SELECT transferout.invno, transferout.invdate as invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity, " & _
                    " product.pno1 as pno1,product.pname AS ProdName,transferoutdetail.quantity,transferoutdetail.FREEquantity,transferoutdetail.RepQty,product.groupname," & _
                    " transferoutdetail.batchno,transferoutdetail.productpos,product.mfg,stock.expdate,transferout.Address1,transferout.Address2, transferout.csno," & _
                    " Int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY) as QuantityStrip," & _
                                " Format(((transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY)-int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                    " FROM (((transferout LEFT JOIN transferoutdetail On transferout.invno = transferoutdetail.invno)" & _
                    " LEFT JOIN product On transferoutdetail.pno1 = product.pno1) LEFT JOIN Doctor On transferout.Doctorno = Doctor.sno) " & _
                    " LEFT JOIN stock On (transferoutdetail.pno1 = stock.pno1) And (transferoutdetail.batchno = stock.batchno) " & _
                    " WHERE  transferout.invdate BETWEEN #" & P_Dt1 & "# And #" & P_Dt2 & "# And " & SelGRoup & " And  product.pno1 In (" & str1 & ")" & cqlstmt
        Else
            ' The literal type column tags each row as SALE or TOUT. The trailing ORDER BY sorts
            ' the whole UNION, and because it is UNION rather than UNION ALL, fully identical rows
            ' collapse into one.
            cquery = " SELECT 'SALE' AS type,sale.invno, sale.invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity," & _
                              " Product.pno1 ,product.pname AS ProdName," & _
                                " saledetail.quantity,saledetail.FREEquantity,saledetail.REPQTY,product.groupname , Saledetail.batchno,saledetail.productpos," & _
                                " product.mfg,stock.expdate,sale.Address1,sale.Address2, sale.csno," & _
                             " Int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY) as QuantityStrip," & _
                             " Format(((saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY)-int(saledetail.quantity+saledetail.FREEquantity+saledetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                             " FROM (((sale LEFT JOIN saledetail ON sale.invno = saledetail.invno)" & _
                             "LEFT JOIN product ON saledetail.pno1 = product.pno1) LEFT JOIN Doctor ON sale.Doctorno = Doctor.sno) " & _
                             " LEFT JOIN stock ON (saledetail.pno1 = stock.pno1) AND (saledetail.batchno = stock.batchno)" & _
                             " WHERE sale.invdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND " & SelGRoup & " AND  product.pno1 IN (" & str1 & ") UNION " & _
                             " SELECT 'TOUT' AS type,transferout.invno, transferout.invdate as invdate, Doctor.Pname AS DName, Doctor.Address1 AS DAddress,Doctor.City AS DCity, " & _
                    " product.pno1 as pno1,product.pname AS ProdName,transferoutdetail.quantity,transferoutdetail.FREEquantity,transferoutdetail.RepQty,product.groupname," & _
                    " transferoutdetail.batchno,transferoutdetail.productpos,product.mfg,stock.expdate,transferout.Address1,transferout.Address2, transferout.csno," & _
                    " Int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY) as QuantityStrip," & _
                                " Format(((transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY)-int(transferoutdetail.quantity+transferoutdetail.FREEquantity+transferoutdetail.REPQTY))*Product.pack2,'########0') as QuantityTab " & _
                    " FROM (((transferout LEFT JOIN transferoutdetail On transferout.invno = transferoutdetail.invno)" & _
                    " LEFT JOIN product On transferoutdetail.pno1 = product.pno1) LEFT JOIN Doctor On transferout.Doctorno = Doctor.sno) " & _
                    " LEFT JOIN stock On (transferoutdetail.pno1 = stock.pno1) And (transferoutdetail.batchno = stock.batchno) " & _
                    " WHERE  transferout.invdate BETWEEN #" & P_Dt1 & "# And #" & P_Dt2 & "# And " & SelGRoup & " And  product.pno1 In (" & str1 & ")" & cqlstmt
        End If
        dadpt.SelectCommand = New Data.OleDb.OleDbCommand(cquery, oledbcon)
        dadpt.Fill(dttbl)

        '-------------------------------------------------------
        dtMain = Nothing
        ' dtMain is passed ByVal, so this new table replaces only the local reference. The
        ' caller's variable is left unchanged, and the grid is what receives the table.
        dtMain = New DataTable
        ' Sno is never written and is removed before binding, so every grid index is one less than
        ' the row() index used while filling.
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
        dtMain.Columns.Add(New DataColumn("Mfg Name", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Exp Date", GetType(String)))
        If opt3 = 1 Then
            ' This optional column shifts Pur Invno and Pur Date from index 12 and 13 to 13 and
            ' 14, which is why the purchase fields are written in two branches below.
            dtMain.Columns.Add(New DataColumn("Group Name", GetType(String)))
        End If
        dtMain.Columns.Add(New DataColumn("Pur Invno", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Pur Date", GetType(String)))
        ' Two blank rows open the report. From here on, row always points to the last row added,
        ' an empty row waiting to be filled.
        row = dtMain.NewRow : dtMain.Rows.Add(row)
        row = dtMain.NewRow : dtMain.Rows.Add(row)

        JK_ShowProgressbar("Product Wise Prescription Report ", "Preparing...", myform, 0, 0, "")
        Dim Lqty As Object = 0
        Dim qtystrip As Object = 0
        Dim Gqty As Object = 0
        Dim Gqtystrip As Object = 0
        For k = 0 To dttbl.Rows.Count - 1
            ' When JK_ReSetProgressbar returns True, the progress bar, SK_FrmCusparty and the
            ' connection are closed and no grid is built.
            If JK_ReSetProgressbar("Product Wise Prescription Report", "Preparing...", 0, 0, "", -1) Then JK_CloseProgressbar() : SK_FrmCusparty.Close() : oledbcon.Close() : Exit Sub
            '------------------------
            If opt3 = 1 Then
                ' A change of groupname marks the start of a new group. The first row also counts,
                ' since GDesc starts empty.
                igroup = dttbl.Rows(k)("groupname")
                If igroup.Trim <> GDesc.Trim Then
                    ' A subtotal is written only for a group with more than one row. For a group
                    ' of three rows, the pending row gets "Total : 3" and the summed strip-tab
                    ' quantities.
                    If lastxid > 1 Then
                        row(7) = "Total : " & gtotal1
                        ' Style codes read "row:column:style". The column is one less than the
                        ' row() index because Sno is removed before the styles are applied, so 6
                        ' is Product Name and 7 is Qty.
                        mylist.Add(dtMain.Rows.Count - 1 & ":6:B")
                        row(8) = Val(Lqty) & "-" & Val(qtystrip)
                        mylist.Add(dtMain.Rows.Count - 1 & ":7:B")
                        row = dtMain.NewRow : dtMain.Rows.Add(row)
                        Lqty = 0 : qtystrip = 0
                    End If
                    ' The pending row is left blank as a spacer, the next row carries the yellow
                    ' group name, and a further row waits for the first detail line.
                    row = dtMain.NewRow : dtMain.Rows.Add(row)
                    row(7) = dttbl.Rows(k)("groupname")
                    mylist.Add(dtMain.Rows.Count - 1 & ":6:Y")
                    row = dtMain.NewRow : dtMain.Rows.Add(row)
                    lastxid = 0 : gtotal1 = 0 : Lqty = 0 : qtystrip = 0
                End If
                GDesc = dttbl.Rows(k)("groupname") 'Group Desc Assign
                lastxid = lastxid + 1
                gtotal1 = gtotal1 + 1 '1 product name vanthuttha athoda tota
            End If
            ' Gtot counts every detail row across all groups for the grand total.
            Gtot = Gtot + 1
            If opt1 = 3 Then
                ' With both sources, the invoice number is prefixed SALE- or TOUT- because the two
                ' series can share numbers.
                row(1) = IIf(dttbl.Rows(k)("type") = "SALE", "SALE-" & dttbl.Rows(k)("invno"), "TOUT-" & dttbl.Rows(k)("invno"))
            Else
                row(1) = dttbl.Rows(k)("invno")
            End If

            ' The dd/MM/yy text written here is parsed back just below for the purchase lookup, so
            ' both formats must change together.
            row(2) = Format(dttbl.Rows(k)("invdate"), "dd/MM/yy")
            ' A missing prescriber shows as blank instead of DBNull.
            row(3) = IIf(IsDBNull(dttbl.Rows(k)("DName")), "", dttbl.Rows(k)("DName"))
            row(4) = dttbl.Rows(k)("DAddress") & "," & dttbl.Rows(k)("DCity")
            ' When both address parts are empty, the joined text is a lone comma, which is cleared
            ' here.
            If row(4).ToString.Trim = "," Then row(4) = ""
            ' The invoice's Address1 and Address2 fill the Customer Name and Cust. Address
            ' columns.
            row(5) = dttbl.Rows(k)("address1")
            row(6) = dttbl.Rows(k)("address2")
            row(7) = dttbl.Rows(k)("ProdName")
            ' Strips and tablets are summed separately and never carried over. Rows of 1-5 and 0-7
            ' total "1-12" in both the group and grand totals.
            row(8) = dttbl.Rows(k)("QuantityStrip") & "-" & dttbl.Rows(k)("QuantityTab")
            Gqty = Gqty + Val(dttbl.Rows(k)("QuantityStrip"))
            Gqtystrip = Gqtystrip + Val(dttbl.Rows(k)("QuantityTab"))
            Lqty = Lqty + Val(dttbl.Rows(k)("QuantityStrip"))
            qtystrip = qtystrip + Val(dttbl.Rows(k)("QuantityTab"))
            row(9) = dttbl.Rows(k)("batchno")
            row(10) = dttbl.Rows(k)("mfg")
            ' Expiry is shown as month and year only.
            row(11) = Format(dttbl.Rows(k)("expdate"), "MM/yyyy")

            'Purchase Invoice  query
            Dim dateValue As DateTime = DateTime.ParseExact(CStr(row(2)), "dd/MM/yy", System.Globalization.CultureInfo.InvariantCulture)
            ' The invoice date is rewritten month-first for the # literal in the lookup query.
            Dim formattedDate As String = dateValue.ToString("MM/dd/yyyy")
            ' Single quotes in the batch number are doubled so it can sit inside a quoted SQL
            ' string.
            Dim pbatchno As String = dttbl.Rows(k)("batchno").ToString().Replace("'", "''")

            ' The lookup finds purchases and transfers-in of the same product and batch dated
            ' strictly before the invoice, newest date first and then highest sno. TOP 1 keeps one
            ' row, and Last() reduces the result to a single row.
            cquery = "SELECT Last(pdate) AS pdate,Last(pinvno) AS pinvno FROM ( SELECT TOP 1 pdate,pinvno FROM ( " & _
                        "SELECT purchase.sdate AS pdate,purchase.invno AS pinvno,purchase.sno AS psno FROM purchase " & _
                        "LEFT JOIN purchasedetail ON purchasedetail.sno=purchase.sno " & _
                        " WHERE purchasedetail.pno1=" & dttbl.Rows(k)("pno1") & _
                        " AND purchasedetail.batchno='" & pbatchno & "'" & _
                        " AND purchase.sdate < #" & formattedDate & "# " & _
                        " UNION ALL " & _
                        " SELECT transferin.sdate AS pdate,transferin.invno AS pinvno,transferin.sno AS psno FROM transferin " & _
                        "LEFT JOIN transferindetail ON transferindetail.sno=transferin.sno " & _
                        " WHERE transferindetail.pno1=" & dttbl.Rows(k)("pno1") & _
                        " AND transferindetail.batchno='" & pbatchno & "'" & _
                        " AND transferin.sdate < #" & formattedDate & "# " & _
                        ") ORDER BY pdate DESC,psno DESC" & _
                        ")"

            dadpt.SelectCommand = New Data.OleDb.OleDbCommand(cquery, oledbcon)
            ' Clearing first stops the previous row's lookup result from staying in dttblItem.
            dttblItem.Clear()
            dadpt.Fill(dttblItem)


            If opt3 = 1 Then
                row(12) = dttbl.Rows(k)("groupname")

                ' An aggregate query without GROUP BY returns one row even when nothing matches.
                ' Its fields are then DBNull, so each field is checked before it is used.
                If dttblItem.Rows.Count > 0 Then
                    If Not IsDBNull(dttblItem.Rows(0)("pinvno")) Then
                        row(13) = dttblItem.Rows(0)("pinvno")
                    End If
                    If Not IsDBNull(dttblItem.Rows(0)("pdate")) Then
                        row(14) = Format(dttblItem.Rows(0)("pdate"), "dd/MM/yy")
                    End If
                End If
            Else
                If dttblItem.Rows.Count > 0 Then
                    If Not IsDBNull(dttblItem.Rows(0)("pinvno")) Then
                        row(12) = dttblItem.Rows(0)("pinvno")
                    End If
                    If Not IsDBNull(dttblItem.Rows(0)("pdate")) Then
                        row(13) = Format(dttblItem.Rows(0)("pdate"), "dd/MM/yy")
                    End If
                End If

            End If
            ' The next pending row is added after each detail line, so the following line or a
            ' total writes into it.
            row = dtMain.NewRow : dtMain.Rows.Add(row)
            '-----------------------------
            cprogcount = k + 1
        Next
        ' The last group gets no group change to trigger its subtotal, so it is written here under
        ' the same more-than-one-row rule.
        If opt3 = 1 Then
            If lastxid > 1 Then
                row(7) = "Total : " & gtotal1
                mylist.Add(dtMain.Rows.Count - 1 & ":6:B")
                row(8) = Val(Lqty) & "-" & Val(qtystrip)
                mylist.Add(dtMain.Rows.Count - 1 & ":7:B")
                row = dtMain.NewRow : dtMain.Rows.Add(row)
                Lqty = 0 : qtystrip = 0
            End If
        End If
        ' This leaves the pending row blank and puts the grand total on a new row below it.
        row = dtMain.NewRow : dtMain.Rows.Add(row)
        row(7) = "G Total : " & Gtot
        row(8) = Val(Gqty) & "-" & Val(Gqtystrip)
        ' Both a Y entry and a B entry are queued for the same cells, so the grand total shows
        ' bold on yellow.
        mylist.Add(dtMain.Rows.Count - 1 & ":6:Y")
        mylist.Add(dtMain.Rows.Count - 1 & ":7:Y")
        mylist.Add(dtMain.Rows.Count - 1 & ":6:B")
        mylist.Add(dtMain.Rows.Count - 1 & ":7:B")
        ' A trailing blank row closes the table.
        row = dtMain.NewRow : dtMain.Rows.Add(row)
        ' The Sno column is removed here, which produces the one-less indexing used in mylist and
        ' in the grid settings below.
        dtMain.Columns.RemoveAt(0)
        ' Rows and columns are cleared and DataSource is reset so that the new table's columns are
        ' generated from scratch.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Only grid columns 0 to 11 get a width. The purchase columns past index 11 keep the grid
        ' default, and how many there are depends on opt3.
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

        myform.dg.Columns(0).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        ' Grid column 7 is Qty after the removal. It and its header are right-aligned.
        myform.dg.Columns(7).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(9).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(10).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(11).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight

        ' Styles are applied only after binding, because the queued indexes refer to grid rows,
        ' which match dtMain rows one to one.
        For i1 = 0 To mylist.Count - 1
            Dim strar() As String = mylist(i1).ToString.Split(":")
            Dim i10 As Integer = Val(strar(0))
            Dim j1 As Integer = Val(strar(1))
            If strar(2) = "BY" Then
                font1 = New Font("Arial", 8, FontStyle.Bold)
                myform.dg.Rows(i10).Cells(j1).Style.font = font1
                myform.dg.Rows(i10).Cells(j1).Style.backcolor = Color.Yellow
            ElseIf strar(2) = "B" Then
                font1 = New Font("Arial", 8, FontStyle.Bold)
                myform.dg.Rows(i10).Cells(j1).Style.font = font1
            ElseIf strar(2) = "Y" Then
                myform.dg.Rows(i10).Cells(j1).Style.backcolor = Color.Yellow
            ElseIf strar(2) = "I" Then
                font1 = New Font("Arial", 8, FontStyle.Italic)
                myform.dg.Rows(i10).Cells(j1).Style.font = font1
            End If
        Next
        ' SK_FrmCusparty is closed only after all its grid values have been read.
        SK_FrmCusparty.Close()
        '----------------------------------------------
        JK_CloseProgressbar()
        dttblItem.Dispose()
        dttbl.Dispose()
        ' The connection is closed last, once every lookup has run.
        oledbcon.Close()


    End Sub

End Class
