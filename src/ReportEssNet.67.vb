Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.OleDb
Imports System.Data
Partial Public Class ReportEssNet

    ''' <summary>
    ''' Runs the product batch report and records it on the caller's display stack. The date range
    ''' comes from cdt1 and cdt2 as they stand once the date dialog returns, not from the cddt1 and
    ''' cddt2 arguments. The result is Nothing on cancel; otherwise it is a ListDictionary whose key
    ''' "1" holds the raised stack depth and key "2" the record array. A caller that passed
    ''' DispStack 2 reads back 3 and finds the new entry in row 3.
    ''' </summary>
    Function SK_ProductBatchAnalysisReport(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Errors are skipped here as well, so any failing step still reaches the Return of the
        ' dictionary unless the date dialog was cancelled.
        On Error Resume Next
        pmsConnectionString = constring
        Dim col As New System.Collections.Specialized.ListDictionary
        ' Grid rows, columns and caption are wiped first so nothing from an earlier report stays
        ' on the form if the report sub leaves early.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Cancel As Boolean = False
        Sk_CallDateDialog(Cancel)
        ' Cancel is read back after the dialog. When it is True, nothing is pushed onto DispRecord
        ' and no report runs.
        If Cancel = True Then Return Nothing
        ' Both dates become year-first text with slashes, and the record below keeps this text
        ' next to the raw dates.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ' DispStack arrives ByVal, so this raised depth reaches the caller only through the
        ' returned dictionary. DispRecord must already have a row at the new depth for the stores
        ' below to take effect.
        DispStack = DispStack + 1
        ' Column 0 holds three pipe-separated parts: the title, "PMS" and the number 5. Columns 1
        ' to 6 hold the form, the connection string, the two formatted dates and the two raw
        ' dates.
        DispRecord(DispStack, 0) = "Product Analysis Report|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ' The optional menu path and legend given to this function are not passed on. The report
        ' gets empty strings and letter format 0, and dtMain is handed over ByVal.
        ar_ProductBatchAnalysisReport_200320_g(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cdt1, cdt2, dtMain, LoginOperator, "", "", 0)
        ' The keys are the strings "1" and "2". col is created new on each call, so neither key is
        ' a duplicate.
        col.Add("1", DispStack)
        col.Add("2", DispRecord)
        Return col
    End Function

    ''' <summary>
    ''' Asks for invoice types, products and optionally batches, then queries purchase and
    ''' transfer-in lines dated from cddt1 to cddt2. The results are bound to myform.dg, grouped
    ''' under product headings. The choices are read back from SK_FrmCusparty's grids and check box
    ''' after each JK_LoadCusparty call.
    ''' </summary>
    Public Sub ar_ProductBatchAnalysisReport_200320_g(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any statement that raises an error is skipped and the next one runs, so a failing query
        ' or a missing cell leaves its value unset instead of stopping the report.
        On Error Resume Next
        Dim MsgTitle

        ' One connection serves both selection dialogs and the report query. Each Exit Sub path
        ' closes it first, as does the normal end.
        Dim cn As New OleDbConnection
        cn.ConnectionString = constring
        cn.Open()

        Dim iType As Integer
        Dim CompanyCount As Integer
        ' Collects "row:column:code" strings that the styling loop after binding turns into fonts
        ' and colours for single cells.
        Dim aTStartEndReCntCol As New ArrayList

        ' tProd first holds the option list for the invoice type dialog and is later reused for
        ' the batch query text.
        Dim tProd, tsubHead, tHead, tAssets As String

        ' The order PURCHASE,TRANSFERIN fixes which option lands in grid row 0 and which in row 1,
        ' and the InvType mapping below depends on it.
        tProd = "|SL|PURCHASE,TRANSFERIN"


        Dim sqlstring As String

        ' variab gathers the quoted product codes and variab2 the quoted batch numbers. Both are
        ' pasted straight into IN clauses of the SQL below.
        Dim variab As String = ""
        Dim variab2 As String
        Dim sOk As Integer

        sqlstring = "SELECT PNAME,pno1 from product order by pname"
        MsgTitle = "Select Invoice Type Report"
        ' sOk is not checked. The outcome is read from SK_FrmCusparty afterwards: JK_Close, the
        ' invoice type ticks in DataGridView1, the product ticks in DataGridView2 and Check1.
        sOk = JK_LoadCusparty(tProd, 1, "", "3000", "1", 1, cn, 1, "", "Selection of Batch", sqlstring, 0, "SELECT PRODUCT,CODE", "4000,1000", "1,1", 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", MsgTitle)
        ' When JK_Close is True the method returns before dtMain is built or the form is shown.
        If SK_FrmCusparty.JK_Close = True Then
            cn.Close()
            Exit Sub
        End If

        ' Row 0 of DataGridView1 is PURCHASE and row 1 is TRANSFERIN, in the order given in tProd.
        ' Only purchase gives 1, only transfer in gives 2, and both or neither give 3, the union
        ' of the two.
        Dim InvType As Integer = 0
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value Then
                InvType = 3
            Else
                InvType = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value Then
                InvType = 2
            Else
                InvType = 3
            End If
        End If
        ' iType turns 1 once any product is ticked, which decides whether the fallback below adds
        ' every product instead. With three listed products and only the second ticked, variab
        ' ends up holding just that one code.
        iType = 0
        ' Cells(2) holds the code. Single quotes are doubled before each value is quoted, giving a
        ' list such as 'A','B' for the IN clause.
        For i As Integer = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                ' The first ticked value starts the list and every later one is joined with a
                ' comma, so no leading or trailing comma reaches the IN clause.
                If variab = "" Then
                    variab = "'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value & "", "'", "''") & "'"
                Else
                    variab = variab & "," & "'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value & "", "'", "''") & "'"
                End If
                iType = 1
            End If
        Next
        ' When no product is ticked, every listed product goes into the list.
        If iType = 0 Then
            For i As Integer = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If variab = "" Then
                    variab = "'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value & "", "'", "''") & "'"
                Else
                    variab = variab & "," & "'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value & "", "'", "''") & "'"
                End If
            Next
        End If


        ' variab2 stays empty unless Check1 is ticked, and an empty list later means no batch
        ' filter.
        variab2 = ""
        If SK_FrmCusparty.Check1.Checked = True Then
            ' The batch list offered next is limited to batches in Stock that belong to the
            ' products chosen above.
            tProd = "Select Distinct Stock.Batchno As Batchno From Stock INNER JOIN Product On Stock.Pno1 = Product.Pno1 Where Val(Product.Pno1) In (" & variab & ") "
            tsubHead = "SELECT TYPE"
            tHead = "2000"
            tAssets = "1"
            MsgTitle = "HQtr Wise Batch Wise Selection"
            ' The batch choices are read back from DataGridView1 of the same selection form.
            ' InvType has already been taken from that grid before this call.
            sOk = JK_LoadCusparty(tProd, 0, "SELECT BATCH", "3000", "1", 1, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", MsgTitle)
            ' Closing the batch selection likewise ends the method with nothing shown.
            If SK_FrmCusparty.JK_Close = True Then
                cn.Close()
                Exit Sub
            End If
            ' Only ticked rows add their Cells(1) batch value to variab2.
            For i As Integer = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                    If variab2 = "" Then
                        variab2 = "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                    Else
                        variab2 = variab2 & "," & "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                    End If
                End If
                iType = 1
            Next

            If iType = 0 Then
                For i As Integer = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                    If variab2 = "" Then
                        variab2 = "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                    Else
                        variab2 = variab2 & "," & "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                    End If
                Next
            End If
            iType = 0

        End If

        ' The new table is reached only through myform.dg.DataSource. dtMain is passed ByVal, so
        ' assigning it here does not change the caller's variable.
        dtMain = Nothing : dtMain = New DataTable
        ' These ten columns are indexes 0 to 9. The width and alignment settings below use the
        ' same indexes.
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
        ' The caption shows the two dates as dd/MM/yy.
        myform.lblGSTR.text = "Product Analysis Report From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
        myform.text = "Product Analysis Report"
        ' The form is shown before the query runs, and the progress bar is drawn over it.
        myform.show()

        JK_ShowProgressbar("Product Analysis Report", "Preparing...", myform, 0, 0, "")


        ' tmpPrevProduct holds the last product name written as a heading. It starts empty, so the
        ' first row with a non-empty product name always opens one.
        Dim tmpPrevProduct As String = ""
        Dim tmpProduct As String = ""
        Dim tmpProdCnt As Integer = 0
        Dim mSubQuery1 As String = ""
        Dim mSubQuery2 As String = ""
        Dim mSubQuery3 As String = ""
        Dim mSubQuery As String = ""

        ' An empty batch list means no batch filter, so every batch of the chosen products is
        ' reported.
        If LTrim(RTrim(variab2)) = "" Then
            ' The Type column joins product name, batch, entry date as yyyymmdd, voucher type and
            ' serial into one text key, so sorting it as text keeps date order inside each product
            ' and batch.
            mSubQuery1 = "SELECT product.pname As Product, purchasedetail.batchno As Batchno,len(purchase.sno) As LSno, Purchase.Type +'-'+ purchase.sno As Sno, purchase.sdate As Sdate," & _
                         " purchase.invno As Invno, purchase.invdate As Invdate, party.pname As Party, purchasedetail.mrp As Mrp, purchasedetail.netrate As netrate," & _
                         " purchasedetail.discountper As disper, purchasedetail.scheme As Scheme,product.pname + purchasedetail.batchno + Format(purchase.sdate,'yyyymmdd')" & _
                         " + purchase.Type + purchase.sno As Type" & _
                         " FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno)" & _
                         " INNER JOIN product ON purchasedetail.pno1 = product.pno1)" & _
                         " LEFT JOIN party ON purchase.pcode = party.pcode Where Val(Product.Pno1) In (" & variab & ")"
            ' LEFT JOIN party keeps lines whose pcode matches no party. Party is then null, and
            ' its cell stays empty in the grid.
            mSubQuery2 = "SELECT product.pname As Product, TransferIndetail.batchno As Batchno,len(TransferIn.sno) As LSno, TransferIn.Type +'-'+ TransferIn.sno As Sno, TransferIn.sdate As Sdate, " & _
                         "TransferIn.invno As Invno, TransferIn.invdate As Invdate, party.pname As Party, TransferIndetail.mrp As Mrp, TransferIndetail.netrate As netrate, " & _
                         "TransferIndetail.discountper As disper,TransferIndetail.scheme As Scheme,product.pname + TransferIndetail.batchno + Format(TransferIn.sdate,'yyyymmdd') + " & _
                         "TransferIn.Type + TransferIn.sno As Type" & _
                         " FROM ((TransferIn INNER JOIN TransferIndetail ON TransferIn.sno = TransferIndetail.sno)" & _
                         " INNER JOIN product ON TransferIndetail.pno1 = product.pno1)" & _
                         " LEFT JOIN party ON TransferIn.pcode = party.pcode Where Val(Product.Pno1) In (" & variab & ")"
        Else
            ' Both branches list the same columns in the same order. The sort clauses and the
            ' column names read in the fill loop therefore work for either branch.
            mSubQuery1 = "SELECT product.pname As Product, purchasedetail.batchno As Batchno,len(purchase.sno) As LSno, Purchase.Type +'-'+purchase.sno As Sno, purchase.sdate As Sdate," & _
                         " purchase.invno As Invno, purchase.invdate As Invdate, party.pname As Party, purchasedetail.mrp As Mrp, purchasedetail.netrate As netrate," & _
                         " purchasedetail.discountper As disper, purchasedetail.scheme As Scheme,product.pname + purchasedetail.batchno + Format(purchase.sdate,'yyyymmdd')" & _
                         " + purchase.Type + purchase.sno As Type" & _
                         " FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno)" & _
                         " INNER JOIN product ON purchasedetail.pno1 = product.pno1)" & _
                         " LEFT JOIN party ON purchase.pcode = party.pcode Where Val(Product.Pno1) In (" & variab & ") And purchasedetail.batchno In (" & variab2 & ")"
            mSubQuery2 = "SELECT product.pname As Product, TransferIndetail.batchno As Batchno,len(TransferIn.sno) As LSno, TransferIn.Type +'-'+TransferIn.sno As Sno, TransferIn.sdate As Sdate, " & _
                         "TransferIn.invno As Invno, TransferIn.invdate As Invdate, party.pname As Party, TransferIndetail.mrp As Mrp, TransferIndetail.netrate As netrate, " & _
                         "TransferIndetail.discountper As disper, TransferIndetail.scheme As Scheme,product.pname + TransferIndetail.batchno + Format(TransferIn.sdate,'yyyymmdd') + " & _
                         "TransferIn.Type + TransferIn.sno As Type" & _
                         " FROM ((TransferIn INNER JOIN TransferIndetail ON TransferIn.sno = TransferIndetail.sno)" & _
                         " INNER JOIN product ON TransferIndetail.pno1 = product.pno1)" & _
                         " LEFT JOIN party ON TransferIn.pcode = party.pcode Where Val(Product.Pno1) In (" & variab & ") And TransferIndetail.batchno In (" & variab2 & ")"
        End If
        ' Each ? is an OleDb positional placeholder. Values are bound by order, not by name, so
        ' the date parameters below must be added in the order the placeholders appear.
        mSubQuery1 = mSubQuery1 & " And purchase.sdate Between ? And ?"
        mSubQuery2 = mSubQuery2 & " And TransferIn.sdate Between ? And ?"
        ' InvType 1 queries purchases only, 2 transfers in only, and 3 both, joined by UNION.
        If InvType = 1 Then
            ' Sorting by len(sno) before sno puts shorter serials first, so "9" comes before "10",
            ' where a plain text sort would place "10" first.
            mSubQuery = mSubQuery1 & " Order By product.pname,purchasedetail.batchno,Purchase.Sdate,len(purchase.sno),Purchase.Sno"
        Else
            If InvType = 2 Then
                mSubQuery = mSubQuery2 & " Order By product.pname,Transferindetail.batchno,Transferin.Sdate,len(Transferin.sno),Transferin.Sno"
            Else
                If InvType = 3 Then
                    ' In a UNION the Order By must use the output aliases, and both selects must
                    ' keep the same column order and types. UNION also drops rows that are
                    ' identical in every column.
                    mSubQuery = mSubQuery1 & " UNION " & mSubQuery2 & " Order By product,batchno,Sdate,LSno,Sno"
                End If
            End If
        End If

        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable
        da.SelectCommand = New OleDbCommand(mSubQuery, cn)
        ' cddt1 and cddt2 are bound as Date values, so the Between test compares dates rather than
        ' text and includes both ends.
        da.SelectCommand.Parameters.AddWithValue("?", cddt1)
        da.SelectCommand.Parameters.AddWithValue("?", cddt2)
        ' The UNION text has two pairs of placeholders, the purchase pair first and the transfer
        ' pair second. A second cddt1, cddt2 pair is therefore appended after the first.
        If InvType = 3 Then
            da.SelectCommand.Parameters.AddWithValue("?", cddt1)
            da.SelectCommand.Parameters.AddWithValue("?", cddt2)
        End If
        ' If the query fails, the error is skipped and dt stays empty, so the report then has no
        ' product rows.
        da.Fill(dt)

        Dim strSQL As String

        strSQL = "Select * From CompanyList"
        da.SelectCommand = New OleDbCommand(strSQL, cn)
        Dim rowcount As Integer = 0
        Dim row As DataRow

        ' The first grid row is left blank, ahead of the data.
        row = dtMain.NewRow
        dtMain.Rows.Add(row)
        rowcount = rowcount + 1

        Dim I1, J As Integer
        Dim strDB() As DataTable
        If CompanyCount > 0 Then
            ReDim strDB(I1)
            For I1 = LBound(strDB) To UBound(strDB)
                If JK_ReSetProgressbar("Product Analysis Report", "Preparing...", 0, 0, "", -1) = True Then
                    cn.Close()
                    Exit Sub
                End If
                If dt.Rows(I1)(0) = False Then
                    For J = 0 To dt.Rows.Count - 1
                        row = dtMain.NewRow
                        dtMain.Rows.Add(row)
                        If dt.Rows(J).Item("Batchno") = False Then
                            row.Item(0) = dt.Rows(J).Item("Batchno")
                        End If
                        If dt.Rows(J).Item("Sno") = False Then
                            row.Item(1) = dt.Rows(J).Item("Sno")
                        End If
                        If dt.Rows(J).Item("Sdate") = False Then
                            row.Item(2) = Format(dt.Rows(J).Item("Sdate"), "dd/MM/yy")
                        End If
                        If dt.Rows(J).Item("Invno") = False Then
                            row.Item(3) = dt.Rows(J).Item("Invno").ToString
                        End If
                        If dt.Rows(J).Item("Invdate") = False Then
                            row.Item(4) = Format(dt.Rows(J).Item("Invdate"), "dd/MM/yy")
                        End If
                        If dt.Rows(J).Item("Party") = False Then
                            row.Item(5) = dt.Rows(J).Item("Party")
                        End If
                        If dt.Rows(J).Item("Mrp") = False Then
                            row.Item(6) = Format(dt.Rows(J).Item("Mrp"), "########0.00")
                        End If
                        If dt.Rows(J).Item("Netrate") = False Then
                            row.Item(7) = Format(dt.Rows(J).Item("netrate"), "########0.00")
                        End If
                        If dt.Rows(J).Item("disper") = False Then
                            row.Item(8) = Format(dt.Rows(J).Item("disper").ToString, "")
                        End If

                        If dt.Rows(J).Item("Scheme") = False Then
                            row.Item(9) = dt.Rows(J).Item("Scheme")
                        End If
                        If dt.Rows(J).Item("Product") = False Then
                            row.Item(10) = dt.Rows(J).Item("Product")
                        End If
                        If dt.Rows(J).Item("Type") = False Then
                            row.Item(11) = dt.Rows(J).Item("Type")
                        End If

                        rowcount = rowcount + 1
                    Next
                End If
            Next I1
        End If

        Dim nrows As Integer
        nrows = dt.Rows.Count
        If nrows > 0 Then

            ' A null field leaves its cell empty. Dates print as dd/MM/yy and amounts with two
            ' decimals, so 12.5 becomes "12.50". disper is copied without formatting.
            For J = 0 To dt.Rows.Count - 1
                ' Rows arrive sorted by product name first, so each product gets a single heading
                ' row. The heading is added by passing its name as the only value, which fills
                ' column 0. For results A/b1, A/b2, B/b1 the table gets heading A, two detail
                ' rows, heading B and one detail row.
                If dt.Rows(J).Item("Product") & "" <> tmpPrevProduct Then
                    tmpPrevProduct = dt.Rows(J).Item("Product") & ""
                    dtMain.Rows.Add(tmpPrevProduct)
                End If
                ' The new row is added to dtMain before its fields are filled. The values set
                ' afterwards still land in the table because this row object is the one that was
                ' added.
                row = dtMain.NewRow
                dtMain.Rows.Add(row)
                ' Column 0 of a detail row holds the batch number, while the heading row above it
                ' holds the product name. Both kinds share the "PRODUCT NAME/BATCH NO" column.
                If Not IsDBNull(dt.Rows(J).Item("Batchno")) Then
                    row.Item(0) = dt.Rows(J).Item("Batchno")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Sno")) Then
                    row.Item(1) = dt.Rows(J).Item("Sno")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Sdate")) Then
                    row.Item(2) = Format(dt.Rows(J).Item("Sdate"), "dd/MM/yy")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Invno")) Then
                    row.Item(3) = dt.Rows(J).Item("Invno")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Invdate")) Then
                    row.Item(4) = Format(dt.Rows(J).Item("Invdate"), "dd/MM/yy")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Party")) Then
                    row.Item(5) = dt.Rows(J).Item("Party")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Mrp")) Then
                    row.Item(6) = Format(dt.Rows(J).Item("Mrp"), "########0.00")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Netrate")) Then
                    row.Item(7) = Format(dt.Rows(J).Item("Netrate"), "########0.00")
                End If

                If Not IsDBNull(dt.Rows(J).Item("disper")) Then
                    row.Item(8) = dt.Rows(J).Item("disper")
                End If
                If Not IsDBNull(dt.Rows(J).Item("Scheme")) Then
                    row.Item(9) = dt.Rows(J).Item("Scheme")
                End If
                rowcount = rowcount + 1
            Next

        End If
        dt.Dispose()

        Dim K As Integer
        If tmpProdCnt > 0 Then
            For K = LBound(dt.Rows(0)(0)) To UBound(dt.Rows(0)(0))
                dt.Dispose()
                cn.Dispose()
            Next K
        End If
        K = SK_FrmCusparty.DataGridView1.Rows.Count - 1
        For i As Integer = 2 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
            If Not CBool(LTrim(RTrim(SK_FrmCusparty.DataGridView1.Rows(i).Cells(11).Value))) Then
                tmpProduct = SK_FrmCusparty.DataGridView1.Rows(i).Cells(10).Value
                If tmpProduct <> tmpPrevProduct Then
                    If tmpProdCnt > 0 Then
                        K = K + 1
                    End If
                    K = K + 1
                    tmpProdCnt = 0
                End If
                tmpPrevProduct = SK_FrmCusparty.DataGridView1.Rows(i).Cells(10).Value
                tmpProdCnt = tmpProdCnt + 1
            End If
        Next i
        tmpProdCnt = 0
        Dim J2 As Integer = 2
        K = K
        tmpProduct = ""
        tmpPrevProduct = ""
        For i As Integer = 2 To K
            If Not CBool(LTrim(RTrim(SK_FrmCusparty.DataGridView1.Rows(i).Cells(11).Value))) Or SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = "20" Then
                tmpProduct = SK_FrmCusparty.DataGridView1.Rows(i).Cells(10).Value
                J2 = i

                SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = 20

                If tmpProduct <> tmpPrevProduct Then
                    If tmpProdCnt > 0 Then
                        row = dtMain.NewRow
                        dtMain.Rows.Add(row)
                        ' Each entry recorded here points at column 2 of the blank row just added,
                        ' with code I. The styling loop after binding gives that cell an italic
                        ' font.
                        aTStartEndReCntCol.Add((dtMain.Rows.Count - 1).ToString & ":2:I")
                        rowcount = rowcount + 1
                        J2 = J2 + 1
                    End If

                End If
                tmpProdCnt = tmpProdCnt + 1
            End If
        Next i
        ' Setting DataSource to Nothing before dtMain makes the grid drop the old binding and
        ' generate its columns from dtMain. The widths that follow are in pixels and apply to
        ' those generated columns.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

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



        ' The text columns, 0 to 5 and 9, are left aligned.
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' Amount columns are right aligned so the decimals line up, and their headers are aligned
        ' the same way below.
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' Column 8 holds the unformatted discount value but is still aligned right with the
        ' amounts.
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


        myform.dg.Columns(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight


        Dim tRow1 As Integer, tRow2 As Integer
        Dim iStyle As Font

        For i As Integer = 0 To aTStartEndReCntCol.Count - 1
            Dim aInfo As String() = aTStartEndReCntCol(i).ToString.Split(":")
            ' Val turns non-numeric text into 0, so a malformed entry would style row 0 or column
            ' 0.
            tRow1 = Val(aInfo(0))
            tRow2 = Val(aInfo(1))
            If aInfo(2) = "BY" Then
                iStyle = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(tRow1).Cells(tRow2).Style.font = iStyle
                myform.dg.Rows(tRow1).Cells(tRow2).Style.backcolor = Color.Yellow
            Else
                If aInfo(2) = "B" Then
                    iStyle = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(tRow1).Cells(tRow2).Style.font = iStyle
                Else
                    If aInfo(2) = "Y" Then
                        myform.dg.Rows(tRow1).Cells(tRow2).Style.backcolor = Color.Yellow
                    Else
                        If aInfo(2) = "I" Then
                            iStyle = New Font("Tahoma", 8, FontStyle.Italic)
                            myform.dg.Rows(tRow1).Cells(tRow2).Style.font = iStyle
                        End If
                    End If
                End If
            End If
        Next i

        ' This trailing row is added after binding. Because the grid is bound to dtMain, it still
        ' appears as a blank last line.
        row = dtMain.NewRow
        dtMain.Rows.Add(row)

        dt.Dispose()
        cn.Close()

        ' The selection form stays open until this point because its grids are still read above.
        ' Closing it earlier would empty those reads.
        SK_FrmCusparty.Close()
        ' The progress bar opened before the query is closed only here, after the grid is filled.
        JK_CloseProgressbar()

    End Sub




End Class
