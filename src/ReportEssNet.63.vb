' Builds a purchase margin comparison grid for a date range. A picker form first collects which
' invoice types, bill numbers or supplier names to include. One query then pulls the matching
' purchase and transfer-in lines, and a second pulls a pool of purchase lines to compare against.
' Each line gets its net amount and its margin against MRP. Up to two other suppliers that sold
' the same product at the same MRP are shown beside it, with their rates and what this quantity
' would have cost from them. Bill, supplier and grand totals are inserted while the rows are
' walked, and the cells to bold or colour are recorded as they are written and styled after the
' table is bound to the form's grid.
Partial Public Class ReportEssNet

    ''' <summary>
    ''' myform is late-bound and must expose lblGSTR, dg, text and show. P_Dt1 and P_Dt2 are pasted
    ''' into the SQL between # delimiters, so callers pass them in a form the provider reads as
    ''' dates. cddt1 and cddt2 are used only for the caption. dtMain is replaced inside with a
    ''' freshly built table, and the form's grid is bound to that new table.
    ''' </summary>
    Public Sub ar_SupplierProductWisePurchase_G150221(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any statement that throws is skipped and the next one runs. A failed query, a null field
        ' compared as text or a missing column index leaves a value unset instead of stopping the
        ' report, so mistakes here show up as blank or missing cells rather than as errors.
        On Error Resume Next
        Dim vProgCode As Object
        ' The single connection is handed to the picker three times and then used by both
        ' adapters. Each exit path shown closes it before leaving.
        Dim Cn1 As New OleDb.OleDbConnection
        Cn1.ConnectionString = constring
        Cn1.Open()
        Dim DtG1 As New DataTable
        Dim AdpG2 As New OleDb.OleDbDataAdapter
        Dim DtG2 As New DataTable
        Dim Dr As DataRow
        Dim AdpG1 As New OleDb.OleDbDataAdapter
        Dim vTemp, vTempParty, vTempSno As String
        Dim vColHead, vColName, vTitle As String
        Dim vSno, vInvno, vTyp As String
        Dim vParty2, vParty1, vParty3 As String
        Dim vqry2, vColHead1, vColName1, vTitle1, vPreSno, vPreSnoWidth, vSnoWidth As String
        Dim vRecCnt, vReportType As Integer
        Dim vqry1 As String = ""
        Dim vPreBasis As String = ""
        Dim vPreName As String = ""
        Dim vColCap As String = ""
        Dim vColWidth As String = ""
        Dim vSnoQry1, vSnoQry2, vNullQry As String
        Dim vPrevSno As String = ""
        Dim vPname, vPno1, vSplCode, vPname1, vPurQry, vTinQry, vcons, vcons1, vInv3, vDate1, vDate2, Vinv1, vinv2, vSpName, vPrevParty As String
        Dim vReportTyp, vB, vBillCnt, vPartyCnt, vBMarginper, j, vMarginper1 As Integer
        Dim vBNetAmt, vBMarginAmt, vBNetAmt1, vBMarginAmt1, vBNetAmt2, vBMarginAmt2, vBNetAmt3, vBMarginAmt3 As Double
        Dim vAmountTotal, vMarginAmt, vNetAmt1, vMarginAmt1, vNetAmt2, vMarginAmt2, vNetAmt3, vMarginAmt3 As Double
        Dim vGtotal, vBMrp, vRowMarginAmt, vGMarginAmt, vMrp, vNetRate, vamt1, vamt2, vamt3, vMarginDiff As Double
        Dim vGNetAmt1, vGNetAmt2, vGNetAmt3, vGMarginAmt1, vGMarginAmt2, vGMarginAmt3 As Double
        Dim vstyle As Drawing.Font
        Dim vTempRows As New ArrayList
        Dim P_Form As Object = myform
        Dim I, J1 As Integer

        ' Option list for the picker's first grid. The selection logic below reads exactly two
        ' rows from that grid, so this list keeps two entries.
        vPreBasis = "|SL|" & "PURCHASE" & "," & "TRANSFERIN"
        vPreName = "SELECT TYPE"
        vColCap = "2000"
        vColWidth = "1"

        vqry1 = "Select 'PUR-' As Type,Purchase.Sno As Sno,Purchase.Invno As Invno,Purchase.Sdate As Sdate,len(Purchase.Sno) As LSno From Purchase Where Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#"
        vqry2 = "Select 'TIN-' As Type,Transferin.Sno As Sno,Transferin.Invno As Invno,Transferin.Sdate As Sdate,len(Transferin.Sno) As LSno From Transferin Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#"

        ' Ordering by LSno before Sno sorts the text bill numbers by length first, so
        ' numeric-looking numbers come out in numeric order, for example "9" before "10".
        vTemp = vqry1 + " UNION " + vqry2 + " Order By LSno,Sno"
        vColHead = "PURTYPE,PURSNO,PURINVNO,SDATE,LSNO"
        vColName = "100,100,100,100,100"
        vTitle = "1,1,1,1,1"

        If vRecCnt > 0 Then
            For I = 0 To DtG1.Rows.Count - 1

                If DtG1.Rows(I)("sno") <> "" Then
                    vSno = DtG1.Rows(I)("Sno")
                Else
                    vSno = ""
                End If
                If DtG1.Rows(I)("Invno") <> "" Then
                    vInvno = DtG1.Rows(I)("Invno")
                Else
                    vInvno = ""
                End If

                If DtG1.Rows(I)("Type") = 1 Then vTyp = "PUR-"
                If DtG1.Rows(I)("Type") = 2 Then vTyp = "TIN-"
                J1 = J1 + 1
            Next I
        End If
        DtG1.Dispose()

        ' Supplier list for the picker: distinct supplier names with a purchase or a transfer-in
        ' in the range. UNION also drops a name that appears in both tables.
        vTempParty = "Select Distinct Party.Pname As Party From Purchase INNER JOIN Party On Purchase.Pcode = Party.Pcode Where Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" + " UNION " + "Select Distinct Party.Pname As Party From Transferin INNER JOIN Party On Transferin.Pcode = Party.Pcode Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#"
        vColHead1 = "PARTY"
        vColName1 = "200"
        vTitle1 = "1"

        ' Bill-number list for the picker, drawn from both tables over the same date range. UNION
        ' keeps one copy of a number found in both, and the sort is textual.
        vSnoQry1 = "Select Purchase.Sno As Sno From Purchase Where Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#"
        vSnoQry2 = "Select Transferin.Sno As Sno From Transferin Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#"
        vTempSno = vSnoQry1 + " UNION " + vSnoQry2 + " order by sno "
        vPreSno = "SNO"
        vPreSnoWidth = "100"
        vSnoWidth = "1"
        vProgCode = "Invoice Type Selection"
        ' Opens the picker with the type list, the bill-number query and the supplier query, each
        ' with its header, width and title settings, all on Cn1. The selections are read back
        ' afterwards from mdlCommon.SK_FrmCusparty, which stays open until the end of this method.
        JK_ModCusparty.JK_LoadCusparty(vPreBasis, 1, vPreName, vColCap, vColWidth, 1, Cn1, 0, "", "", vTempSno, 0, vPreSno, vPreSnoWidth, vSnoWidth, 1, Cn1, vTempParty, 0, vColHead1, vColName1, vTitle1, 1, Cn1, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", vProgCode)
        ' When the picker sets JK_Close, nothing is built or shown; only the connection is closed.
        If mdlCommon.SK_FrmCusparty.JK_Close = True Then
            Cn1.Close()
            Exit Sub
        End If
        ' The twelve fixed columns 0–11 hold bill, line, amount and margin data. Comparison
        ' columns from 12 onward are appended on demand inside the row loop, so the final column
        ' count depends on the data. Every value is stored as a formatted string, and totals read
        ' it back with Val.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New System.Data.DataColumn("SNO", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("S DATE", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("MRP", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("FREE", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("P.RATE", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("NET RATE", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("NET AMT", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("MARGIN %", GetType(String)))
        dtMain.Columns.Add(New System.Data.DataColumn("MARGIN AMT", GetType(String)))
        ' With no rows in the type grid there is nothing to read, so the method leaves before
        ' showing the form.
        If mdlCommon.SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            Cn1.Close()
            Exit Sub
        End If
        ' Ticks in rows 0 and 1 of the type grid choose the report type. Only row 0 gives 1, which
        ' uses the purchase query alone. Only row 1 gives 2, the transfer-in query alone. Both
        ' ticked or neither ticked gives 3, which combines both.
        If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                vReportType = 3
            Else
                vReportType = 1
            End If
        Else
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                vReportType = 2
            Else
                vReportType = 3
            End If
        End If
        vParty2 = ""
        vParty1 = ""
        ' Starts at row 1, so row 0 of DataGridView2 is never read. A tick is in column 0 and the
        ' type text in column 3, while the bill number comes from the same row index of
        ' DataGridView4, so both grids must list their rows in the same order. Quotes are doubled
        ' so each number sits inside an SQL In list; ticking PUR bills 12 and 15 gives '12','15'.
        For I = 1 To mdlCommon.SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If mdlCommon.SK_FrmCusparty.DataGridView2.Rows(I).Cells(0).Value = True Then
                vTyp = mdlCommon.SK_FrmCusparty.DataGridView2.Rows(I).Cells(3).Value
                If vTyp = "PUR" Then
                    If vParty1 = "" Then
                        vParty1 = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView4.Rows(I).Cells(0).Value & "", "'", "''") & "'"
                    Else
                        vParty1 = vParty1 & "," & "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView4.Rows(I).Cells(0).Value & "", "'", "''") & "'"
                    End If
                Else
                    If vTyp = "TIN" Then
                        If vParty2 = "" Then
                            vParty2 = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView4.Rows(I).Cells(0).Value & "", "'", "''") & "'"
                        Else
                            vParty2 = vParty2 & "," & "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView4.Rows(I).Cells(0).Value & "", "'", "''") & "'"
                        End If
                    End If
                End If
            End If
        Next I
        vParty3 = ""
        ' Supplier names come from column 1 of ticked rows in DataGridView3. A name containing an
        ' apostrophe takes the empty Then branch and is left out of the list entirely instead of
        ' being escaped.
        For I = 0 To mdlCommon.SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If mdlCommon.SK_FrmCusparty.DataGridView3.Rows(I).Cells(0).Value = True Then
                If InStr(mdlCommon.SK_FrmCusparty.DataGridView3.Rows(I).Cells(1).Value, "'") <> 0 Then
                Else
                    If vParty3 = "" Then
                        vParty3 = "'" & mdlCommon.SK_FrmCusparty.DataGridView3.Rows(I).Cells(1).Value & "'"
                    Else
                        vParty3 = vParty3 & "," & "'" & mdlCommon.SK_FrmCusparty.DataGridView3.Rows(I).Cells(1).Value & "'"
                    End If
                End If
            End If
        Next I
        ' The caption shows the Date parameters as dd/MM/yy, while the queries use the P_Dt
        ' strings.
        myform.lblGSTR.text = "Purchase Margin Comparison" & " From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
        myform.text = "Purchase Margin Comparison"
        myform.show()
        ' The progress bar is raised before the queries run, so it covers both fills and the row
        ' loop.
        JK_ShowProgressbar("Supplier Wise Margin Report", "Preparing...", myform, 0, 0, "")
        ' When this returns True, control jumps to the end label. Nothing after it runs, including
        ' the grid binding and the highlight pass, so the close calls are made before the jump.
        If JK_ReSetProgressbar("Supplier Wise Margin Report", "Preparing...", 0, 0, "", -1) = True Then
            Cn1.Close()
            mdlCommon.SK_FrmCusparty.Close()
            Call JK_CloseProgressbar()
            GoTo outlable
        End If
        ' Three modes, checked in order: ticked PUR bill numbers, then ticked supplier names, then
        ' every line in the range. This first branch is entered only when vParty1 has content, and
        ' the ticked TIN numbers in vParty2 are consulted only inside it. vReportTyp marks which
        ' mode was taken for the query assembly below.
        If LTrim(RTrim(vParty1)) <> vbNullString Then
            ' Has the same columns as the detail queries, so it can be the UNION partner when only
            ' one invoice type is wanted. It adds purchase lines whose supplier code has the
            ' numeric value zero. Its Sno is built from purchase.type rather than a literal
            ' prefix.
            vNullQry = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where val(Purchase.Pcode) = (0) "
            ' One row per purchase line: supplier, bill number prefixed "PUR-", date, product,
            ' packing as "pack1 X pack2", MRP, quantities and rates. It is limited to the ticked
            ' bill numbers and the date range, and lines with a null supplier code or product
            ' number are left out.
            vPurQry = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where Purchase.Sno In (" + vParty1 + ")" & " And Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
            ' Transfer-in counterpart of the purchase query, with bills prefixed "TIN-" and
            ' limited to the ticked TIN numbers.
            vTinQry = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 " & _
                    "Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Transferin.Sno In (" + vParty2 + ")" & " And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
            ' The comparison pool's date limits are reformatted month-first as MM/dd/yy, while the
            ' detail queries use P_Dt1 and P_Dt2 as passed.
            vDate1 = Format(CDate(P_Dt1), "MM/dd/yy")
            vDate2 = Format(CDate(P_Dt2), "MM/dd/yy")
            ' Pool queries list supplier, code, product, MRP, net rate and per-unit Margin, which
            ' is MRP minus net rate. vcons1 covers every purchase line in the range whatever was
            ' ticked, so comparisons can draw on suppliers outside the selection.
            vcons = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
            vcons1 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vInv3 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vReportTyp = 5
        ElseIf LTrim(RTrim(vParty3)) <> vbNullString Then
            ' Supplier-name mode: the same query shapes, with the detail rows filtered by
            ' Party.Pname In the ticked names.
            vNullQry = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where val(Purchase.Pcode) = (0) "
            vPurQry = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where Party.Pname In (" + vParty3 + ")" & " And Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
            vTinQry = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 " & _
                    "Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Party.Pname In (" + vParty3 + ")" & " And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
            vDate1 = Format(CDate(P_Dt1), "MM/dd/yy")
            vDate2 = Format(CDate(P_Dt2), "MM/dd/yy")
            vcons = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
            vcons1 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vInv3 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vReportTyp = 0
        Else
            ' No bill or name ticked: the detail queries take every line in the date range.
            vNullQry = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where val(Purchase.Pcode) = (0) "
            vPurQry = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 " & _
                    "Where Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
            vTinQry = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 " & _
                    "Where Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "#" & " And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
            vDate1 = Format(CDate(P_Dt1), "MM/dd/yy")
            vDate2 = Format(CDate(P_Dt2), "MM/dd/yy")
            vcons = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
            vcons1 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vInv3 = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" + vDate1 + "# And #" + vDate2 + "#"
            vReportTyp = 0
        End If
        ' Cleared so that a mode matching none of the branches below leaves no query text; DtG1
        ' then gets no rows and only the blank rows are shown.
        Vinv1 = ""
        vinv2 = ""
        ' In bill-number mode the invoice types come from which bill lists have content, not from
        ' the type grid. The pool is always vcons UNION vcons1, ordered by per-unit margin from
        ' highest to lowest.
        If vReportTyp = 5 Then
            If LTrim(RTrim(vParty1)) <> vbNullString And LTrim(RTrim(vParty2)) = vbNullString Then
                Vinv1 = vNullQry & " UNION " & vPurQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            ElseIf LTrim(RTrim(vParty1)) = vbNullString And LTrim(RTrim(vParty2)) <> vbNullString Then
                Vinv1 = vNullQry & " UNION " & vTinQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            ElseIf LTrim(RTrim(vParty1)) <> vbNullString And LTrim(RTrim(vParty2)) <> vbNullString Then
                Vinv1 = vPurQry & " UNION " & vTinQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            End If
        Else
            ' In the other two modes the type grid's choice decides which detail queries are
            ' combined.
            If vReportType = 1 Then
                Vinv1 = vNullQry & " UNION " & vPurQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            ElseIf vReportType = 2 Then
                Vinv1 = vNullQry & " UNION " & vTinQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            ElseIf vReportType = 3 Then
                Vinv1 = vPurQry & " UNION " & vTinQry & " Order By Party,Sdate,Sno"
                vinv2 = vcons & " UNION " & vcons1 & " Order By Margin DESC"
            End If

        End If
        ' Detail lines are ordered by supplier, date and bill, which the loop relies on to find
        ' group boundaries by comparing each row with the previous one.
        AdpG1.SelectCommand = New OleDb.OleDbCommand(Vinv1, Cn1)
        AdpG1.Fill(DtG1)
        vRecCnt = DtG1.Rows.Count
        ' The comparison pool is loaded once and searched in memory for each line through
        ' DtG2.Select.
        AdpG2.SelectCommand = New OleDb.OleDbCommand(vinv2, Cn1)
        AdpG2.Fill(DtG2)
        ' Two blank rows start the table. The second stays in Dr, and the first supplier's name is
        ' written into it because no new row is added while vBillCnt is still zero.
        Dr = dtMain.NewRow()
        dtMain.Rows.Add(Dr)
        Dr = dtMain.NewRow()
        dtMain.Rows.Add(Dr)
        ' Totals for a finished bill or supplier are written only when the next group begins, and
        ' once more after the loop for the last groups. Each bold or coloured cell is recorded in
        ' vTempRows as "row:column:flag" using the row index just added.
        If vRecCnt > 0 Then
            For I = 0 To DtG1.Rows.Count - 1
                vSpName = DtG1.Rows(I)("Party")
                ' vPrevParty starts empty, so the first row opens a supplier heading unless its
                ' name is blank. On a supplier change the previous supplier's last bill total and
                ' supplier total are written before the new heading.
                If vSpName <> vPrevParty Then
                    ' vB counts lines in the current bill, so a bill total row appears only for
                    ' bills with two or more lines. Comparison totals in columns 13, 14, 16, 17,
                    ' 19 and 20 are written only when positive.
                    If vB > 1 Then
                        Dr = dtMain.NewRow()
                        dtMain.Rows.Add(Dr)
                        Dr.Item(0) = "BILL TOTAL"
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":0:B")
                        Dr.Item(9) = Format(Val(vBNetAmt), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":9:B")

                        Dr.Item(11) = Format(Val(vBMarginAmt), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":11:B")
                        If Val(vBNetAmt1) > 0 Then
                            Dr.Item(13) = Format(Val(vBNetAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":13:B")
                        End If
                        If Val(vBMarginAmt1) > 0 Then
                            Dr.Item(14) = Format(Val(vBMarginAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":14:B")
                        End If
                        If Val(vBNetAmt2) > 0 Then
                            Dr.Item(16) = Format(Val(vBNetAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":16:B")
                        End If
                        If Val(vBMarginAmt2) > 0 Then
                            Dr.Item(17) = Format(Val(vBMarginAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":17:B")
                        End If
                        If Val(vBNetAmt3) > 0 Then
                            Dr.Item(19) = Format(Val(vBNetAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":19:B")
                        End If
                        If Val(vBMarginAmt3) > 0 Then
                            Dr.Item(20) = Format(Val(vBMarginAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":20:B")
                        End If
                    End If
                    ' vBillCnt counts bills for the current supplier, so the supplier TOTAL row
                    ' appears only when it had more than one bill.
                    If vBillCnt > 1 Then
                        Dr = dtMain.NewRow()
                        dtMain.Rows.Add(Dr)
                        Dr.Item(0) = "TOTAL"
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":0:B")
                        Dr.Item(9) = Format(Val(vAmountTotal), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":9:B")

                        Dr.Item(11) = Format(Val(vMarginAmt), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":11:B")
                        If Val(vNetAmt1) > 0 Then
                            Dr.Item(13) = Format(Val(vNetAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":13:B")
                        End If
                        If Val(vMarginAmt1) > 0 Then
                            Dr.Item(14) = Format(Val(vMarginAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":14:B")
                        End If
                        If Val(vNetAmt2) > 0 Then
                            Dr.Item(16) = Format(Val(vNetAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":16:B")
                        End If
                        If Val(vMarginAmt2) > 0 Then
                            Dr.Item(17) = Format(Val(vMarginAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":17:B")
                        End If
                        If Val(vNetAmt3) > 0 Then
                            Dr.Item(19) = Format(Val(vNetAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":19:B")
                        End If
                        If Val(vMarginAmt3) > 0 Then
                            Dr.Item(20) = Format(Val(vMarginAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":20:B")
                        End If
                    End If

                    ' Every supplier after the first gets a fresh heading row; for the first,
                    ' vBillCnt is zero and the blank row from the start is reused.
                    If vBillCnt > 0 Then
                        Dr = dtMain.NewRow()
                        dtMain.Rows.Add(Dr)
                    End If
                    Dr.Item(0) = DtG1.Rows(I)("Party")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":0:Y")
                    ' Clearing vPrevSno makes the first row of the new supplier start a new bill
                    ' even when its number equals the last one seen.
                    vSno = ""
                    vPrevSno = ""
                    vBillCnt = 0
                    vAmountTotal = 0
                    vMarginAmt = 0
                    ' vPartyCnt decides after the loop whether a grand total is added.
                    vPartyCnt = vPartyCnt + 1
                    vMarginAmt1 = 0
                    vMarginAmt2 = 0
                    vMarginAmt3 = 0
                    vNetAmt1 = 0
                    vNetAmt2 = 0
                    vNetAmt3 = 0
                    vB = 0
                    vBNetAmt = 0
                    vBMarginAmt = 0
                    vBMarginAmt1 = 0
                    vBMarginAmt2 = 0
                    vBMarginAmt3 = 0
                    vBNetAmt1 = 0
                    vBNetAmt2 = 0
                    vBNetAmt3 = 0
                End If
                vPrevParty = DtG1.Rows(I)("Party")
                vSno = DtG1.Rows(I)("Sno")
                ' Bill numbers carry the "PUR-" or "TIN-" prefix, so equal numbers from the two
                ' tables still count as separate bills. A bill change writes the pending bill
                ' total, then a row holding the bill number, the date and this first line.
                If vSno <> vPrevSno Then
                    If vB > 1 Then
                        Dr = dtMain.NewRow()
                        dtMain.Rows.Add(Dr)
                        Dr.Item(0) = "BILL TOTAL"
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":0:B")
                        Dr.Item(9) = Format(Val(vBNetAmt), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":9:B")

                        Dr.Item(11) = Format(Val(vBMarginAmt), "########0.00")
                        vTempRows.Add(dtMain.Rows.Count - 1 & ":11:B")
                        If Val(vBNetAmt1) > 0 Then
                            Dr.Item(13) = Format(Val(vBNetAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":13:B")
                        End If
                        If Val(vBMarginAmt1) > 0 Then
                            Dr.Item(14) = Format(Val(vBMarginAmt1), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":14:B")
                        End If
                        If Val(vBNetAmt2) > 0 Then
                            Dr.Item(16) = Format(Val(vBNetAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":16:B")
                        End If
                        If Val(vBMarginAmt2) > 0 Then
                            Dr.Item(17) = Format(Val(vBMarginAmt2), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":17:B")
                        End If
                        If Val(vBNetAmt3) > 0 Then
                            Dr.Item(19) = Format(Val(vBNetAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":19:B")
                        End If
                        If Val(vBMarginAmt3) > 0 Then
                            Dr.Item(20) = Format(Val(vBMarginAmt3), "########0.00")
                            vTempRows.Add(dtMain.Rows.Count - 1 & ":20:B")
                        End If
                    End If
                    Dr = dtMain.NewRow()
                    dtMain.Rows.Add(Dr)
                    Dr.Item(0) = DtG1.Rows(I)("Sno")
                    Dr.Item(1) = Format(DtG1.Rows(I)("Sdate"), "dd/MM/yy")
                    vBillCnt = vBillCnt + 1
                    vB = 0
                    vBNetAmt = 0
                    vBMarginAmt = 0
                    vBMarginAmt1 = 0
                    vBMarginAmt2 = 0
                    vBMarginAmt3 = 0
                    vBNetAmt1 = 0
                    vBNetAmt2 = 0
                    vBNetAmt3 = 0
                Else
                    ' Later lines of the same bill go on their own row with the bill number and
                    ' date cells left empty.
                    Dr = dtMain.NewRow()
                    dtMain.Rows.Add(Dr)
                End If
                vPrevSno = DtG1.Rows(I)("Sno")
                Dr.Item(2) = DtG1.Rows(I)("Product")
                Dr.Item(3) = DtG1.Rows(I)("Packing")
                ' MRP and rates show two to four decimals, and quantities one to four.
                Dr.Item(4) = Format(DtG1.Rows(I)("MRP"), "########0.00##")
                Dr.Item(5) = Format(DtG1.Rows(I)("Qty"), "########0.0###")
                Dr.Item(6) = Format(DtG1.Rows(I)("Free"), "########0.0###")
                Dr.Item(7) = Format(DtG1.Rows(I)("Prate"), "########0.00##")
                Dr.Item(8) = Format(DtG1.Rows(I)("Netrate"), "########0.00##")
                ' Net amount is quantity times net rate, read back from the formatted cells and
                ' kept to two decimals: 10 at 40.00 gives 400.00. That figure feeds the bill,
                ' supplier and grand net totals.
                Dr.Item(9) = Val(Dr.Item(5)) * Val(Dr.Item(8))
                Dr.Item(9) = Format(Val(Dr.Item(9)), "########0.00")
                vBNetAmt = Val(vBNetAmt) + Val(Dr.Item(9))
                vAmountTotal = Val(vAmountTotal) + Val(Dr.Item(9))
                vGtotal = Val(vGtotal) + Val(Dr.Item(9))
                ' MRP value for the line, rounded to two decimals through Format before being
                ' stored back in the Double.
                vBMrp = Val(Dr.Item(5)) * Val(Dr.Item(4))
                vBMrp = Format(Val(vBMrp), "########0.00")

                ' Margin is MRP value minus net amount, and the percentage is taken only when both
                ' are positive. For 10 at MRP 50 and net rate 40: 500 - 400 = 100, which is 20%. A
                ' loss keeps a negative amount with 0%. vBMarginper is an Integer, so 33.33% is
                ' stored as 33 and shown as 33.00.
                vRowMarginAmt = Val(vBMrp) - Val(Dr.Item(9))
                vBMarginper = 0
                If Val(vRowMarginAmt) > 0 Then
                    If Val(vBMrp) > 0 Then
                        vBMarginper = Val(vRowMarginAmt) / Val(vBMrp) * 100
                    End If
                End If
                Dr.Item(10) = Format(Val(vBMarginper), "########0.00")
                Dr.Item(11) = Format(Val(vRowMarginAmt), "########0.00")
                vBMarginAmt = Val(vBMarginAmt) + Val(Dr.Item(11))
                vMarginAmt = Val(vMarginAmt) + Val(Dr.Item(11))
                vGMarginAmt = Val(vGMarginAmt) + Val(Dr.Item(11))

                ' Product number and supplier code from this line drive the pool search below.
                vPno1 = DtG1.Rows(I)("Prodno")
                vSplCode = DtG1.Rows(I)("Splcode")
                ' j is the first column of the next comparison group. Each matched supplier fills
                ' three columns: j for the label, j+1 for net amount and j+2 for margin amount.
                j = 12
                vPname = ""
                ' This selects pool rows for the same product bought from a different supplier
                ' code. The values are compared as quoted strings. The rates used below come
                ' from the same matched row as the name being shown.
                Dim vMi() As DataRow = DtG2.Select("Pno1 = '" & vPno1 & "' And Pcode <> '" & vSplCode & "'")
                If vMi.Length > 0 Then
                    For J1 = 0 To vMi.Length - 1
                        vPname1 = vMi(J1)("Party")
                        ' The MRP test compares this line's MRP with the MRP of the matched row
                        ' whose party name is being read.
                        If vPname1 <> vSpName And Val(DtG1.Rows(I)("Mrp")) = Val(vMi(J1)("Mrp")) Then
                            ' InStr checks the name against the comma-joined list, so a supplier
                            ' already shown, or whose name is contained in one already listed, is
                            ' not added again.
                            If InStr(vPname, vPname1) = 0 Then
                                If vPname = "" Then
                                    vPname = vPname1
                                Else
                                    vPname = vPname & "," & vPname1
                                End If
                                ' The other supplier's MRP and net rate are applied to this line's
                                ' quantity. For 10 units at MRP 50.00 and net 38.00: net amount
                                ' 380.00, margin amount 120.00, margin 24%, again rounded to a
                                ' whole percent.
                                vMrp = Format(vMi(J1)("Mrp"), "########0.00##")
                                vNetRate = Format(vMi(J1)("Netrate"), "########0.00##")
                                vamt1 = Val(vMrp) * Val(Dr.Item(5))
                                vamt2 = Val(vNetRate) * Val(Dr.Item(5))
                                vamt3 = Val(vamt1) - Val(vamt2)
                                vMarginDiff = Val(vMrp) - Val(vNetRate)
                                vMarginper1 = 0
                                If Val(vMarginDiff) > 0 Then
                                    If Val(vMrp) > 0 Then
                                        vMarginper1 = Val(vMarginDiff) / Val(vMrp) * 100
                                    End If
                                End If
                                ' Count < j + 1 means column j does not exist yet, so the column
                                ' is created the first time any line reaches this slot.
                                If dtMain.Columns.Count < Val(j + 1) Then
                                    If j = 12 Then
                                        Dr.Item(12) = dtMain.Columns.Add("SUPPLIER1 [MRP-NET-MARGIN %]", GetType(String))
                                    End If
                                    If j = 15 Then
                                        Dr.Item(15) = dtMain.Columns.Add("SUPPLIER2 [MRP-NET-MARGIN%]", GetType(String))
                                    End If
                                    If j = 18 Then
                                        Dr.Item(18) = "SUPPLIER3 [MRP-NET-MARGIN%]"
                                    End If
                                End If
                                ' Label format is name[MRP-net rate-margin %], for example
                                ' Name[50.00-38.00-24.00].
                                Dr.Item(j) = vPname1 & "[" & vMrp & "-" & vNetRate & "-" & Format(Val(vMarginper1), "########0.00") & "]"

                                j = j + 1
                                If dtMain.Columns.Count < Val(j + 1) Then
                                    If j = 13 Then
                                        Dr.Item(13) = dtMain.Columns.Add("NET AMT1")
                                    End If
                                    If j = 16 Then
                                        Dr.Item(16) = dtMain.Columns.Add("NET AMT2")
                                    End If
                                    If j = 19 Then
                                        Dr.Item(19) = dtMain.Columns.Add("NET AMT3")
                                    End If
                                End If
                                Dr.Item(j) = Format(Val(vamt2), "########0.00")
                                ' Slot 13 feeds the first supplier's net totals and slot 16 the
                                ' second's, at bill, supplier and grand level.
                                If j = 13 Then
                                    vBNetAmt1 = Val(vBNetAmt1) + Val(Dr.Item(j))
                                    vNetAmt1 = Val(vNetAmt1) + Val(Dr.Item(j))
                                    vGNetAmt1 = Val(vGNetAmt1) + Val(Dr.Item(j))
                                End If
                                If j = 16 Then
                                    vBNetAmt2 = Val(vBNetAmt2) + Val(Dr.Item(j))
                                    vNetAmt2 = Val(vNetAmt2) + Val(Dr.Item(j))
                                    vGNetAmt2 = Val(vGNetAmt2) + Val(Dr.Item(j))
                                End If
                                If j = 19 Then
                                    vBNetAmt3 = Val(vBNetAmt3) + Val(Dr.Item(j))
                                    vNetAmt3 = Val(vNetAmt3) + Val(Dr.Item(j))
                                    vGNetAmt3 = Val(vGNetAmt3) + Val(Dr.Item(j))
                                End If
                                j = j + 1
                                If dtMain.Columns.Count < Val(j + 1) Then
                                    If j = 14 Then
                                        Dr.Item(14) = dtMain.Columns.Add("MARGIN AMT1")
                                    End If
                                    If j = 17 Then
                                        Dr.Item(17) = dtMain.Columns.Add("MARGIN AMT2")
                                    End If
                                    If j = 20 Then
                                        Dr.Item(20) = dtMain.Columns.Add("MARGIN AMT3")
                                    End If
                                End If
                                Dr.Item(j) = Format(Val(vamt3), "########0.00")
                                ' Margin amounts accumulate the same way for slots 14 and 17.
                                If j = 14 Then
                                    vBMarginAmt1 = Val(vBMarginAmt1) + Val(Dr.Item(j))
                                    vMarginAmt1 = Val(vMarginAmt1) + Val(Dr.Item(j))
                                    vGMarginAmt1 = Val(vGMarginAmt1) + Val(Dr.Item(j))
                                End If
                                If j = 17 Then
                                    vBMarginAmt2 = Val(vBMarginAmt2) + Val(Dr.Item(j))
                                    vMarginAmt2 = Val(vMarginAmt2) + Val(Dr.Item(j))
                                    vGMarginAmt2 = Val(vGMarginAmt2) + Val(Dr.Item(j))
                                End If
                                If j = 20 Then
                                    vBMarginAmt3 = Val(vBMarginAmt3) + Val(Dr.Item(j))
                                    vMarginAmt3 = Val(vMarginAmt3) + Val(Dr.Item(j))
                                    vGMarginAmt3 = Val(vGMarginAmt3) + Val(Dr.Item(j))
                                End If
                                j = j + 1
                                ' After the second match j reaches 18 and the search stops, so a
                                ' line shows at most two comparison suppliers in columns 12–17.
                                ' Because the pool was loaded in descending margin order, the
                                ' first matches found are the higher-margin rows.
                                If j = 18 Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next J1
                End If
                ' Counts this line toward the current bill for the bill-total test.
                vB = vB + 1
                J1 = J1 + 1
            Next I

            ' After the last row, the final bill and supplier totals are still pending and are
            ' written here using the same rules as inside the loop.
            If vB > 1 Then
                Dr = dtMain.NewRow()
                dtMain.Rows.Add(Dr)
                Dr.Item(0) = "BILL TOTAL"
                vTempRows.Add(dtMain.Rows.Count - 1 & ":0:B")
                Dr.Item(9) = Format(Val(vBNetAmt), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":9:B")

                Dr.Item(11) = Format(Val(vBMarginAmt), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":11:B")
                If Val(vBNetAmt1) > 0 Then
                    Dr.Item(13) = Format(Val(vBNetAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":13:B")
                End If
                If Val(vBMarginAmt1) > 0 Then
                    Dr.Item(14) = Format(Val(vBMarginAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":14:B")
                End If
                If Val(vBNetAmt2) > 0 Then
                    Dr.Item(16) = Format(Val(vBNetAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":16:B")
                End If
                If Val(vBMarginAmt2) > 0 Then
                    Dr.Item(17) = Format(Val(vBMarginAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":17:B")
                End If
                If Val(vBNetAmt3) > 0 Then
                    Dr.Item(19) = Format(Val(vBNetAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":19:B")
                End If
                If Val(vBMarginAmt3) > 0 Then
                    Dr.Item(20) = Format(Val(vBMarginAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":20:B")
                End If
            End If
            If vBillCnt > 1 Then
                Dr = dtMain.NewRow()
                dtMain.Rows.Add(Dr)
                Dr.Item(0) = "TOTAL"
                vTempRows.Add(dtMain.Rows.Count - 1 & ":0:B")
                Dr.Item(9) = Format(Val(vAmountTotal), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":9:B")

                Dr.Item(11) = Format(Val(vMarginAmt), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":11:B")
                If Val(vNetAmt1) > 0 Then
                    Dr.Item(13) = Format(Val(vNetAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":13:B")
                End If
                If Val(vMarginAmt1) > 0 Then
                    Dr.Item(14) = Format(Val(vMarginAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":14:B")
                End If
                If Val(vNetAmt2) > 0 Then
                    Dr.Item(16) = Format(Val(vNetAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":16:B")
                End If
                If Val(vMarginAmt2) > 0 Then
                    Dr.Item(17) = Format(Val(vMarginAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":17:B")
                End If
                If Val(vNetAmt3) > 0 Then
                    Dr.Item(19) = Format(Val(vNetAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":19:B")
                End If
                If Val(vMarginAmt3) > 0 Then
                    Dr.Item(20) = Format(Val(vMarginAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":20:B")
                End If
            End If
            ' A grand total is added only when more than one supplier was listed, after a blank
            ' separator row, and it is marked yellow instead of bold.
            If vPartyCnt > 1 Then
                Dr = dtMain.NewRow()
                dtMain.Rows.Add(Dr)
                Dr = dtMain.NewRow()
                dtMain.Rows.Add(Dr)
                Dr.Item(0) = "G TOTAL : "
                vTempRows.Add(dtMain.Rows.Count - 1 & ":0:Y")
                Dr.Item(9) = Format(Val(vGtotal), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":9:Y")

                Dr.Item(11) = Format(Val(vGMarginAmt), "########0.00")
                vTempRows.Add(dtMain.Rows.Count - 1 & ":11:Y")
                If Val(vGNetAmt1) > 0 Then
                    Dr.Item(13) = Format(Val(vGNetAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":13:Y")
                End If
                If Val(vGMarginAmt1) > 0 Then
                    Dr.Item(14) = Format(Val(vGMarginAmt1), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":14:Y")
                End If
                If Val(vGNetAmt2) > 0 Then
                    Dr.Item(16) = Format(Val(vGNetAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":16:Y")
                End If
                If Val(vGMarginAmt2) > 0 Then
                    Dr.Item(17) = Format(Val(vGMarginAmt2), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":17:Y")
                End If
                If Val(vGNetAmt3) > 0 Then
                    Dr.Item(19) = Format(Val(vGNetAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":19:Y")
                End If
                If Val(vGMarginAmt3) > 0 Then
                    Dr.Item(20) = Format(Val(vGMarginAmt3), "########0.00")
                    vTempRows.Add(dtMain.Rows.Count - 1 & ":20:Y")
                End If
            End If
        End If
        ' A trailing blank row closes the table.
        Dr = dtMain.NewRow()
        dtMain.Rows.Add(Dr)

        ' Clearing the data source first drops the columns of any earlier binding before the new
        ' table is bound.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 100
        myform.dg.Columns(2).Width = 200
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(5).Width = 100
        myform.dg.Columns(6).Width = 100
        myform.dg.Columns(7).Width = 100
        myform.dg.Columns(8).Width = 100
        myform.dg.Columns(9).Width = 100
        myform.dg.Columns(10).Width = 100
        myform.dg.Columns(11).Width = 100
        ' Columns 12–14 exist only when some line found a comparison supplier; when none did,
        ' these calls fail and are passed over.
        myform.dg.Columns(12).Width = 280
        myform.dg.Columns(13).Width = 100
        myform.dg.Columns(14).Width = 100
        ' Text columns are left-aligned, and the numeric columns 4–11 are right-aligned in both
        ' cells and headers.
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        ' The grid rows follow dtMain's row order, so each recorded index lands on the cell it was
        ' taken from. "B" marks a bold Tahoma 8 cell and "Y" a yellow background.
        For i = 0 To vTempRows.Count - 1
            Dim strsplit() As String = vTempRows(i).ToString().Split(New Char() {":"c})
            Dim arrInt As Integer
            Dim arrInt1 As Integer
            arrInt = Val(strsplit(0))
            arrInt1 = Val(strsplit(1))
            If strsplit(2) = "BY" Then
                vstyle = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(arrInt).Cells(arrInt1).Style.font = vstyle
                myform.dg.Rows(arrInt).Cells(arrInt1).Style.backcolor = Color.Yellow


            ElseIf strsplit(2) = "B" Then
                vstyle = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(arrInt).Cells(arrInt1).Style.font = vstyle

            ElseIf strsplit(2) = "Y" Then
                myform.dg.Rows(arrInt).Cells(arrInt1).Style.backcolor = Color.Yellow
            ElseIf strsplit(2) = "I" Then
                vstyle = New Font("Tahoma", 8, FontStyle.Italic)

                myform.dg.Rows(arrInt).Cells(arrInt1).Style.font = vstyle
            End If

        Next

        ' Normal exit path: the data tables are disposed, and the connection, the picker form and
        ' the progress bar are closed, the same steps the cancel path takes before jumping to the
        ' end label.
        DtG1.Dispose()
        DtG2.Dispose()

        Cn1.Close()
        mdlCommon.SK_FrmCusparty.Close()
        P_Form = Nothing
        Call JK_CloseProgressbar()
outlable:
    End Sub

End Class
