' Lists the parties and suppliers that had no recorded transaction between P_Dt1 and P_Dt2, and
' shows them in a grid on myform. A selection dialog filled by JK_LoadCusparty is read through the
' two grids of SK_FrmCusparty. Those choices decide which transaction tables and which account
' types are checked. Three queries on one shared connection then fill per-party bill counts inside
' the range, transactions dated before it, and the party master. The loop keeps only masters with
' no positive count and writes them into dtMain, under a header per account type with a total
' line. Row styling is queued as "row:col:code" strings while rows are added, and is applied only
' after dtMain is bound to the grid.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    Public Sub ar_NonMovingPartySupp_g(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Int32 = 0)

        ' With this in force, every failing statement is skipped and execution resumes at the next
        ' one. A bad query or a missing column therefore leaves the affected table empty or the
        ' variable unchanged, instead of stopping the report.
        On Error Resume Next

        ' One connection serves the dialog call and all three queries. It is closed together with
        ' SK_FrmCusparty on cancel and at the end.
        Dim oconSp As New OleDbConnection
        oconSp.ConnectionString = constring
        oconSp.Open()
        ' The same adapter is reused for every query by replacing its SelectCommand, and each Fill
        ' goes into its own table.
        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable
        Dim dtP As New DataTable
        Dim dtM As New DataTable

        Dim nCnt As Integer
        Dim dr As DataRow
        Dim strAddress As String
        Dim cus1 As String
        Dim cus2 As String
        Dim cus3 As String
        Dim cus4 As String
        Dim cus5 As String
        Dim cus6 As String
        Dim cus7 As String
        Dim cus8 As String
        Dim sql1 As String = String.Empty
        Dim sql2 As String = String.Empty
        Dim removeTrans As Integer
        Dim PartyType As Integer
        Dim sql_party As String = ""

        Dim nBillCnt As Integer
        Dim Pcode As String
        Dim NBill As Integer
        Dim nRowcnt As Integer
        Dim nBillRow As Integer
        Dim drBill() As DataRow
        Dim drTrans() As DataRow

        Dim SqlSale As String
        Dim SqlTrOut As String
        Dim SqlPurchase As String
        Dim SqlTrIn As String
        Dim SqlChallan As String
        Dim SqlPack As String
        Dim SnoN As String
        Dim SdateN As String
        Dim SnoNP As String = ""
        Dim SdateNP As String = ""
        Dim InvNoNP As String = ""
        Dim InvDateNP As String = ""
        Dim catType As String = ""
        Dim catTypeP As String = ""
        Dim TotRowCol As Integer
        Dim nCnt1 As Integer
        Dim TotNumbers As Integer = 0
        Dim myfont As Font

        Dim Arraylineindex As Integer
        Dim myarraylist As New ArrayList
        Dim myparentform = myform


        cus2 = "|SL|DISTRIBUTION,TRANSFEROUT"
        cus1 = "SELECT"
        cus3 = "3000"
        cus4 = "1"

        cus5 = "NON MOVING PARTY,NON MOVING SUPPLIER"
        cus6 = "SELECT"
        cus7 = "3000"
        cus8 = "1"

        Dim msg1 = "Select Invoice Type Moving Or Non Moving Supplier"

        JK_ModCusparty.JK_LoadCusparty(cus2, 1, cus1, cus3, cus4, 1, oconSp, 0, "", "", cus5, 1, cus6, cus7, cus8, 1, oconSp, "", 0, "", "", "", 0, Nothing, _
        "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", msg1)

        ' When the dialog reports JK_Close, the connection and the dialog are closed and no report
        ' is built.
        If SK_FrmCusparty.JK_Close = True Then
            oconSp.Close()
            SK_FrmCusparty.Close()
            Exit Sub
        End If

        ' An empty first grid leaves no choice to read, so the method stops before anything is
        ' shown.
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            Exit Sub
        End If

        ' Rows 0 and 1 of the first grid each carry a checkbox in column 0. Only row 0 checked
        ' gives 1 (Sale and Purchase), only row 1 gives 2 (Transferout and Transferin), and both
        ' or neither give 3, which uses all four. Challan and Pack are queried in every case.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                removeTrans = 3
            Else
                removeTrans = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                removeTrans = 2
            Else
                removeTrans = 3
            End If
        End If

        ' The second grid follows the same pattern: only row 0 gives 2 (account type 1), only row
        ' 1 gives 1 (account type 2 flagged as supplier), and both or neither give 3.
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                PartyType = 3 ' both party and Supplier
            Else
                PartyType = 2 'only Partys
            End If
        Else
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                PartyType = 1 'only Suppliers
            Else
                PartyType = 3
            End If
        End If

        ' The heading dates come from JK_ModCommonForAll.cdt1 and cdt2, not from the cddt1 and
        ' cddt2 parameters.
        myform.lblGSTR.text = "Non Moving Party Supplier List From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")
        myform.text = "Accounts Special-Non Moving Party Supplier"
        myform.show()
        JK_ShowProgressbar("Supplier Wise Purchase Net Report", "Preparing...", myform, 0, 0, "")

        ' dtMain is a ByVal parameter, so this new table replaces only the local reference. The
        ' result reaches the screen through the grid's DataSource. Its five string columns match
        ' the five grid columns sized below.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("Party / Supplier", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Address", GetType(String)))
        dtMain.Columns.Add(New DataColumn("City", GetType(String)))
        dtMain.Columns.Add(New DataColumn("Last InvNo", GetType(String)))
        dtMain.Columns.Add(New DataColumn("InvDate", GetType(String)))

        ' Each query counts documents per Pcode within the range. The dates are placed inside #
        ' delimiters as Access-style date literals, so P_Dt1 and P_Dt2 must already be text the
        ' provider reads as a date.
        SqlSale = "Select Sale.Pcode As Pcode,Count(Sale.Invno) As Nbill From Sale Where Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Sale.Pcode"
        SqlTrOut = "Select Transferout.Pcode As Pcode,Count(Transferout.Invno) As Nbill From Transferout Where Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Transferout.Pcode"
        SqlPurchase = "Select Purchase.Pcode As Pcode,Count(Purchase.Sno) As Nbill From Purchase Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Purchase.Pcode"
        SqlTrIn = "Select Transferin.Pcode As Pcode,Count(Transferin.Sno) As Nbill From Transferin Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Transferin.Pcode"
        SqlChallan = "Select Challan.Pcode As Pcode,Count(Challan.Sno) As Nbill From Challan Where Challan.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Challan.Pcode"
        SqlPack = "Select Pack.Pcode As Pcode,Count(Pack.Invno) As Nbill From Pack Where Pack.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Pack.Pcode"


        ' UNION merges the per-table counts, so one Pcode can appear in several rows. Identical
        ' rows from two tables collapse into one, which is harmless because later code only asks
        ' whether any count is positive.
        If removeTrans = 1 Then
            sql1 = SqlSale & " UNION " & SqlPurchase & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Pcode"
        ElseIf removeTrans = 2 Then
            sql1 = SqlTrOut & " UNION " & SqlTrIn & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Pcode"
        ElseIf removeTrans = 3 Then
            sql1 = SqlSale & " UNION " & SqlTrOut & " UNION " & SqlPurchase & " UNION " & SqlTrIn & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Pcode"
        End If

        da.SelectCommand = New OleDbCommand(sql1, oconSp)
        da.Fill(dtP)
        nBillCnt = dtP.Rows.Count


        ' These queries return transactions dated before the range, each tagged with a Type code
        ' and a prefixed document number such as SALE- or PUR-; '+' joins text in this SQL
        ' dialect. Sales, transfer-outs and packs return empty invoice fields, while the others
        ' return their own Invno and Invdate.
        SqlSale = "Select '1' As Type,Sale.Pcode As Pcode,'SALE-' + Sale.Invno As Sno,Sale.Invdate As Sdate,'' As Invno,'' As Invdate From Sale Where Sale.Invdate < #" & P_Dt1 & "#"
        SqlTrOut = "Select '2' As Type,Transferout.Pcode As Pcode,'TOUT-' + Transferout.Invno As Sno,Transferout.Invdate As Sdate,'' As Invno,'' As Invdate From Transferout Where Transferout.Invdate < #" & P_Dt1 & "#"
        SqlPurchase = "Select '4' As Type,Purchase.Pcode As Pcode,'PUR-' + Purchase.Sno As Sno,Purchase.Sdate As Sdate,Purchase.Invno As Invno,Purchase.Invdate As Invdate From Purchase Where Purchase.Sdate < #" & P_Dt1 & "#"
        SqlTrIn = "Select '5' As Type,Transferin.Pcode As Pcode,'TIN-' + Transferin.Sno As Sno,Transferin.Sdate As Sdate,Transferin.Invno As Invno,Transferin.Invdate As Invdate From Transferin Where Transferin.Sdate < #" & P_Dt1 & "#"
        SqlChallan = "Select '6' As Type,Challan.Pcode As Pcode,'CHLN-' + Challan.Sno As Sno,Challan.Sdate As Sdate,Challan.Invno As Invno,Challan.Invdate As Invdate From Challan Where Challan.Sdate < #" & P_Dt1 & "#"
        SqlPack = "Select '3' As Type,Pack.Pcode As Pcode,'PACK-' + Pack.Invno As Sno,Pack.Invdate As Sdate,'' As Invno,'' As Invdate From Pack Where Pack.Invdate < #" & P_Dt1 & "#"

        ' Ordering by Sdate puts each party's latest earlier transaction last in any Select on
        ' Pcode made against dt.
        If removeTrans = 1 Then
            sql2 = SqlSale & " UNION " & SqlPurchase & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Sdate"
        ElseIf removeTrans = 2 Then
            sql2 = SqlTrOut & " UNION " & SqlTrIn & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Sdate"
        ElseIf removeTrans = 3 Then

            sql2 = SqlSale & " UNION " & SqlTrOut & " UNION " & SqlPurchase & " UNION " & SqlTrIn & " UNION " & SqlChallan & " UNION " & SqlPack & " Order By Sdate"
        End If

        da.SelectCommand = New OleDbCommand(sql2, oconSp)
        da.Fill(dt)
        nRowcnt = dt.Rows.Count

        ' In the combined query AND binds tighter than OR, so it reads as account type 1, or
        ' account type 2 with Supplier set. Ordering by accounttype first keeps each type
        ' contiguous, which the header and total logic below relies on.
        If PartyType = 1 Then
            sql_party = "Select * From Party Where accounttype = (2) And Supplier = true Order By accounttype,Pname"
        ElseIf PartyType = 2 Then
            sql_party = "Select * From Party Where accounttype = (1) Order By accounttype,Pname"
        ElseIf PartyType = 3 Then
            sql_party = "Select * From Party Where accounttype = (1) Or accounttype = (2) And Supplier = true Order By accounttype,Pname"

        End If

        da.SelectCommand = New OleDbCommand(sql_party, oconSp)
        da.Fill(dtM)

        nCnt1 = dtM.Rows.Count

        ' The blank row added here leads the report. With no masters at all, the grid shows only
        ' the trailing blank row added after this block.
        If nCnt1 > 0 Then
            dr = dtMain.NewRow
            dtMain.Rows.Add(dr)

            TotRowCol = TotRowCol + 1

            For nCnt = 0 To dtM.Rows.Count - 1

                ' When the progress call returns True, the method closes the connection and the
                ' dialog and leaves without binding the grid.
                If JK_ReSetProgressbar("Non Moving Party Supplier", "Preparing...", 0, 0, "", -1) = True Then
                    oconSp.Close()
                    SK_FrmCusparty.Close()
                    Exit Sub
                End If

                Pcode = dtM.Rows(nCnt)!Pcode

                NBill = 0
                ' Val turns the code into a number, so the filter text reads, for example, Pcode =
                ' (42).
                drBill = dtP.Select("Pcode = (" & Val(Pcode) & ")")
                If Val(nBillCnt) > 0 Then
                    ' NBill keeps the first positive count found. It stays 0 only when no row
                    ' matches or every matching count is null or zero, and only then is the master
                    ' treated as non-moving. For example, matching counts of 0 and 3 give NBill 3,
                    ' so the master is skipped.
                    For nBillRow = 0 To drBill.Length - 1

                        If Not IsDBNull(drBill(nBillRow)!Nbill) Then
                            NBill = drBill(nBillRow)!Nbill
                        Else
                            NBill = 0
                        End If
                        If Val(NBill) > 0 Then
                            Exit For
                        End If

                        TotRowCol = TotRowCol + 1
                    Next nBillRow
                End If

                If Val(NBill) = 0 Then

                    SnoNP = ""
                    SdateNP = ""
                    InvNoNP = ""
                    InvDateNP = ""
                    SnoN = ""
                    SdateN = ""
                    drTrans = dt.Select("Pcode = (" & Val(Pcode) & ")")
                    ' The last matching row is the party's most recent transaction before P_Dt1,
                    ' because dt is ordered by Sdate.
                    If Val(nRowcnt) > 0 And drTrans.Length > 0 Then

                        TotRowCol = drTrans.Length - 1

                        If Not IsDBNull(drTrans(TotRowCol)!Sno) Then
                            SnoNP = drTrans(TotRowCol)!Sno
                        Else
                            SnoNP = ""
                        End If

                        If Not IsDBNull(drTrans(TotRowCol)!Sdate) Then
                            SdateNP = Format(drTrans(TotRowCol)!Sdate, "dd/MM/yy")

                        Else
                            SdateNP = ""
                        End If

                        If Not IsDBNull(drTrans(TotRowCol)!Invno) Then
                            InvNoNP = drTrans(TotRowCol)!Invno
                        Else
                            InvNoNP = ""
                        End If

                        If Not IsDBNull(drTrans(TotRowCol)!Invdate) Then
                            InvDateNP = Format(drTrans(TotRowCol)!Invdate, "dd/MM/yy")
                        Else
                            InvDateNP = ""
                        End If

                        If drTrans(TotRowCol)!Type = 1 Or drTrans(TotRowCol)!Type = 2 Or drTrans(TotRowCol)!Type = 3 Then

                            SnoN = SnoNP
                            SdateN = SdateNP
                        Else

                            SnoN = SnoNP & "|" & InvNoNP
                            SdateN = SdateNP & "|" & InvDateNP

                        End If

                    End If

                    If JK_ReSetProgressbar("Non Moving Party Supplier", "Preparing...", 0, 0, "", -1) = True Then
                        oconSp.Close()
                        SK_FrmCusparty.Close()
                        Exit Sub
                    End If


                    catType = dtM.Rows(nCnt)!accounttype

                    ' A header opens whenever the account type differs from that of the previously
                    ' kept master, so masters skipped as moving never start or break a group.
                    If Val(catType) <> Val(catTypeP) Then

                        ' On a type change the previous group is closed first. It gets a TOTAL row
                        ' only when it held more than one entry, then a blank spacer if it held
                        ' any. Example: 3 parties then 2 suppliers give a party header, 3 rows,
                        ' TOTAL : 3, a blank row, a supplier header, 2 rows, and TOTAL : 2 after
                        ' the loop.
                        If TotNumbers > 1 Then


                            dr = dtMain.NewRow
                            dtMain.Rows.Add(dr)
                            dr(0) = "TOTAL : " & TotNumbers

                            ' The stored index is that of the row just added, which is also its
                            ' grid row once dtMain is bound in the same order. Code B later makes
                            ' that cell bold.
                            myarraylist.Add(dtMain.Rows.Count - 1 & ":0" & ":" & "B")


                        End If
                        If TotNumbers > 0 Then
                            dr = dtMain.NewRow
                            dtMain.Rows.Add(dr)
                        End If
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)

                        If Val(catType) = 1 Then
                            dr(0) = "NON MOVING PARTY"
                            ' Code Y later gives the header cell a yellow background.
                            myarraylist.Add(dtMain.Rows.Count - 1 & ":0" & ":" & "Y")
                        End If

                        If Val(catType) = 2 Then
                            dr(0) = "NON MOVING SUPPLIER "
                            myarraylist.Add(dtMain.Rows.Count - 1 & ":0" & ":" & "Y")
                        End If

                        TotNumbers = 0

                    End If

                    ' The type is recorded only for kept masters, since this line sits inside the
                    ' non-moving branch.
                    catTypeP = dtM.Rows(nCnt)!accounttype


                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)


                    dr(0) = dtM.Rows(nCnt)!Pname
                    ' Address1 and Address2 are joined with ", " when both exist. Either one alone
                    ' is used as is, and when both are null the address is an empty string.
                    If Not IsDBNull(dtM.Rows(nCnt)!Address1) Then
                        If Not IsDBNull(dtM.Rows(nCnt)!Address2) Then
                            strAddress = dtM.Rows(nCnt)!Address1 & ", " & dtM.Rows(nCnt)!Address2
                        Else
                            strAddress = dtM.Rows(nCnt)!Address1
                        End If
                    Else
                        If Not IsDBNull(dtM.Rows(nCnt)!Address2) Then
                            strAddress = dtM.Rows(nCnt)!Address2
                        Else
                            strAddress = ""
                        End If

                    End If

                    dr(1) = strAddress

                    If Not IsDBNull(dtM.Rows(nCnt)!City) Then
                        dr(2) = dtM.Rows(nCnt)!City
                    End If

                    ' The last invoice number and date are copied from the master's own
                    ' P_LastInvno and P_LastInvdate fields as stored, without date formatting.
                    If Not IsDBNull(dtM.Rows(nCnt)!P_LastInvno) Then
                        dr(3) = dtM.Rows(nCnt)!P_LastInvno
                    End If

                    If Not IsDBNull(dtM.Rows(nCnt)!P_LastInvdate) Then
                        dr(4) = dtM.Rows(nCnt)!P_LastInvdate
                    End If

                    ' TotNumbers counts the kept masters of the current group and is reset at each
                    ' header.
                    TotNumbers = TotNumbers + 1

                End If

                TotRowCol = TotRowCol + 1

            Next nCnt

            ' The last group gets its TOTAL here, because no later type change closes it. A group
            ' with a single entry gets none.
            If TotNumbers > 1 Then

                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                dr(0) = "TOTAL : " & TotNumbers

                myarraylist.Add(dtMain.Rows.Count - 1 & ":0" & ":" & "B")


            End If


        End If

        ' A blank row always ends the table, whether or not any master was listed.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        ' Clearing DataSource first makes the grid rebuild its columns from the new table before
        ' widths and alignment are set by index.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        For Arraylineindex = 0 To myarraylist.Count - 1
            Dim arraylinevalue1() As String = myarraylist.Item(Arraylineindex).ToString.Split(":"c)
            Dim LineRowIndex As Integer = Val(arraylinevalue1(0))
            Dim LineColIndex As Integer = Val(arraylinevalue1(1))

            If arraylinevalue1(2) = "BY" Then
                myfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(LineRowIndex).Cells(LineColIndex).Style.font = myfont
                myform.dg.Rows(LineRowIndex).Cells(LineColIndex).Style.backcolor = Color.Yellow


            ElseIf arraylinevalue1(2) = "B" Then
                myfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(LineRowIndex).Cells(LineColIndex).Style.font = myfont

            ElseIf arraylinevalue1(2) = "Y" Then

                myform.dg.Rows(LineRowIndex).Cells(LineColIndex).Style.backcolor = Color.Yellow

            ElseIf arraylinevalue1(2) = "I" Then
                myfont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(LineRowIndex).Cells(LineColIndex).Style.font = myfont

            End If
        Next



        ' Cleanup hides the progress display, disposes the three working tables and closes the
        ' connection and the dialog. dtMain is left alive because the grid still displays it.
        myparentform = Nothing
        JK_CloseProgressbar()

        dtM.Dispose()
        dtP.Dispose()
        dt.Dispose()
        oconSp.Close()
        SK_FrmCusparty.Close()

    End Sub

End Class
