Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet


    ''' <summary>
    ''' Asks the user for a type choice and a supplier list. It then builds an 11-column table with
    ''' one row per product found in the chosen return documents, adds subtotal and grand total
    ''' rows, and binds the table to myform.dg. myform is late bound, so it must expose lblGSTR,
    ''' text, show and a grid named dg. dtMain is passed ByVal, so the new table built here reaches
    ''' the caller only through the grid's DataSource, not through the argument.
    ''' </summary>
    Sub ar_BreakageReportParty_190320(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With On Error Resume Next, a failing statement is skipped and the next one runs. A
        ' failed query or a missing row leaves the variables it would have set at their previous
        ' or default values instead of stopping the report.
        On Error Resume Next
        ' pmsConnectionString is set before pmsOpenConnection so con1 opens against the database
        ' in constring. Every query below shares this one connection, and every exit path closes
        ' it.
        pmsConnectionString = constring

        Dim con1 As New OleDb.OleDbConnection
        pmsOpenConnection(con1)

        ' One adapter serves every query; each use swaps in a new SelectCommand before Fill.
        Dim adp As New OleDb.OleDbDataAdapter

        Dim dr As DataRow
        Dim fstyle As Font
        Dim scol As New ArrayList
        Dim gtsatbalqty, gtsatbalamt, gtdetstkqty, gtdetstkamt, gtbatbalqty, gtbatbalamt, gtsepstkqty, gtsepstkamt, gtsettstkqty, gtsettstkamt, TotalQty, TotalAmt, satbalqty, satbalamt, detstkqty, detstkamt, batbalqty, batbalamt, sepstkqty, sepstkamt, settstkqty, settstkamt As Double
        Dim itemcnt, pno As Integer
        Dim TotalRcptQty, TotalIssueQty, TotalRcptQty2, TotalIssueQty2, TotalSRetQty, TotalSRetAmt As Double
        Dim prodname As String = ""
        Dim tmpstring As String
        Dim qtyfreeFlag As Integer = 0

        Dim Dt_Par1 As New DataTable
        Dim Dt_Par11 As New DataTable
        Dim Dt_Par2 As New DataTable
        Dim Dt_Par3 As New DataTable
        Dim Dt_Par4 As New DataTable
        Dim Dt_Par5 As New DataTable
        Dim Dt_Par6 As New DataTable
        Dim Dt_Par7 As New DataTable
        Dim Dt_Det1 As New DataTable
        Dim dt_Det2 As New DataTable
        Dim dt_par9 As New DataTable
        Dim Dt_Par8 As New DataTable

        Dim utilstr1 As String = ""
        Dim utilstr2 As String = ""
        Dim utilstr3 As String = ""
        Dim utilstr4 As String = ""
        Dim utilstr5 As String = ""
        Dim utilstr6 As String = ""
        Dim utilstr7 As String = ""
        Dim utilstr8 As String = ""
        Dim iFieldDisplay As String = String.Empty
        Dim op As Integer


        ' These strings are arguments for the selection dialog. The first four describe the type
        ' list. utilstr5 to utilstr8 give the supplier query (parties with accounttype 2), its
        ' column captions, widths and flags.
        utilstr1 = "|SL|Sale, TransferOut"
        utilstr2 = "Select Type"
        utilstr3 = "2000"
        utilstr4 = "1"
        utilstr5 = "SELECT party.pname AS pname, party.pcode AS pcode FROM party WHERE accounttype=2 ORDER BY pname"

        utilstr6 = "Supplier Name, Supplier No"
        utilstr7 = "6000,2000"
        utilstr8 = "1,1"
        iFieldDisplay = "Invoice Type Supplier Wise Selection"

        ' JK_LoadCusparty fills and shows SK_FrmCusparty. Everything below reads the user's
        ' choices back from that form's DataGridView1 (type rows) and DataGridView2 (supplier
        ' rows), so the form is closed only at the very end.
        JK_LoadCusparty(utilstr1, 1, utilstr2, utilstr3, utilstr4, 1, con1, 0, "", "", utilstr5, 0, utilstr6, utilstr7, utilstr8, 1, con1, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", iFieldDisplay)


        ' JK_Close being True means the dialog ended without a run, so the report stops before
        ' touching myform.
        If SK_FrmCusparty.JK_Close = True Then
            con1.Close()
            Exit Sub
        End If

        ' Cell 0 of the first two type rows is a check box, and both rows must exist. Both checked
        ' gives op 3, only the first gives op 1, only the second gives op 2, and neither checked
        ' also falls back to op 3. op decides which source tables are listed and summed below.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                op = 3
            Else
                op = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                op = 2
            Else
                op = 3
            End If
        End If
        Dim cnt As Integer
        Dim mstr As String = ""
        ' With no supplier rows there is nothing to put in the IN list, so the report ends here.
        If SK_FrmCusparty.DataGridView2.RowCount = 0 Then
            con1.Close()
            Exit Sub
        End If

        Dim cnt2, billsize As Integer
        ' Column 2 of each checked supplier row is joined with commas into mstr, which is pasted
        ' unquoted into pcode IN (...) clauses. For example, checked rows holding 12 and 40 give
        ' mstr "12,40". cnt2 counts checked rows only.
        For rowIdx As Integer = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SK_FrmCusparty.DataGridView2.Rows(rowIdx).Cells(0).Value = True Then

                If mstr = "" Then
                    mstr = SK_FrmCusparty.DataGridView2.Rows(rowIdx).Cells(2).Value
                Else
                    mstr = mstr & "," & SK_FrmCusparty.DataGridView2.Rows(rowIdx).Cells(2).Value
                End If
                cnt = cnt + 1
                cnt2 = cnt2 + 1
            End If
        Next
        ' No supplier checked means all suppliers, so every row's column 2 value goes into mstr.
        If cnt2 = 0 Then
            For rowIdx As Integer = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
                If mstr = "" Then
                    mstr = SK_FrmCusparty.DataGridView2.Rows(rowIdx).Cells(2).Value
                Else
                    mstr = mstr & "," & SK_FrmCusparty.DataGridView2.Rows(rowIdx).Cells(2).Value
                End If
                cnt = cnt + 1
            Next
        End If


        ' The heading takes its dates from JK_ModCommonForAll.cdt1 and cdt2, formatted dd/MM/yy,
        ' not from the cddt1 and cddt2 arguments. The form is shown here, before the data is
        ' ready; the grid is filled at the end.
        myform.lblGSTR.text = "Breakage / Expired / Purchase Return From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")

        myform.text = "Breakage Expiry-Supplier"
        myform.show()

        ' BillSeriesSize comes from the first Parameter row. If that table is empty, the row
        ' access fails and is skipped, and billsize stays 0.
        utilstr1 = "Select Parameter.BillSeriesSize from Parameter"
        adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
        adp.Fill(Dt_Par11)
        billsize = Dt_Par11.Rows(0).Item("BillSeriesSize")

        ' Of these report-wide totals, only gtdetstkqty and gtdetstkamt reach the output, as the
        ' last two cells of the G Total row. The per-category grand sums are the grandRB, grandEXP
        ' and grandSRET variables declared below.
        gtbatbalqty = 0
        gtbatbalamt = 0
        gtsatbalqty = 0
        gtdetstkqty = 0
        gtsepstkqty = 0
        gtsettstkqty = 0
        gtsatbalamt = 0
        gtdetstkamt = 0
        gtsepstkamt = 0
        gtsettstkamt = 0
        gtsettstkqty = 0

        TotalRcptQty2 = 0
        TotalIssueQty2 = 0


        Dim d1 As Date
        Dim d2 As Date
        Dim mdt1 As String
        Dim mrate As Double
        d1 = JK_ModCommonForAll.cdt2
        d2 = JK_ModCommonForAll.cdt1
        mdt1 = Format(JK_ModCommonForAll.cdt1, "dd/MM/yyyy")
        mrate = 0

        ' dtMain is rebuilt from scratch with 11 string columns, so numbers are turned into text
        ' on assignment and amounts are preformatted with two decimals. Column indexes are used
        ' everywhere below: 0 number, 1 name, 2 packing, 3/4 breakage, 5/6 expiry, 7/8 sales
        ' return, 9/10 row total.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New DataColumn("BREA QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("BREA AMT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("EXP Qty", GetType(String)))
        dtMain.Columns.Add(New DataColumn("EXP Amt", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S RET QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S RET Amt", GetType(String)))
        dtMain.Columns.Add(New DataColumn("TOTAL QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Total AMT", GetType(String)))
        ' The progress bar opened here is polled through JK_ReSetProgressbar inside the loop and
        ' closed at the end.
        JK_ShowProgressbar("Breakage / Expired / Purchase Return", "Preparing...", myform, 0, 0, "")

        ' The grand quantity sums are Integer, so each Double sum added to them is rounded to a
        ' whole number when stored; the amount sums stay Double. grandTotQty and grandTotAmt are
        ' reset at every supplier change, so they hold the supplier subtotal for columns 9 and 10.
        Dim grandRBQty As Integer = 0
        Dim grandRBAmt As Double = 0
        Dim grandEXPQty As Integer = 0
        Dim grandEXPAmt As Double = 0
        Dim grandSRETQty As Integer = 0
        Dim grandSRETAmt As Double = 0
        Dim grandTotQty As Double = 0
        Dim grandTotAmt As Double = 0
        Dim inc As Integer = 1
        ' Each Fill appends to Dt_Det1, so with op 1 four result sets follow one another: purchase
        ' returns, debit notes, transfer-in returns and replace-outs. Each set is sorted by
        ' supplier and product name on its own. Every query limits by document date between P_Dt1
        ' and P_Dt2, pasted as # literals, and by the supplier IN list. The joins give one row per
        ' matching detail line, so a product can appear several times.
        If op = 1 Then

            utilstr5 = "select product.*,party.pname as party,party.pcode from (((product left join PurReturnDetail on PurReturnDetail.pno1=product.pno1)left join purchase on purchase.sno=PurReturnDetail.creditno) left join party on party.pcode=Purchase.pcode)where purchase.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and purchase.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

            utilstr5 = "select product.*,party.pname as party,party.pcode from (((product left join debitdetail on debitdetail.pno1=product.pno1)left join debit on debit.creditno=debitdetail.creditno)left join party on party.pcode=debit.pcode)where debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

            utilstr5 = "select product.*, party.pname,party.pcode from (((product left join TinReturnDetail on TinReturnDetail.pno1=product.pno1)left join transferin on transferin.invno=TinReturnDetail.creditno)left join party on party.pcode=transferin.pcode) where transferin.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and transferin.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

            utilstr5 = "select product.*,party.pname,party.pcode from (((product left join replaceoutdetail on replaceoutdetail.pno1=product.pno1)left join replaceout on replaceout.invno=replaceoutdetail.invno)left join party on party.pcode=replaceout.pcode)where replaceout.invdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and replaceout.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)


        ElseIf op = 2 Then
            utilstr5 = "select product.*,party.pname as party,party.pcode from (((product left join PurReturnDetail on PurReturnDetail.pno1=product.pno1)left join purchase on purchase.sno=PurReturnDetail.creditno) left join party on party.pcode=purchase.pcode)where purchase.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and purchase.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

            utilstr5 = "select product.*,party.pname as party,party.pcode from (((product left join debitdetail on debitdetail.pno1=product.pno1)left join debit on debit.creditno=debitdetail.creditno)left join party on party.pcode=debit.pcode)where debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

        ElseIf op = 3 Then
            utilstr5 = "select product.*,party.pname as party,party.pcode from (((product left join debitdetail on debitdetail.pno1=product.pno1)left join debit on debit.creditno=debitdetail.creditno)left join party on party.pcode=debit.pcode)where debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

            utilstr5 = "select product.*, party.pname,party.pcode from (((product left join TinReturnDetail on TinReturnDetail.pno1=product.pno1)left join transferin on transferin.invno=TinReturnDetail.creditno)left join party on party.pcode=transferin.pcode) where transferin.invdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and transferin.pcode in (" & mstr & ") order by party.Pname,Product.Pname"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr5, con1)
            adp.Fill(Dt_Det1)

        End If
        If Dt_Det1.Rows.Count > 0 Then inc = inc - 1

        ' A blank leading row is added before any data. From here on dr points at the last row
        ' added, and each scol entry records dtMain.Rows.Count - 1, which is dr's index at that
        ' moment.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)
        Dim diff As Double = 0
        ' Each Dt_Det1 row adds an output row and then reads per-product sums. The sum tables are
        ' never cleared. A SUM query without GROUP BY returns exactly one row even when nothing
        ' matches, so each Fill appends one row and the row just fetched sits at index i1. That
        ' holds because each table is filled once per pass: the op 2 and op 3 blocks that share
        ' Dt_Par5 and Dt_Par7 never run in the same call.
        For i1 As Integer = 0 To Dt_Det1.Rows.Count - 1
            ' When JK_ReSetProgressbar returns True, the sub closes the connection and leaves at
            ' once. Nothing is bound to the grid, and the dialog and progress bar are left as they
            ' are.
            If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
            dr = dtMain.NewRow
            'Fill the Data Table

            dtMain.Rows.Add(dr)


            ' detstkqty and detstkamt collect all three categories for this product (columns 9 and
            ' 10). satbalqty and satbalamt hold one category at a time and are reset after each.
            ' qtyfreeFlag turns 1 when any sum is non-null.
            detstkqty = 0
            detstkamt = 0
            qtyfreeFlag = 0
            satbalqty = 0
            satbalamt = 0


            ' A Party value that differs from the previous row's starts a new supplier group.
            ' prodname holds that previous supplier despite its name, and it starts empty, so the
            ' first named supplier always opens a group.
            tmpstring = CType(Dt_Det1.Rows(i1).Item("Party"), String)
            If tmpstring <> prodname Then

                ' The previous supplier's subtotal goes into the current blank row, but only when
                ' that supplier printed at least two products. With one product its totals are
                ' simply cleared by the reset below. Each subtotal cell gets a "B" entry in scol
                ' so it is drawn bold.
                If itemcnt > 1 Then
                    dr.Item(1) = "Total : "
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":" & "B")

                    dr.Item(3) = TotalRcptQty
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "3" & ":" & "B")
                    dr.Item(4) = Format(TotalRcptQty2, "#######0.00")
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "4" & ":" & "B")

                    dr.Item(5) = TotalIssueQty
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "5" & ":" & "B")
                    dr.Item(6) = Format(TotalIssueQty2, "#######0.00")
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "6" & ":" & "B")

                    dr.Item(7) = TotalSRetQty
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "7" & ":" & "B")
                    dr.Item(8) = Format(TotalSRetAmt, "#######0.00")
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "8" & ":" & "B")

                    dr.Item(9) = grandTotQty
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "9" & ":" & "B")
                    dr.Item(10) = Format(grandTotAmt, "#######0.00")
                    scol.Add(dtMain.Rows.Count - 1 & ":" & "10" & ":" & "B")

                    ' The row added after a subtotal becomes the new supplier's header row.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)

                End If

                ' Per-supplier totals restart at zero for the new group.
                itemcnt = 0
                TotalRcptQty = 0
                TotalRcptQty2 = 0

                TotalIssueQty = 0
                TotalIssueQty2 = 0

                TotalSRetQty = 0
                TotalSRetAmt = 0

                grandTotQty = 0
                grandTotAmt = 0

                ' The supplier name goes in column 1 with a yellow-background entry, and a fresh
                ' row is added for the product figures.
                dr.Item(1) = Dt_Det1.Rows(i1).Item("Party")
                scol.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":" & "Y")

                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)

            End If

            prodname = CType(Dt_Det1.Rows(i1).Item("Party"), String)

            ' pno is pasted as a number into every pno1 = condition below. ToString.Trim and
            ' LTrim(Str(...)) give the same digits for a non-negative integer, because Str only
            ' adds a leading space that LTrim removes.
            pno = Dt_Det1.Rows(i1).Item("Pno1")
            ' From here mstr holds only this row's supplier, so each sum below takes only its own notes.
            mstr = Dt_Det1.Rows(i1).Item("Pcode")

            ' Breakage (status 'B') sum from debit notes: quantity plus free quantity, and the
            ' amount, for this product and supplier within the date range.
            utilstr1 = "select sum(debitdetail.quantity + debitdetail.quantityfree) as m4ss1,sum(debitdetail.amount) as m4ss2 from (debitdetail left join debit on debit.creditno=debitdetail.creditno) where  debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.Pcode in (" & mstr & ") and debitdetail.pno1 = " & pno.ToString.Trim & " and debitdetail.status = 'B'"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(dt_par9)

            ' A null m4ss1 means no matching lines, so nothing is added. Otherwise the sum goes
            ' three ways: satbal for this category's cells, the grandRB totals for the G Total
            ' row, and detstk for this row's total columns.
            If Not IsDBNull(dt_par9.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + dt_par9.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + dt_par9.Rows(i1).Item("m4ss2")
                grandRBQty = grandRBQty + dt_par9.Rows(i1).Item("m4ss1")
                grandRBAmt = grandRBAmt + dt_par9.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + dt_par9.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + dt_par9.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If

            ' The same 'B' sum from replace-out notes; here replaceout is joined on creditno and
            ' filtered on creditdate.
            utilstr1 = "select sum(replaceoutdetail.quantity+replaceoutdetail.quantityfree) as m4ss1,sum(replaceoutdetail.amount) as m4ss2 from  (replaceoutdetail left join replaceout on replaceoutdetail.creditno=replaceout.creditno) where replaceout.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and replaceout.pcode in (" & mstr & ") and replaceoutdetail.pno1 = " & LTrim(Str(pno)) & " and replaceoutdetail.status = 'B'"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(Dt_Par2)
            If Not IsDBNull(Dt_Par2.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + Dt_Par2.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + Dt_Par2.Rows(i1).Item("m4ss2")
                grandRBQty = grandRBQty + Dt_Par2.Rows(i1).Item("m4ss1")
                grandRBAmt = grandRBAmt + Dt_Par2.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + Dt_Par2.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + Dt_Par2.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If


            ' With op 2, purchase-return lines with status 'B' also count as breakage. op 1 and op
            ' 3 skip this block.
            If op = 2 Then
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                utilstr1 = "select sum(PurReturnDetail.quantity+PurReturnDetail.quantityfree) as m4ss1,sum(PurReturnDetail.amount) as m4ss2 from  (PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)  where purchase.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and purchase.pcode in (" & mstr & ") and PurReturnDetail.pno1=" & pno.ToString.Trim & " and PurReturnDetail.status = 'B'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(Dt_Par3)
                If Not IsDBNull(Dt_Par3.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + Dt_Par3.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + Dt_Par3.Rows(i1).Item("m4ss2")
                    grandRBQty = grandRBQty + Dt_Par3.Rows(i1).Item("m4ss1")
                    grandRBAmt = grandRBAmt + Dt_Par3.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + Dt_Par3.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + Dt_Par3.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If

            'transfer in
            If op = 2 Then
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                ' Also only with op 2, transfer-in return lines join transferin on sno and count
                ' toward breakage.
                utilstr1 = "select sum(TinReturnDetail.quantity+TinReturnDetail.quantityfree) as m4ss1,sum(TinReturnDetail.amount) as m4ss2 from  (TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno) where transferin.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and transferin.pcode in (" & mstr & ") and TinReturnDetail.pno1 = " & pno.ToString.Trim & " and TinReturnDetail.status = 'B'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(Dt_Par7)
                If Not IsDBNull(Dt_Par7.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + Dt_Par7.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + Dt_Par7.Rows(i1).Item("m4ss2")
                    grandRBQty = grandRBQty + Dt_Par7.Rows(i1).Item("m4ss1")
                    grandRBAmt = grandRBAmt + Dt_Par7.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + Dt_Par7.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + Dt_Par7.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If


            ' A positive quantity or amount writes the category sum and adds it to the supplier
            ' subtotal; otherwise "0" and "0.00" are written. For example, a debit note of 5 units
            ' for 50 plus a replace-out of 2 units for 20 give 7 and "70.00".
            If satbalqty > 0 Or satbalamt > 0 Then
                dr.Item(3) = satbalqty
                dr.Item(4) = Format(satbalamt, "######0.00")
                TotalRcptQty = TotalRcptQty + satbalqty
                TotalRcptQty2 = TotalRcptQty2 + satbalamt
            Else
                dr.Item(3) = "0"
                dr.Item(4) = "0.00"
            End If

            ' Resetting here keeps breakage figures out of columns 5/6, while detstkqty and
            ' detstkamt keep accumulating across categories.
            satbalqty = 0
            satbalamt = 0
            'Debit EXP

            utilstr1 = "select sum(debitdetail.quantity + debitdetail.quantityfree) as m4ss1,sum(debitdetail.amount) as m4ss2 from  (debitdetail left join debit on debit.creditno=debitdetail.creditno) where  debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.Pcode in (" & mstr & ") and debitdetail.pno1 = " & LTrim(Str(pno)) & " and debitdetail.status = 'E'"
            ' Expiry (status 'E') follows the same pattern: debit and replace-out notes always,
            ' purchase returns with op 2, and transfer-in returns with op 3.
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(Dt_Par4)
            If Not IsDBNull(Dt_Par4.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + Dt_Par4.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + Dt_Par4.Rows(i1).Item("m4ss2")
                grandEXPQty = grandEXPQty + Dt_Par4.Rows(i1).Item("m4ss1")
                grandEXPAmt = grandEXPAmt + Dt_Par4.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + Dt_Par4.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + Dt_Par4.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If
            'replace - EXP
            utilstr1 = "select sum(replaceoutdetail.quantity+replaceoutdetail.quantityfree) as m4ss1,sum(replaceoutdetail.amount) as m4ss2 from  (replaceoutdetail left join replaceout on replaceoutdetail.creditno=replaceout.creditno) where replaceout.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and replaceout.pcode in (" & mstr & ") and replaceoutdetail.pno1 = " & LTrim(Str(pno)) & " and replaceoutdetail.status = 'E'"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(Dt_Par1)


            ' Replace-out expiry lines go into the grandEXP totals and this row's totals just like
            ' the debit ones above.
            If Not IsDBNull(Dt_Par1.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + Dt_Par1.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + Dt_Par1.Rows(i1).Item("m4ss2")
                grandEXPQty = grandEXPQty + Dt_Par1.Rows(i1).Item("m4ss1")
                grandEXPAmt = grandEXPAmt + Dt_Par1.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + Dt_Par1.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + Dt_Par1.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If

            'PurchaseRet - EXP
            If op = 2 Then
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                utilstr1 = "select sum(PurReturnDetail.quantity+PurReturnDetail.quantityfree) as m4ss1,sum(PurReturnDetail.amount) as m4ss2 from  (PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)  where purchase.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and purchase.pcode in (" & mstr & ") and PurReturnDetail.pno1=" & LTrim(Str(pno)) & " and PurReturnDetail.status = 'E'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(Dt_Par5)
                ' The op 2 purchase-return expiry sum lands in Dt_Par5, which the op 3 block below
                ' also uses; only one of the two runs per call.
                If Not IsDBNull(Dt_Par5.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + Dt_Par5.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + Dt_Par5.Rows(i1).Item("m4ss2")
                    grandEXPQty = grandEXPQty + Dt_Par5.Rows(i1).Item("m4ss1")
                    grandEXPAmt = grandEXPAmt + Dt_Par5.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + Dt_Par5.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + Dt_Par5.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If

            'transfer in - EXP
            If op = 3 Then
                ' With op 3, transfer-in return lines with status 'E' join transferin on sno and
                ' count as expiry.
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                utilstr1 = "select sum(TinReturnDetail.quantity+TinReturnDetail.quantityfree) as m4ss1,sum(TinReturnDetail.amount) as m4ss2 from  (TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno) where transferin.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and transferin.pcode in (" & mstr & ") and TinReturnDetail.pno1 = " & pno.ToString.Trim & " and TinReturnDetail.status = 'E'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(Dt_Par5)
                If Not IsDBNull(Dt_Par5.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + Dt_Par5.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + Dt_Par5.Rows(i1).Item("m4ss2")
                    grandEXPQty = grandEXPQty + Dt_Par5.Rows(i1).Item("m4ss1")
                    grandEXPAmt = grandEXPAmt + Dt_Par5.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + Dt_Par5.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + Dt_Par5.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If

            ' Expiry goes into columns 5/6 and the supplier subtotal with the same zero fallback
            ' as breakage.
            If satbalqty > 0 Or satbalamt > 0 Then
                dr.Item(5) = satbalqty
                dr.Item(6) = Format(satbalamt, "######0.00")
                TotalIssueQty = TotalIssueQty + satbalqty
                TotalIssueQty2 = TotalIssueQty2 + satbalamt
            Else
                dr.Item(5) = "0"
                dr.Item(6) = "0.00"
            End If

            ' Reset before the sales-return block so only status 'F' sums reach columns 7/8.
            satbalqty = 0
            satbalamt = 0

            'Debit  sales ret
            utilstr1 = "select sum(debitdetail.quantity + debitdetail.quantityfree) as m4ss1,sum(debitdetail.amount) as m4ss2 from  (debitdetail left join debit on debit.creditno=debitdetail.creditno) where  debit.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and debit.Pcode in (" & mstr & ") and debitdetail.pno1 = " & pno.ToString.Trim & " and debitdetail.status = 'F'"
            ' Status 'F' lines from debit notes go to the S RET columns and the grandSRET totals.
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(Dt_Par6)
            If Not IsDBNull(Dt_Par6.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + Dt_Par6.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + Dt_Par6.Rows(i1).Item("m4ss2")
                grandSRETQty = grandSRETQty + Dt_Par6.Rows(i1).Item("m4ss1")
                grandSRETAmt = grandSRETAmt + Dt_Par6.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + Dt_Par6.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + Dt_Par6.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If
            'replace - SRET
            utilstr1 = "select sum(replaceoutdetail.quantity+replaceoutdetail.quantityfree) as m4ss1,sum(replaceoutdetail.amount) as m4ss2 from  (replaceoutdetail left join replaceout on replaceoutdetail.creditno=replaceout.creditno) where replaceout.creditdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and replaceout.pcode in (" & mstr & ") and replaceoutdetail.pno1 = " & pno.ToString.Trim & " and replaceoutdetail.status = 'F'"
            adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
            adp.Fill(Dt_Par8)
            If Not IsDBNull(Dt_Par8.Rows(i1).Item("m4ss1")) Then
                satbalqty = satbalqty + Dt_Par8.Rows(i1).Item("m4ss1")
                satbalamt = satbalamt + Dt_Par8.Rows(i1).Item("m4ss2")
                grandSRETQty = grandSRETQty + Dt_Par8.Rows(i1).Item("m4ss1")
                grandSRETAmt = grandSRETAmt + Dt_Par8.Rows(i1).Item("m4ss2")
                detstkqty = detstkqty + Dt_Par8.Rows(i1).Item("m4ss1")
                detstkamt = detstkamt + Dt_Par8.Rows(i1).Item("m4ss2")
                qtyfreeFlag = 1
            End If

            'PurchaseRet - SRET
            If op = 2 Then
                ' With op 2, purchase-return lines with status 'F' add to sales return, using
                ' dt_Det2 as their sum table.
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                utilstr1 = "select sum(PurReturnDetail.quantity+PurReturnDetail.quantityfree) as m4ss1,sum(PurReturnDetail.amount) as m4ss2 from  (PurReturnDetail left join purchase on PurReturnDetail.creditno=purchase.sno)  where purchase.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and purchase.pcode in (" & mstr & ") and PurReturnDetail.pno1=" & pno.ToString.Trim & " and PurReturnDetail.status = 'F'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(dt_Det2)
                If Not IsDBNull(dt_Det2.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + dt_Det2.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + dt_Det2.Rows(i1).Item("m4ss2")
                    grandSRETQty = grandSRETQty + dt_Det2.Rows(i1).Item("m4ss1")
                    grandSRETAmt = grandSRETAmt + dt_Det2.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + dt_Det2.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + dt_Det2.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If


            'transfer in - SRET
            If op = 3 Then
                ' With op 3, transfer-in return lines with status 'F' use Dt_Par7, which the op 2
                ' breakage block fills in other calls.
                If JK_ReSetProgressbar("Breakage / Expired / Purchase Return", "Preparing...", 0, 0, "", -1) Then con1.Close() : Exit Sub
                utilstr1 = "select sum(TinReturnDetail.quantity+TinReturnDetail.quantityfree) as m4ss1,sum(TinReturnDetail.amount) as m4ss2 from  (TinReturnDetail left join transferin on TinReturnDetail.creditno=transferin.sno) where transferin.sdate between # " & P_Dt1 & " # and  # " & P_Dt2 & "# and transferin.pcode in (" & mstr & ") and TinReturnDetail.pno1 = " & pno.ToString.Trim & " and TinReturnDetail.status = 'F'"
                adp.SelectCommand = New OleDb.OleDbCommand(utilstr1, con1)
                adp.Fill(Dt_Par7)
                If Not IsDBNull(Dt_Par7.Rows(i1).Item("m4ss1")) Then
                    satbalqty = satbalqty + Dt_Par7.Rows(i1).Item("m4ss1")
                    satbalamt = satbalamt + Dt_Par7.Rows(i1).Item("m4ss2")
                    grandSRETQty = grandSRETQty + Dt_Par7.Rows(i1).Item("m4ss1")
                    grandSRETAmt = grandSRETAmt + Dt_Par7.Rows(i1).Item("m4ss2")
                    detstkqty = detstkqty + Dt_Par7.Rows(i1).Item("m4ss1")
                    detstkamt = detstkamt + Dt_Par7.Rows(i1).Item("m4ss2")
                    qtyfreeFlag = 1
                End If
            End If


            ' Columns 7/8 take the sales-return sum, or "0" and "0.00" when nothing was found.
            If satbalqty > 0 Or satbalamt > 0 Then
                dr.Item(7) = satbalqty
                dr.Item(8) = Format(satbalamt, "######0.00")
                TotalSRetQty = TotalSRetQty + satbalqty
                TotalSRetAmt = TotalSRetAmt + satbalamt
            Else
                dr.Item(7) = "0"
                dr.Item(8) = "0.00"
            End If


            ' Only a product with at least one non-null sum gets its number, name, packing and row
            ' totals, and only then is a fresh row added. Otherwise the next pass adds its row
            ' below, and this row keeps just the zero cells. Packing joins pack1 and pack2, as in
            ' "10 X 15".
            If qtyfreeFlag = 1 Then

                ' Str puts a leading space before a positive number, so 123 shows as " 123".
                dr.Item(0) = Str(Dt_Det1.Rows(i1).Item("pno1"))
                dr.Item(1) = Dt_Det1.Rows(i1).Item("pname").ToString
                dr.Item(2) = Dt_Det1.Rows(i1).Item("pack1").ToString.Trim + " X " + Dt_Det1.Rows(i1).Item("pack2").ToString.Trim

                ' The row totals feed both the supplier subtotal (grandTotQty/Amt) and the report
                ' totals (gtdetstkqty/amt) used in the G Total row.
                dr.Item(9) = detstkqty
                grandTotQty = grandTotQty + detstkqty
                dr.Item(10) = Format(detstkamt, "#######0.00")
                grandTotAmt = grandTotAmt + detstkamt

                gtdetstkqty = gtdetstkqty + detstkqty
                gtdetstkamt = gtdetstkamt + detstkamt

                detstkqty = 0
                detstkamt = 0

                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                inc = inc + 1
                ' itemcnt counts printed products in the current supplier group and decides
                ' whether a subtotal row is written.
                itemcnt = itemcnt + 1
            End If

        Next

        ' After the loop, the last supplier's subtotal is written the same way into the trailing
        ' blank row, again only when it printed two or more products.
        If itemcnt > 1 Then
            dr.Item(1) = "Total : "
            scol.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":" & "B")

            dr.Item(3) = TotalRcptQty
            scol.Add(dtMain.Rows.Count - 1 & ":" & "3" & ":" & "B")
            dr.Item(4) = Format(TotalRcptQty2, "#######0.00")
            scol.Add(dtMain.Rows.Count - 1 & ":" & "4" & ":" & "B")

            dr.Item(5) = TotalIssueQty
            scol.Add(dtMain.Rows.Count - 1 & ":" & "5" & ":" & "B")
            dr.Item(6) = Format(TotalIssueQty2, "#######0.00")
            scol.Add(dtMain.Rows.Count - 1 & ":" & "6" & ":" & "B")

            dr.Item(7) = TotalSRetQty
            scol.Add(dtMain.Rows.Count - 1 & ":" & "7" & ":" & "B")
            dr.Item(8) = Format(TotalSRetAmt, "#######0.00")
            scol.Add(dtMain.Rows.Count - 1 & ":" & "8" & ":" & "B")

            dr.Item(9) = grandTotQty
            scol.Add(dtMain.Rows.Count - 1 & ":" & "9" & ":" & "B")
            dr.Item(10) = Format(grandTotAmt, "#######0.00")
            scol.Add(dtMain.Rows.Count - 1 & ":" & "10" & ":" & "B")

            dr = dtMain.NewRow
            dtMain.Rows.Add(dr)

        End If
        ' The grand total row always follows one more blank row and is styled yellow. Columns 3 to
        ' 8 take the per-category grand sums; columns 9/10 take the gtdetstk totals built from
        ' printed product rows.
        inc = inc + 1
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        dr.Item(1) = "G Total : "
        scol.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":" & "Y")

        dr.Item(3) = grandRBQty
        scol.Add(dtMain.Rows.Count - 1 & ":" & "3" & ":" & "Y")
        dr.Item(4) = Format(grandRBAmt, "#######0.00")
        scol.Add(dtMain.Rows.Count - 1 & ":" & "4" & ":" & "Y")

        dr.Item(5) = grandEXPQty
        scol.Add(dtMain.Rows.Count - 1 & ":" & "5" & ":" & "Y")
        dr.Item(6) = Format(grandEXPAmt, "#######0.00")
        scol.Add(dtMain.Rows.Count - 1 & ":" & "6" & ":" & "Y")

        dr.Item(7) = grandSRETQty
        scol.Add(dtMain.Rows.Count - 1 & ":" & "7" & ":" & "Y")
        dr.Item(8) = Format(grandSRETAmt, "#######0.00")
        scol.Add(dtMain.Rows.Count - 1 & ":" & "8" & ":" & "Y")

        dr.Item(9) = gtdetstkqty
        scol.Add(dtMain.Rows.Count - 1 & ":" & "9" & ":" & "Y")
        dr.Item(10) = Format(gtdetstkamt, "#######0.00")
        scol.Add(dtMain.Rows.Count - 1 & ":" & "10" & ":" & "Y")

        ' Clearing DataSource first drops the old binding before dtMain is bound. The widths and
        ' alignments below address columns by index, so they depend on dtMain's column order.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 85
        myform.dg.Columns(3).Width = 85
        myform.dg.Columns(4).Width = 85
        myform.dg.Columns(5).Width = 85
        myform.dg.Columns(6).Width = 85
        myform.dg.Columns(7).Width = 85
        myform.dg.Columns(8).Width = 85
        myform.dg.Columns(9).Width = 85
        myform.dg.Columns(10).Width = 85

        ' Columns 0 to 2 are left-aligned and 4 to 10 right-aligned in cells and headers; column 3
        ' keeps the grid default.
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight


        ' This blank row is added after binding, and the grid shows it through the binding. No
        ' scol entry points at it.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        ' Each scol entry is "row:column:code" and styles the grid cell with the same indexes, so
        ' it relies on grid rows being in dtMain order. "B" sets bold Tahoma 8, "Y" a yellow
        ' background, "BY" both, and "I" italic; this method records only "B" and "Y". For
        ' example, "14:9:B" bolds column 9 of row 14.
        For y As Integer = 0 To scol.Count - 1
            Dim vals() As String = scol.Item(y).ToString.Split(":")
            Dim vali As Integer = Val(vals(0))
            Dim valj As Integer = Val(vals(1))
            If vals(2) = "BY" Then
                fstyle = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(vali).Cells(valj).Style.font = fstyle
                myform.dg.Rows(vali).Cells(valj).Style.backcolor = Color.Yellow
            ElseIf vals(2) = "B" Then
                fstyle = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(vali).Cells(valj).Style.font = fstyle
            ElseIf vals(2) = "Y" Then

                myform.dg.Rows(vali).Cells(valj).Style.backcolor = Color.Yellow
            ElseIf vals(2) = "I" Then
                fstyle = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(vali).Cells(valj).Style.font = fstyle
            End If
        Next

        Dt_Par1.Dispose()
        Dt_Par2.Dispose()
        Dt_Par3.Dispose()
        Dt_Par4.Dispose()
        Dt_Par5.Dispose()
        Dt_Par6.Dispose()
        Dt_Par7.Dispose()
        Dt_Par8.Dispose()
        dt_par9.Dispose()
        ' The dialog is closed only here, after its grid values were last read, and the shared
        ' connection is closed last.
        SK_FrmCusparty.Close()
        JK_CloseProgressbar()
        con1.Close()
    End Sub

End Class
