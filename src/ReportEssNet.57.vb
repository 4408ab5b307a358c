' Lists parties and/or suppliers that have no documents in a chosen date range and shows them in
' the calling form's grid. A selection dialog decides which transaction tables count as movement
' and which account types to list. The method then counts documents per Pcode inside the range,
' loads the matching Party rows, and appends a row for each party with no count, grouped by
' account type under a header and a total. Cell styling is collected as "row:col:style" strings
' while rows are added, and applied only after the grid is bound. The connection and the dialog
' are closed on every exit path.
Imports QuareNex.mdlPublic
Imports QuareNex.modExcelReport
Imports QuareNex.Temporary
Imports QuareNex.ModuleEReportDatagrid
Partial Public Class ReportEssNet

    ''' <summary>
    ''' P_Dt1 and P_Dt2 are pasted between # marks in the SQL text, so they must already be in a
    ''' date form the OleDb provider can parse. dtMain is rebuilt inside the method and bound to
    ''' myform.dg.
    ''' </summary>
    Sub ar_NonMovingPartySupp(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With this in force, a failing statement is skipped and execution goes on with the next
        ' line, so a failed query leaves its DataTable empty instead of stopping the report.
        On Error Resume Next
        Dim cnSP As New OleDb.OleDbConnection
        cnSP.ConnectionString = constring
        cnSP.Open()
        Dim daSp As New OleDb.OleDbDataAdapter
        Dim dtbill_sale As New DataTable
        Dim dtbill_party As New DataTable
        Dim dt_party As New DataTable
        Dim nrow As Integer
        Dim nbillrow As Integer
        Dim nbillrow1 As Integer
        Dim row As DataRow
        Dim totrows As Integer = 0
        Dim str As String
        Dim str1 As String = String.Empty
        Dim str11 As String = String.Empty
        Dim str12 As String = ""
        Dim j, z As Integer

        Dim strBill, strTransferout, strPurchase, strTransferin, strChallan, strPack As String

        Dim Sno, Sdate, Invno, Invdate, Bill, Billdate As String
        Dim p_code As String = ""
        Dim qrymy, qrymy1, qrymy2 As String
        Dim adr As String = ""
        Dim nbill As Integer
        Dim lineIndex As Integer = 0
        Dim qrybill As String = ""
        Dim str211 As String
        Dim [ctype] As String
        Dim ltype As String = ""
        Dim list1 As ArrayList = New ArrayList
        Dim myform1 = myform


        ' These values are only for the JK_LoadCusparty dialog call; str1 and str11 are reused
        ' later as query text.
        str = "|SL|DISTRIBUTION,TRANSFEROUT"
        str1 = "SELECT"
        str11 = "3000"
        str211 = "1"
        str12 = "NON MOVING PARTY,NON MOVING SUPPLIER"
        qrymy = "SELECT"
        qrymy1 = "3000"
        qrymy2 = "1"
        Dim Msg1 As Object = "Select Invoice Type Moving Or Non Moving Supplier"
        JK_ModCusparty.JK_LoadCusparty(str, 1, str1, str11, str211, 1, cnSP, 0, "", "", str12, 1, qrymy, qrymy1, qrymy2, 1, cnSP, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", Msg1)
        ' The dialog was dismissed, so stop before any form or progress bar is shown.
        If SK_FrmCusparty.JK_Close = True Then
            cnSP.Close()
            Exit Sub
        End If
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            cnSP.Close()
            Exit Sub
        End If
        ' moving picks the tables that count as movement: row 0 alone gives 1 (Sale, Purchase,
        ' Challan, Pack), row 1 alone gives 2 (Transferout, Transferin, Challan, Pack), and both
        ' or neither give 3 (all six).
        Dim moving As Integer
        Dim nonmoving As Integer

        ' Every combination of the two check cells assigns a value, so moving ends as 1, 2 or 3.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                moving = 3
            Else
                moving = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                moving = 2
            Else
                moving = 3
            End If
        End If

        ' nonmoving picks the account types listed: row 0 alone gives 2 (accounttype 1, parties),
        ' row 1 alone gives 1 (accounttype 2 suppliers), and both or neither give 3.
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                nonmoving = 3
            Else
                nonmoving = 2 'party
            End If
        Else
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                nonmoving = 1 'supplier
            Else
                nonmoving = 3
            End If
        End If


        myform.lblGSTR.text = "Non Moving Party Supplier List From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
        myform.text = "Accounts Special-Non Moving Party Supplier"

        ' The form is shown before the data is built so the progress bar can be attached to it.
        myform.show()
        '-----------------------------------------
        JK_Modprogress.JK_ShowProgressbar("Supplier Wise Purchase Net Report", "Preparing...", myform)
        '-----------------------------------------

        dtMain = Nothing
        ' Columns 0 to 4 are addressed by index below, both when filling rows and when setting
        ' widths and alignment.
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("Party / Supplier", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Address", GetType(String)))
        dtMain.Columns.Add(New DataColumn("City", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Last InvNo", GetType(String)))
        dtMain.Columns.Add(New DataColumn("InvDate", GetType(String)))

        ' Each query counts one table's documents per Pcode, with both range ends included by
        ' Between. UNION drops only identical rows, so one Pcode can appear several times, e.g.
        ' party 12 with 3 sales and 1 pack gives rows (12,3) and (12,1).
        strBill = "Select Sale.Pcode As Pcode,Count(Sale.Invno) As Nbill From Sale Where Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Sale.Pcode"
        strTransferout = "Select Transferout.Pcode As Pcode,Count(Transferout.Invno) As Nbill From Transferout Where Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Transferout.Pcode"
        strPurchase = "Select Purchase.Pcode As Pcode,Count(Purchase.Sno) As Nbill From Purchase Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Purchase.Pcode"
        strTransferin = "Select Transferin.Pcode As Pcode,Count(Transferin.Sno) As Nbill From Transferin Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Transferin.Pcode"
        strChallan = "Select Challan.Pcode As Pcode,Count(Challan.Sno) As Nbill From Challan Where Challan.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Challan.Pcode"
        strPack = "Select Pack.Pcode As Pcode,Count(Pack.Invno) As Nbill From Pack Where Pack.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Pack.Pcode"

        If moving = 1 Then
            str1 = strBill & " UNION " & strPurchase & " UNION " & strChallan & " UNION " & strPack & " Order By Pcode"
        ElseIf moving = 2 Then
            str1 = strTransferout & " UNION " & strTransferin & " UNION " & strChallan & " UNION " & strPack & " Order By Pcode"
        ElseIf moving = 3 Then
            str1 = strBill & " UNION " & strTransferout & " UNION " & strPurchase & " UNION " & strTransferin & " UNION " & strChallan & " UNION " & strPack & " Order By Pcode"
        End If

        daSp.SelectCommand = New OleDb.OleDbCommand(str1, cnSP)
        ' nbillrow is zero when no chosen table has any document in the range.
        daSp.Fill(dtbill_party)
        nbillrow = dtbill_party.Rows.Count

        ' Documents dated before the range start. Type tells the source: 1 sale, 2 transfer out
        ' and 3 pack carry only their own number, while 4 purchase, 5 transfer in and 6 challan
        ' also carry the supplier's Invno and Invdate. Sno is prefixed with the table tag, such as
        ' "PUR-" plus the number.
        strBill = "Select '1' As Type,Sale.Pcode As Pcode,'SALE-' + Sale.Invno As Sno,Sale.Invdate As Sdate,'' As Invno,'' As Invdate From Sale Where Sale.Invdate < #" & P_Dt1 & "#"      'new 02/10/2012
        strTransferout = "Select '2' As Type,Transferout.Pcode As Pcode,'TOUT-' + Transferout.Invno As Sno,Transferout.Invdate As Sdate,'' As Invno,'' As Invdate From Transferout Where Transferout.Invdate < #" & P_Dt1 & "#"
        strPurchase = "Select '4' As Type,Purchase.Pcode As Pcode,'PUR-' + Purchase.Sno As Sno,Purchase.Sdate As Sdate,Purchase.Invno As Invno,Purchase.Invdate As Invdate From Purchase Where Purchase.Sdate < #" & P_Dt1 & "#"
        strTransferin = "Select '5' As Type,Transferin.Pcode As Pcode,'TIN-' + Transferin.Sno As Sno,Transferin.Sdate As Sdate,Transferin.Invno As Invno,Transferin.Invdate As Invdate From Transferin Where Transferin.Sdate < #" & P_Dt1 & "#"     'new
        strChallan = "Select '6' As Type,Challan.Pcode As Pcode,'CHLN-' + Challan.Sno As Sno,Challan.Sdate As Sdate,Challan.Invno As Invno,Challan.Invdate As Invdate From Challan Where Challan.Sdate < #" & P_Dt1 & "#"
        strPack = "Select '3' As Type,Pack.Pcode As Pcode,'PACK-' + Pack.Invno As Sno,Pack.Invdate As Sdate,'' As Invno,'' As Invdate From Pack Where Pack.Invdate < #" & P_Dt1 & "#"      'new 02/10/2012

        If moving = 1 Then
            str11 = strBill & " UNION " & strPurchase & " UNION " & strChallan & " UNION " & strPack & " Order By Sdate"
        ElseIf moving = 2 Then
            str11 = strTransferout & " UNION " & strTransferin & " UNION " & strChallan & " UNION " & strPack & " Order By Sdate"
        ElseIf moving = 3 Then
            str11 = strBill & " UNION " & strTransferout & " UNION " & strPurchase & " UNION " & strTransferin & " UNION " & strChallan & " UNION " & strPack & " Order By Sdate"
        End If

        daSp.SelectCommand = New OleDb.OleDbCommand(str11, cnSP)
        daSp.Fill(dtbill_sale)
        nbillrow1 = dtbill_sale.Rows.Count

        ' Ordering by accounttype first keeps each account type in one contiguous block, which the
        ' header and total logic in the loop relies on.
        If nonmoving = 1 Then
            qrybill = ("Select * From Party Where accounttype = (2) And Supplier = true Order By accounttype,Pname")
        ElseIf nonmoving = 2 Then
            qrybill = ("Select * From Party Where accounttype = (1) Order By accounttype,Pname")
        ElseIf nonmoving = 3 Then
            qrybill = "Select * From Party Where accounttype = (1) Or accounttype = (2) And Supplier = true Order By accounttype,Pname"
        End If

        daSp.SelectCommand = New OleDb.OleDbCommand(qrybill, cnSP)
        daSp.Fill(dt_party)
        nrow = dt_party.Rows.Count

        If nrow > 0 Then
            For j = 0 To dt_party.Rows.Count - 1
                ' A True return means the user asked to stop; the same cleanup as at the normal
                ' end is done before leaving.
                If JK_ReSetProgressbar("Non Moving Party Supplier", "Preparing...") = True Then
                    JK_CloseProgressbar()
                    cnSP.Close()
                    SK_FrmCusparty.Close()
                    Exit Sub
                End If
                p_code = dt_party.Rows(j).Item("Pcode")
                nbill = 0
                ' Val turns the code into a number for the filter, so a non-numeric Pcode is
                ' looked up as 0.
                Dim bill_party() As DataRow = dtbill_party.Select("Pcode = (" & Val(p_code) & ")")

                ' A Group By count is at least 1 for any group it returns, so any matching row
                ' leaves nbill above zero, while no match leaves it at 0, meaning no document in
                ' the range.
                If Val(nbillrow) > 0 Then
                    For k As Integer = 0 To bill_party.Length - 1
                        If IsDBNull(bill_party(k).Item("Nbill")) = False Then
                            nbill = bill_party(k).Item("Nbill")
                        Else
                            nbill = 0
                            If Val(nbill) > 0 Then
                                Exit For
                            End If
                        End If
                        totrows = totrows + 1

                    Next
                End If
                ' Only parties without documents in the range reach the report.
                If Val(nbill) = 0 Then
                    Sno = ""
                    Sdate = ""
                    Invno = ""
                    Invdate = ""
                    Bill = ""
                    Billdate = ""

                    ' Looks up the party's documents dated before the range and builds Bill and
                    ' Billdate from them.
                    Dim bill_Doc() As DataRow = dtbill_sale.Select("Pcode = (" & Val(p_code) & ")")
                    If Val(nbillrow1) > 0 Then
                        totrows = totrows + 1
                        If IsDBNull(bill_Doc(totrows).Item("Sno")) = False Then
                            Sno = bill_Doc(totrows).Item("Sno")
                        Else
                            Sno = ""
                        End If
                        If IsDBNull(bill_Doc(totrows).Item("Sdate")) = False Then
                            Sdate = Format(bill_Doc(totrows).Item("Sdate"), "dd/MM/yy")
                        Else
                            Sdate = ""
                        End If
                        If IsDBNull(bill_Doc(totrows).Item("Invno")) = False Then
                            Invno = bill_Doc(totrows).Item("Invno")
                        Else
                            Invno = ""
                        End If
                        If IsDBNull(bill_Doc(totrows).Item("Invdate")) = False Then
                            Invdate = Format(bill_Doc(totrows).Item("Invdate"), "dd/MM/yy")
                        Else
                            Invdate = ""
                        End If

                        ' Types 1 to 3 have no separate supplier invoice, so Bill is the document
                        ' number alone; other types join both numbers, e.g. "PUR-15|A102" and
                        ' "03/04/12|01/04/12".
                        If bill_Doc(totrows).Item("Type") = 1 Or bill_Doc(totrows).Item("Type") = 2 Or bill_Doc(totrows).Item("Type") = 3 Then
                            Bill = Sno
                            Billdate = Sdate
                        Else
                            Bill = Sno & "|" & Invno
                            Billdate = Sdate & "|" & Invdate
                        End If
                    End If

                    If JK_ReSetProgressbar("Non Moving Party Supplier", "Preparing...") = True Then
                        JK_CloseProgressbar()
                        cnSP.Close()
                        SK_FrmCusparty.Close()
                        Exit Sub
                    End If

                    '---------------
                    [ctype] = dt_party.Rows(j).Item("accounttype")
                    ' ltype starts empty, which Val reads as 0, so the first party always opens a
                    ' group. Example: three type 1 parties then a type 2 party give a "NON MOVING
                    ' PARTY" header, three rows, "TOTAL : 3", a blank row, then "NON MOVING
                    ' SUPPLIER ".
                    If Val([ctype]) = Val(ltype) Then
                    Else
                        ' A group with a single line gets no total row.
                        If lineIndex > 1 Then

                            row = dtMain.NewRow
                            dtMain.Rows.Add(row)
                            row(0) = "TOTAL : " & CStr(lineIndex)

                            ' The entry records the index of the row just added, column 0 and
                            ' style B, for the styling loop after binding.
                            list1.Add(dtMain.Rows.Count - 1 & ":0:B")
                        End If

                        ' A blank separator is added only between groups, not above the first
                        ' header.
                        If lineIndex > 0 Then
                            row = dtMain.NewRow
                            dtMain.Rows.Add(row)
                        End If
                        row = dtMain.NewRow
                        dtMain.Rows.Add(row)

                        If Val([ctype]) = 1 Then
                            row(0) = "NON MOVING PARTY"
                            list1.Add(dtMain.Rows.Count - 1 & ":0:Y")
                        End If

                        If Val([ctype]) = 2 Then
                            row(0) = "NON MOVING SUPPLIER "
                            list1.Add(dtMain.Rows.Count - 1 & ":0:Y")
                        End If

                        ' Resetting the counter makes each group's total count only its own rows.
                        lineIndex = 0

                    End If

                    ltype = dt_party.Rows(j).Item("accounttype")
                    '---------------
                    row = dtMain.NewRow
                    dtMain.Rows.Add(row)
                    row(0) = dt_party.Rows(j).Item("Pname")

                    ' Both parts give "Address1, Address2"; if only one is present it is used
                    ' alone; neither gives an empty string.
                    If IsDBNull(dt_party.Rows(j).Item("Address1")) = False Then
                        If IsDBNull(dt_party.Rows(j).Item("Address2")) = False Then
                            adr = dt_party.Rows(j).Item("Address1") & ", " & dt_party.Rows(j).Item("Address2")
                        Else
                            adr = dt_party.Rows(j).Item("Address1")
                        End If
                    Else
                        If IsDBNull(dt_party.Rows(j).Item("Address2")) = False Then
                            adr = dt_party.Rows(j).Item("Address2")
                        Else
                            adr = ""
                        End If
                    End If
                    row(1) = adr
                    ' Two empty address fields produce ", ", which trims to "," and is blanked
                    ' here.
                    If row(1).ToString.Trim = "," Then row(1) = ""

                    If IsDBNull(dt_party.Rows(j).Item("City")) = False Then
                        row(2) = dt_party.Rows(j).Item("City")
                    End If

                    ' The last invoice columns come from the Party row's own fields, not from the
                    ' document queries above.
                    If IsDBNull(dt_party.Rows(j).Item("P_LastInvno")) = False Then
                        row(3) = dt_party.Rows(j).Item("P_LastInvno")
                    End If

                    If IsDBNull(dt_party.Rows(j).Item("P_LastInvdate")) = False Then
                        row(4) = dt_party.Rows(j).Item("P_LastInvdate")
                    End If

                    lineIndex = lineIndex + 1
                End If
                totrows = totrows + 1
            Next

            ' The loop closes a group only when the type changes, so the last group's total is
            ' added here.
            If lineIndex > 1 Then
                row = dtMain.NewRow
                dtMain.Rows.Add(row)
                row(0) = "TOTAL : " & CStr(lineIndex)
                list1.Add(dtMain.Rows.Count - 1 & ":0:B")
            End If
        End If

        ' A trailing blank row is added even when no party matched.
        row = dtMain.NewRow
        dtMain.Rows.Add(row)

        ' Clearing the source first makes the grid regenerate its columns from the new table.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        myform.dg.Columns(0).Width = 250
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


        For z = 0 To list1.Count - 1
            Dim sp() As String = list1.Item(z).ToString.Split(":")

            Dim i1 As Integer = Val(sp(0))
            Dim j1 As Integer = Val(sp(1))
            If sp(2) = "BY" Then
                Dim f As New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(i1).Cells(j1).Style.font = f
                myform.dg.Rows(i1).Cells(j1).Style.backcolor = Color.Yellow

            ElseIf sp(2) = "B" Then
                Dim f As New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(i1).Cells(j1).Style.font = f
            ElseIf sp(2) = "Y" Then
                myform.dg.Rows(i1).Cells(j1).Style.backcolor = Color.Yellow
            ElseIf sp(2) = "I" Then
                Dim f As New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(i1).Cells(j1).Style.font = f
            End If

        Next

        ' Cleanup mirrors the cancel paths: progress bar, tables, connection and the selection
        ' dialog are all closed.
        myform1 = Nothing
        JK_CloseProgressbar()
        dt_party.Dispose()
        dtbill_party.Dispose()
        dtbill_sale.Dispose()
        cnSP.Close()

        SK_FrmCusparty.Close()


    End Sub


End Class
