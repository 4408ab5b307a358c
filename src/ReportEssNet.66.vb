Partial Public Class ReportEssNet
    ''' <summary>
    ''' Builds a purchase and transfer-in history grid on myform for the chosen products, and
    ''' optionally batches, with a yellow product header row above each product's lines. P_Rtype
    ''' picks the source: 1 is purchases, 2 is transfers in and 3 is both merged. dtMain is passed
    ''' ByVal, so the table built here reaches the screen through myform.dg, not through the
    ''' caller's variable.
    ''' </summary>
    Sub ar_ProductBatchAnalysisReport_200320(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal P_Rtype As Integer, ByVal p_tprod As String, ByVal P_TBatch As String, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With Resume Next, any failing statement is skipped and the next one runs, so a bad query
        ' or a missing column leaves gaps in the output rather than stopping the report.
        On Error Resume Next
        Dim p As Integer
        Dim osql, osql1 As Object
        Dim obcon As New OleDb.OleDbConnection
        obcon.ConnectionString = constring
        obcon.Open()
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim da As New OleDb.OleDbDataAdapter
        Dim sqq As String = ""
        Dim sqq1 As String = ""
        Dim fntbnewitem As Font
        Dim imarr As New ArrayList
        ' The caption shows cddt1 and cddt2 as dd/MM/yy, so 5 March 2024 appears as 05/03/24.
        myform.lblGSTR.text = "Product Analysis Report From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy") & ""
        myform.text = "Product Analysis Report"
        myform.show()
        ' Reassigning the parameter replaces the table only locally. The eleven string columns
        ' below fix the grid layout, and the indexes 0 to 10 used later depend on this order, with
        ' PRODUCT at index 10 driving the grouping.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("PRODUCT NAME/BATCH NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("INV NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("INV DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SUPPLIER NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MRP", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NET RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC %", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PRODUCT", GetType(String)))
        ' The progress display opened here is closed at the end of the routine or on the early
        ' exit in the loop below.
        Call JK_ShowProgressbar("Product Analysis Report", "Preparing...", myform, 0, 0, "")
        Dim sqlQ51 As String = ""
        Dim sqlQ52 As String = ""
        Dim TSRNo As Integer
        Dim irow As Integer
        Dim irec As Integer
        Dim sTot As Integer = 0
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""
        Dim ssql5 As String = ""
        Dim ssql51 As String = ""
        ' With no batch filter only the product list restricts rows; otherwise batchno must also
        ' match. Both lists are spliced straight into IN (...), so the caller must pass them
        ' already in SQL list form, for example 3,7,12 for products.
        If P_TBatch.Trim() = "" Then
            ' The Type alias joins product, batch, yyyymmdd date, voucher type and number into one
            ' text key per line. LSno is the length of sno and is used so that text numbers sort
            ' in numeric order.
            sSQL = "SELECT product.pname As Product, purchasedetail.batchno As Batchno,len(purchase.sno) As LSno, Purchase.Type +'-'+ purchase.sno As Sno, purchase.sdate As Sdate, purchase.invno As Invno, purchase.invdate As Invdate, party.pname As Party, purchasedetail.mrp As Mrp, purchasedetail.netrate As netrate, purchasedetail.discountper As disper, purchasedetail.scheme As Scheme,product.pname + purchasedetail.batchno + Format(purchase.sdate,'yyyymmdd') + purchase.Type + purchase.sno As Type FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN product ON purchasedetail.pno1 = product.pno1) LEFT JOIN party ON purchase.pcode = party.pcode" & _
                            " Where Val(Product.Pno1) In (" & p_tprod & ")"
            ' The transfer query has the same column shape and aliases as the purchase query so
            ' that report type 3 can combine the two with UNION.
            sSQL1 = "SELECT product.pname As Product, TransferIndetail.batchno As Batchno,len(TransferIn.sno) As LSno, TransferIn.Type +'-'+ TransferIn.sno As Sno, TransferIn.sdate As Sdate, TransferIn.invno As Invno, TransferIn.invdate As Invdate, party.pname As Party, TransferIndetail.mrp As Mrp, TransferIndetail.netrate As netrate, TransferIndetail.discountper As disper,TransferIndetail.scheme As Scheme,product.pname + TransferIndetail.batchno + Format(TransferIn.sdate,'yyyymmdd') + TransferIn.Type + TransferIn.sno As Type FROM ((TransferIn INNER JOIN TransferIndetail ON TransferIn.sno = TransferIndetail.sno) INNER JOIN product ON TransferIndetail.pno1 = product.pno1) LEFT JOIN party ON TransferIn.pcode = party.pcode" & _
                        " Where Val(Product.Pno1) In (" & p_tprod & ")"
        Else
            sSQL = "SELECT product.pname As Product, purchasedetail.batchno As Batchno,len(purchase.sno) As LSno, Purchase.Type +'-'+purchase.sno As Sno, purchase.sdate As Sdate, purchase.invno As Invno, purchase.invdate As Invdate, party.pname As Party, purchasedetail.mrp As Mrp, purchasedetail.netrate As netrate, purchasedetail.discountper As disper, purchasedetail.scheme As Scheme,product.pname + purchasedetail.batchno + Format(purchase.sdate,'yyyymmdd') + purchase.Type + purchase.sno As Type FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN product ON purchasedetail.pno1 = product.pno1) LEFT JOIN party ON purchase.pcode = party.pcode" & _
                            " Where Val(Product.Pno1) In (" & p_tprod & ") And purchasedetail.batchno In (" & P_TBatch & ")"
            sSQL1 = "SELECT product.pname As Product, TransferIndetail.batchno As Batchno,len(TransferIn.sno) As LSno, TransferIn.Type +'-'+TransferIn.sno As Sno, TransferIn.sdate As Sdate, TransferIn.invno As Invno, TransferIn.invdate As Invdate, party.pname As Party, TransferIndetail.mrp As Mrp, TransferIndetail.netrate As netrate, TransferIndetail.discountper As disper, TransferIndetail.scheme As Scheme,product.pname + TransferIndetail.batchno + Format(TransferIn.sdate,'yyyymmdd') + TransferIn.Type + TransferIn.sno As Type FROM ((TransferIn INNER JOIN TransferIndetail ON TransferIn.sno = TransferIndetail.sno) INNER JOIN product ON TransferIndetail.pno1 = product.pno1) LEFT JOIN party ON TransferIn.pcode = party.pcode" & _
                        " Where Val(Product.Pno1) In (" & p_tprod & ") And TransferIndetail.batchno In (" & P_TBatch & ")"
        End If
        ' Any other P_Rtype leaves ssql5 empty; the later fill then fails, the error is skipped,
        ' and the grid shows no detail rows.
        If P_Rtype = 1 Then
            ' Sorting by len(sno) before sno puts "9" ahead of "10", which a plain text sort would
            ' reverse.
            sSQL5 = sSQL & " Order By product.pname,purchasedetail.batchno,Purchase.Sdate,len(purchase.sno),Purchase.Sno"
        ElseIf P_Rtype = 2 Then
            sSQL5 = sSQL1 & " Order By product.pname,Transferindetail.batchno,Transferin.Sdate,len(Transferin.sno),Transferin.Sno"
        ElseIf P_Rtype = 3 Then
            ' A UNION result can only be ordered by its output column names, hence the aliases
            ' here. UNION also drops lines that match in every column across the two sources.
            sSQL5 = sSQL & " UNION " & sSQL1 & " Order By product,batchno,Sdate,LSno,Sno"
        End If
        ' CompanyList is read first; its rows only gate the progress check loop below.
        osql = "Select * From CompanyList"
        da.SelectCommand = New OleDb.OleDbCommand(osql, obcon)
        da.Fill(dt)
        Dim iCnt As Integer = 0
        iCnt = iCnt + 1
        If dt.Rows.Count > 0 Then
            ' p is still 0 here, so tbl has a single slot and the loop body runs once.
            Dim tbl(p) As DataTable
            For p = LBound(tbl) To UBound(tbl)
                ' When JK_ReSetProgressbar returns True, the connection is released, the progress
                ' display is closed and the routine leaves before the report query runs.
                If JK_ReSetProgressbar("Product Analysis Report", "Preparing...", 0, 0, "", -1) = True Then
                    obcon.Dispose()
                    Call JK_CloseProgressbar()
                    Exit Sub
                End If
                If dt.Rows(p).Item(0) = False Then
                    For irec = 0 To dt.Rows.Count - 1
                        If dt.Rows(irec).Item("Batchno") = False Then
                            dr(0) = dt.Rows(irec).Item("Batchno")
                        End If
                        If dt.Rows(irec).Item("Sno") = False Then
                            dr(1) = dt.Rows(irec).Item("Sno")
                        End If
                        If dt.Rows(irec).Item("Sdate") = False Then
                            dr(2) = Format(dt.Rows(irec).Item("Sdate"), "dd/MM/yy")
                        End If
                        If dt.Rows(irec).Item("Invno") = False Then
                            dr(3) = dt.Rows(irec).Item("Invno").ToString
                        End If
                        If dt.Rows(irec).Item("Invdate") = False Then
                            dr(4) = Format(dt.Rows(irec).Item("Invdate"), "dd/MM/yy")
                        End If
                        If dt.Rows(irec).Item("Party") = False Then
                            dr(5) = dt.Rows(irec).Item("Party")
                        End If
                        If dt.Rows(irec).Item("Mrp") = False Then
                            dr(6) = Format(dt.Rows(irec).Item("Mrp"), "########0.00")
                        End If
                        If dt.Rows(irec).Item("Netrate") = False Then
                            dr(7) = Format(dt.Rows(irec).Item("netrate"), "########0.00")
                        End If
                        If dt.Rows(irec).Item("disper") = False Then
                            dr(8) = Format(dt.Rows(irec).Item("disper").ToString, "")
                        End If
                        If dt.Rows(irec).Item("Scheme") = False Then
                            dr(9) = dt.Rows(irec).Item("Scheme")
                        End If
                        If dt.Rows(irec).Item("Product") = False Then
                            dr(10) = dt.Rows(irec).Item("Product")
                        End If
                        If dt.Rows(irec).Item("Type") = False Then
                            dr(11) = dt.Rows(irec).Item("Type")
                        End If
                        iCnt = iCnt + 1
                    Next irec
                End If
            Next p
        End If
        ' dt is reused for the report query after being replaced, so the CompanyList rows do not
        ' mix with the detail rows.
        dt.Dispose()
        dt = New DataTable
        da.SelectCommand = New OleDb.OleDbCommand(sSQL5, obcon)
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            For irec = 0 To dt.Rows.Count - 1
                ' The row is added to dtMain before its fields are set, so the assignments write
                ' straight into the table. A null source field leaves that cell empty.
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                ' Column 0 holds the batch number on detail rows; the product name goes into
                ' column 0 only on the header rows inserted later.
                If IsDBNull(dt.Rows(irec).Item("Batchno")) = False Then
                    dr(0) = dt.Rows(irec).Item("Batchno")
                End If
                If IsDBNull(dt.Rows(irec).Item("Sno")) = False Then
                    dr(1) = dt.Rows(irec).Item("Sno")
                End If
                If IsDBNull(dt.Rows(irec).Item("Sdate")) = False Then
                    dr(2) = Format(dt.Rows(irec).Item("Sdate"), "dd/MM/yy")
                End If
                If IsDBNull(dt.Rows(irec).Item("Invno")) = False Then
                    dr(3) = dt.Rows(irec).Item("Invno")
                End If
                If IsDBNull(dt.Rows(irec).Item("Invdate")) = False Then
                    dr(4) = Format(dt.Rows(irec).Item("Invdate"), "dd/MM/yy")
                End If
                If IsDBNull(dt.Rows(irec).Item("Party")) = False Then
                    dr(5) = dt.Rows(irec).Item("Party")
                End If
                If IsDBNull(dt.Rows(irec).Item("Mrp")) = False Then
                    ' The "########0.00" pattern always shows two decimals, so 12.5 becomes 12.50.
                    dr(6) = Format(dt.Rows(irec).Item("Mrp"), "########0.00")
                End If
                If IsDBNull(dt.Rows(irec).Item("Netrate")) = False Then
                    dr(7) = Format(dt.Rows(irec).Item("Netrate"), "########0.00")
                End If
                If IsDBNull(dt.Rows(irec).Item("disper")) = False Then
                    dr(8) = dt.Rows(irec).Item("disper")
                End If
                If IsDBNull(dt.Rows(irec).Item("Scheme")) = False Then
                    dr(9) = dt.Rows(irec).Item("Scheme")
                End If
                If IsDBNull(dt.Rows(irec).Item("Product")) = False Then
                    dr(10) = dt.Rows(irec).Item("Product")
                End If
                If IsDBNull(dt.Rows(irec).Item("Type")) = False Then
                    dr(11) = dt.Rows(irec).Item("Type")
                End If
                iCnt = iCnt + 1
            Next irec
        End If
        dt.Dispose()
        ' The connection is closed here because nothing below queries the database.
        obcon.Dispose()
        If sTot > 0 Then
            For irec = LBound(dt.Rows(0).Item(0)) To UBound(dt.Rows(0).Item(0))
                dt.Dispose()
                obcon.Dispose()
            Next irec
        End If
        ' This first pass works out the final last index once group rows are inserted. Each
        ' product change adds a header row, plus a blank separator before every group except the
        ' first. With five rows A,A,B,B,B, irow goes from 4 to 7: header A, then a blank row and
        ' header B.
        irow = dtMain.Rows.Count - 1
        For irec = 0 To dtMain.Rows.Count - 1
            If dtMain.Rows(irec)(10) & "" <> "" Then
                sqq = dtMain.Rows(irec)(10)
                If sqq <> sqq1 Then
                    If TSRNo > 0 Then
                        irow = irow + 1
                    End If
                    irow = irow + 1
                    TSRNo = 0
                End If
                sqq1 = dtMain.Rows(irec)(10)
                TSRNo = TSRNo + 1
            End If
        Next irec
        TSRNo = 0
        sqq1 = ""
        ' This second pass walks up to the irow computed above, inserting rows as it goes.
        ' Inserted rows have an empty PRODUCT column, so they never count as a product change.
        Dim irow1 As Integer = 2
        For irec = 0 To irow
            If dtMain.Rows(irec)(10) & "" <> "" Then
                sqq = dtMain.Rows(irec)(10)
                irow1 = irec
                ' sqq1 holds the previous product, and a change starts a new group. TSRNo counts
                ' rows in the current group, so the first group gets no blank row above it.
                If sqq <> sqq1 Then
                    If TSRNo > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.InsertAt(dr, irow1)
                        irow1 = irow1 + 1
                    End If
                    dr = dtMain.NewRow
                    dtMain.Rows.InsertAt(dr, irow1)
                    dr(0) = sqq
                    ' Each header row is recorded as "row:col:flag" so that it can be styled after
                    ' binding, once the grid rows exist. The flag Y means a yellow background on
                    ' column 0.
                    imarr.Add(irow1 & ":" & "0" & ":" & "Y")
                    TSRNo = 0
                    irow1 = irow1 + 1
                End If
                sqq1 = sqq
                TSRNo = TSRNo + 1
                ' Moving the loop counter to irow1 skips past the rows just inserted. With
                ' A,A,B,B,B, the header for A goes in at index 0 and the counter jumps to 1, so
                ' the loop next checks index 2. At index 3 a blank row and the B header are
                ' inserted at positions 3 and 4.
                irec = irow1
            End If
        Next irec
        ' Clearing DataSource first makes the grid rebuild its columns from the new table.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Widths are set for columns 0 to 9; PRODUCT at index 10 keeps the default width.
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 90
        myform.dg.Columns(3).Width = 90
        myform.dg.Columns(4).Width = 90
        myform.dg.Columns(5).Width = 200
        myform.dg.Columns(6).Width = 90
        myform.dg.Columns(7).Width = 90
        myform.dg.Columns(8).Width = 90
        myform.dg.Columns(9).Width = 100
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' MRP, NET RATE and DISC % are right aligned so their values line up, and their headers
        ' are aligned to match below.
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Dim j, col, row As Integer
        For j = 0 To imarr.Count - 1
            Dim sarr() As String = imarr(j).ToString.Split(":")
            row = Val(sarr(0))
            col = Val(sarr(1))
            If sarr(2) = "BY" Then
                fntbnewitem = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(row).Cells(col).Style.font = fntbnewitem
                myform.dg.Rows(row).Cells(col).Style.backcolor = Color.Yellow
            ElseIf sarr(2) = "B" Then
                fntbnewitem = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(row).Cells(col).Style.font = fntbnewitem
            ElseIf sarr(2) = "Y" Then
                myform.dg.Rows(row).Cells(col).Style.backcolor = Color.Yellow
            ElseIf sarr(2) = "I" Then
                fntbnewitem = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(row).Cells(col).Style.font = fntbnewitem
            End If
        Next
        ' A blank row is appended after the styling pass, so it shifts none of the recorded header
        ' positions.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)
        dt.Dispose()
        SK_FrmCusparty.Close()
        Call JK_CloseProgressbar()
    End Sub
End Class
