' Builds a sale report, bill by bill and grouped by doctor then party, in the grid of a form the
' caller supplies. It first shows a selection dialog through JK_LoadCusparty, then reads the
' chosen doctors, parties and invoice types back from the three grids of SK_FrmCusparty. From
' those choices it builds an OLE DB UNION query over Sale, Transferout or both. It walks the
' sorted result once, writing heading, invoice and subtotal rows into a new five-column DataTable
' and noting in aryboldvariable which cells need styling. After the table is bound to myform.dg,
' those notes are applied to the grid's cells, and the connection, dialog and progress bar are
' closed.
Imports System.Data
Imports System.Data.SqlClient
Imports DateTimePickerCustom
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Drawing
Imports QuareNex.SK_RepFunctions

Partial Public Class ReportEssNet

    ''' <summary>
    ''' The caller's form must expose lblGSTR, dg, text and show(). P_Dt1 and P_Dt2 go into the SQL,
    ''' while cddt1 and cddt2 only appear in the caption. Any value passed in dtMain is dropped and
    ''' replaced below.
    ''' </summary>
    Sub ar_DoctorSalePartyBillWise_200320(myform As Object, constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional RptMenuPath As String = "", Optional RptLegend As String = "", Optional letterformat As Integer = 0)
        ' Any failing statement is skipped and the next one runs. For example, if the query fails,
        ' myTable stays empty and the report shows only its blank rows.
        On Error Resume Next
        Dim strSql As String
        Dim cn As OleDbConnection
        cn = New OleDbConnection
        cn.ConnectionString = constring
        cn.Open()

        Dim strKey As String
        Dim CompTotal As Double
        Dim srNo As Integer
        Dim lngparty As Double
        Dim SubTotal As Double
        Dim lngSubCount As Integer
        Dim lngSub1Count As Integer
        Dim dSecretKey As Double
        Dim Mtype As Integer
        Dim i As Integer
        Dim prevDoctor As String = ""
        Dim prevparty As String = ""
        Dim lngDoctorCount As Double
        Dim lngMainCount As Integer
        Dim strMain As String
        Dim prevMain As String = ""
        Dim strCondition As String = ""
        Dim strCondition1 As String = ""
        Dim prevCondition As String = ""
        Dim prevCondition1 As String = ""
        Dim Frm_Criteria As String = ""
        Dim Frm_Catg As String = ""
        Dim cnt As Integer
        Dim myTable As DataTable
        myTable = New DataTable
        Dim DA As New OleDbDataAdapter
        Dim dR As DataRow
        Dim stDate, uptoDate As String
        Dim chek As String = String.Empty
        Dim rptfnm As String

        Dim Doctor As String = ""
        Dim DoctorItemno As String = ""
        Dim Doctorfld As String = ""
        Dim Doctorfldsizes As String = ""
        Dim Doctorfldalign As String = ""

        Dim Party As String = ""
        Dim Partyitemno As String = ""
        Dim Partyfld As String = ""
        Dim Partyfldsizes As String = ""
        Dim Partyfldalign As String = ""

        Dim CatFld As String = ""
        Dim CatHead As String = ""
        Dim CatSizes As String = ""
        Dim CatAlign As String = ""

        Dim LastDat As String = ""

        Dim MainHeader As String = ""
        Dim MainHeadersizes As String = ""
        Dim MainHeaderalign As String = ""

        Dim aryboldvariable As New ArrayList

        Dim custType10 As String

        Doctor = "Select PNAME,SNO From Doctor ORDER BY PNAME"
        DoctorItemno = "DOCTOR NAME, D NO"
        Doctorfldsizes = "3000,1000"
        Doctorfldalign = "1,1"

        ' The party list is the union of parties that appear on any Sale or Transferout row, so a
        ' party with no invoices in either table is never offered.
        Party = "Select Distinct Party.Pname As Party,PARTY.PCODE From Sale INNER JOIN Party On Sale.Pcode = Party.Pcode UNION Select Distinct Party.Pname As Party,PARTY.PCODE From Transferout INNER JOIN Party On Transferout.Pcode = Party.Pcode Order By Party"
        Partyitemno = "PARTY NAME, PCODE"
        Partyfldsizes = "3000,1000"
        Partyfldalign = "1,1"

        CatFld = "|SL|SALE,TRANSFEROUT"
        CatHead = "SELECT INVOICE TYPE"
        CatSizes = "2000"
        CatAlign = "1"

        Frm_Criteria = "Invoice Type Doctor Or Party Wise Selection"

        ' The same open connection serves all three selection lists. The dialog must have closed
        ' before SK_FrmCusparty's grids are read below.
        JK_LoadCusparty(Doctor, 0, DoctorItemno, Doctorfldsizes, Doctorfldalign, 1, cn, 0, "", "", Party, 0, Partyitemno, Partyfldsizes, Partyfldalign, 1, cn, CatFld, 1, CatHead, CatSizes, CatAlign, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", Frm_Criteria)

        ' When the dialog reports JK_Close, nothing is queried and the connection is released
        ' before leaving.
        If SK_FrmCusparty.JK_Close = True Then
            cn.Close()
            Exit Sub
        End If

        Dim Custom_type1 As Integer

        ' Row 0 of the type grid leads to the Sale queries and row 1 to Transferout. Only row 0
        ' gives 1, only row 1 gives 2, and both or neither give 3 (both tables).
        If SK_FrmCusparty.DataGridView3.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True Then
                Custom_type1 = 3
            Else
                Custom_type1 = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True Then
                Custom_type1 = 2
            Else
                Custom_type1 = 3
            End If
        End If

        Dim cntCheck As Integer
        Dim strDoctorno As String = ""
        Dim strPartyno As String = ""
        cntCheck = 0

        Dim tcnt As Integer
        Dim i3 As Integer
        ' Column 2 of each ticked doctor row is joined with commas into the list for "Doctor.SNO
        ' In (...)". If ticked rows hold 4 and 7, the list is "4,7".
        For i = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                If strDoctorno = "" Then
                    strDoctorno = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    strDoctorno = strDoctorno & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If

                tcnt = tcnt + 1
                cntCheck = cntCheck + 1
            End If
        Next i
        ' If no doctor is ticked, every row is taken, so an empty choice means all doctors. If the
        ' grid itself is empty, the list stays "", the IN clause is empty and the query yields no
        ' rows.
        If cntCheck = 0 Then
            For i3 = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                If strDoctorno = "" Then
                    strDoctorno = SK_FrmCusparty.DataGridView1.Rows(i3).Cells(2).Value
                Else
                    strDoctorno = strDoctorno & "," & SK_FrmCusparty.DataGridView1.Rows(i3).Cells(2).Value
                End If
                tcnt = tcnt + 1
            Next i3
        End If

        Dim i1 As Integer
        cntCheck = 0
        For i = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                If strPartyno = "" Then
                    strPartyno = SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                Else
                    strPartyno = strPartyno & "," & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                End If

                tcnt = tcnt + 1
                cntCheck = cntCheck + 1
            End If
        Next i
        ' Parties follow the same rule: no tick means every party row goes into the list.
        If cntCheck = 0 Then
            For i1 = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
                If strPartyno = "" Then
                    strPartyno = SK_FrmCusparty.DataGridView2.Rows(i1).Cells(2).Value
                Else
                    strPartyno = strPartyno & "," & SK_FrmCusparty.DataGridView2.Rows(i1).Cells(2).Value
                End If
                tcnt = tcnt + 1
            Next i1
        End If

        myform.lblGSTR.text = "Doctor/Party Wise Sale Report From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
        myform.text = "Doctor/Party Wise Sale Report"
        myform.show()
        ' dtMain is passed ByVal, so only the local reference changes. The grid receives the new
        ' table through DataSource further down.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("PARTY / REF BY / INV NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("INV DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PATIENT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("GROSS", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REMARKS", GetType(String)))

        JK_ShowProgressbar("Reff By Report Bill Wise", "Preparing...", myform, 0, 0, "")

        ' When JK_ReSetProgressbar returns True, the method closes the connection and stops. This
        ' check is repeated for every result row.
        If JK_ReSetProgressbar("Reff By Report Bill Wise", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub

        Dim SqlQry1 As String
        Dim SqlQry2 As String
        Dim SqlQry3 As String
        Dim SqlFinalQry As String
        SqlQry1 = ""
        SqlQry2 = ""
        SqlQry3 = ""
        SqlFinalQry = ""

        ' SqlQry1 heads every UNION below, and in the transfer-only one "1 = 0" leaves it without
        ' rows. UNION drops identical rows across the parts.
        ' Dates go between # marks, so P_Dt1 and P_Dt2 must already be in a date form the OLE
        ' DB provider accepts.
        SqlQry1 = "SELECT Doctor.pname As Doctor,Party.Pname As Party,Sale.Type + '-' + Sale.Invno As Invno,Len(Sale.Invno) As Linv,Sale.Invdate As Invdate,Sale.Address1 As Patient,Sale.Gross As Gross,Sale.Remarks As Remarks FROM (sale INNER JOIN Doctor ON sale.Doctorno = Doctor.Sno) INNER JOIN Party On Sale.Pcode = Party.Pcode Where Doctor.SNO In (" & strDoctorno & ") And Party.PCODE In (" & strPartyno & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Sale.Doctorno = 0"
        ' A UNION takes its column names from its first SELECT. The "Remarks" name read later
        ' therefore comes from the alias in SqlQry1, not from this part.
        SqlQry2 = "SELECT Doctor.pname As Doctor,Party.Pname As Party,Sale.Type + '-' + Sale.Invno As Invno,Len(Sale.Invno) As Linv,Sale.Invdate As Invdate,Sale.Address1 As Patient,Sale.Gross As Gross,Sale.Remarks FROM (sale INNER JOIN Doctor ON sale.Doctorno = Doctor.Sno) INNER JOIN Party On Sale.Pcode = Party.Pcode Where Doctor.SNO In (" & strDoctorno & ") And Party.PCODE In (" & strPartyno & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        SqlQry3 = "SELECT Doctor.pname As Doctor,Party.Pname As Party,Transferout.Type + '-' + Transferout.Invno As Invno,Len(Transferout.Invno) As Linv,Transferout.Invdate As Invdate,Transferout.Address1 As Patient,Transferout.Gross As Gross,Transferout.Remarks FROM (Transferout INNER JOIN Doctor ON Transferout.Doctorno = Doctor.Sno) INNER JOIN Party On Transferout.Pcode = Party.Pcode Where Doctor.SNO In (" & strDoctorno & ") And Party.PCODE In (" & strPartyno & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

        ' Sorting by Linv before Invno orders invoice numbers by length first. For example, Invno
        ' 9 (Linv 1) comes before Invno 10 (Linv 2), instead of "10" sorting before "9" as text.
        If Custom_type1 = 1 Then
            SqlFinalQry = SqlQry1 & " UNION " & SqlQry2 & " Order By Doctor,Party,Invdate,Linv,Invno"
        ElseIf Custom_type1 = 2 Then
            SqlFinalQry = SqlQry1 & " And 1 = 0 UNION " & SqlQry3 & " Order By Doctor,Party,Invdate,Linv,Invno"
        ElseIf Custom_type1 = 3 Then
            SqlFinalQry = SqlQry1 & " UNION " & SqlQry2 & " UNION " & SqlQry3 & " Order By Doctor,Party,Invdate,Linv,Invno"
        End If

        DA.SelectCommand = New OleDbCommand(SqlFinalQry, cn)
        ' Fill reads every matching row into myTable at once. The loop below only walks that table
        ' and sends no more SQL.
        DA.Fill(myTable)

        srNo = 0

        ' A blank first row is added. Every style tag records dtMain.Rows.Count - 1 as it is at
        ' that moment, so grid row indices include this spacer.
        dR = dtMain.NewRow
        dtMain.Rows.Add(dR)

        If myTable.Rows.Count > 0 Then

            For cnt = 0 To myTable.Rows.Count - 1

                If JK_ReSetProgressbar("Reff By Report Bill Wise", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub

                strCondition = myTable.Rows(cnt).Item("Doctor")

                ' A change of doctor first closes the previous doctor's groups. The rows after a
                ' doctor change are, in order: the last party's total, the doctor total, a spacer
                ' row and the new doctor heading in yellow.
                If strCondition <> prevCondition Then

                    ' A party total is written only when the party had more than one invoice. A
                    ' single invoice would just repeat its own line.
                    If lngSub1Count > 1 Then
                        dR = dtMain.NewRow
                        dtMain.Rows.Add(dR)

                        dR(0) = "Total :"
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                        dR(3) = Format(Val(SubTotal), "########0.00")
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:B")
                    End If

                    ' A doctor total appears only when the doctor had two or more parties. With
                    ' one party, that party's total already shows the same sum.
                    If lngSubCount > 1 Then
                        dR = dtMain.NewRow
                        dtMain.Rows.Add(dR)
                        dR(0) = "DOCTOR TOTAL"
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                        dR(3) = Format(Val(lngDoctorCount), "########0.00")
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:B")
                    End If

                    If lngSubCount > 0 Then
                        dR = dtMain.NewRow
                        dtMain.Rows.Add(dR)
                    End If

                    dR = dtMain.NewRow
                    dtMain.Rows.Add(dR)
                    dR(0) = myTable.Rows(cnt).Item("Doctor")
                    aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:Y")

                    ' Resetting lngSub1Count here stops the party-change block just below from
                    ' writing the previous party's total a second time.
                    lngSub1Count = 0
                    lngSubCount = 0
                    SubTotal = 0
                    lngDoctorCount = 0
                    lngMainCount = lngMainCount + 1

                    ' Clearing prevCondition1 forces a party heading under the new doctor, even
                    ' when the party name matches the last party of the previous doctor.
                    strCondition1 = ""
                    prevCondition1 = ""

                End If

                prevCondition = myTable.Rows(cnt).Item("Doctor")
                strCondition1 = myTable.Rows(cnt).Item("Party")

                If strCondition1 <> prevCondition1 Then

                    If lngSub1Count > 1 Then
                        dR = dtMain.NewRow
                        dtMain.Rows.Add(dR)

                        dR(0) = "Total :"
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                        dR(3) = Format(Val(SubTotal), "########0.00")
                        aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:B")
                    End If

                    ' Party headings are tagged bold only. Doctor headings and the grand total are
                    ' tagged yellow.
                    dR = dtMain.NewRow
                    dtMain.Rows.Add(dR)
                    dR(0) = myTable.Rows(cnt).Item("Party")
                    aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                    lngSub1Count = 0
                    SubTotal = 0
                    lngSubCount = lngSubCount + 1

                End If
                prevCondition1 = myTable.Rows(cnt).Item("Party")


                dR = dtMain.NewRow
                dtMain.Rows.Add(dR)

                ' Each cell is filled only if its source value is non-empty, so missing values
                ' leave the cell blank.
                If myTable.Rows(cnt).Item("Invno") <> "" Then dR(0) = myTable.Rows(cnt).Item("Invno")

                If myTable.Rows(cnt).Item("Invdate").ToString <> "" Then dR(1) = Format(myTable.Rows(cnt).Item("Invdate"), "dd/MM/yy")

                If myTable.Rows(cnt).Item("Patient") <> "" Then dR(2) = myTable.Rows(cnt).Item("Patient")

                ' Gross is shown with two decimals and no grouping, so 1234.5 becomes "1234.50".
                If myTable.Rows(cnt).Item("Gross").ToString <> "" Then dR(3) = Format(myTable.Rows(cnt).Item("Gross"), "########0.00")

                ' All three running totals add the formatted cell text through Val, so a blank
                ' Gross adds 0. For example, invoices of 100, 200 and 50 give a party total of
                ' 350.00.
                SubTotal = Val(SubTotal) + Val(dR(3))
                lngDoctorCount = Val(lngDoctorCount) + Val(dR(3))
                CompTotal = Val(CompTotal) + Val(dR(3))

                If myTable.Rows(cnt).Item("Remarks") <> "" Then dR(4) = myTable.Rows(cnt).Item("Remarks")

                lngSub1Count = lngSub1Count + 1
                strKey = strCondition & "-" & strCondition1
                srNo = srNo + 1

            Next

            ' After the last result row no group change occurs, so the final party total and
            ' doctor total are written here under the same more-than-one rules.
            If lngSub1Count > 1 Then
                dR = dtMain.NewRow
                dtMain.Rows.Add(dR)

                dR(0) = "Total :"
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                dR(3) = Format(Val(SubTotal), "########0.00")
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:B")
            End If

            If lngSubCount > 1 Then
                dR = dtMain.NewRow
                dtMain.Rows.Add(dR)

                dR(0) = "Doctor Total :"
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:B")
                dR(3) = Format(Val(lngDoctorCount), "########0.00")
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:B")
            End If

            ' lngMainCount counts doctor headings, so the grand total appears whenever at least
            ' one result row was read.
            If lngMainCount > 0 Then

                dR = dtMain.NewRow
                dtMain.Rows.Add(dR)

                dR(0) = "G Total :"
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":0:Y")
                dR(3) = Format(Val(CompTotal), "########0.00")
                aryboldvariable.Add(dtMain.Rows.Count - 1 & ":3:Y")

            End If

        End If

        ' A trailing blank row is always added, even when the query returned nothing.
        dR = dtMain.NewRow
        dtMain.Rows.Add(dR)

        ' Setting DataSource to Nothing first makes the grid rebind to the new table. The widths
        ' and styles below index columns 0 to 4 in the order they were added above.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 250
        myform.dg.Columns(3).Width = 110
        myform.dg.Columns(4).Width = 250

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        Dim st1 As String()
        Dim r As Integer
        Dim c As Integer
        Dim bf As Font
        Dim r1 As Integer
        Dim c1 As Integer

        ' Each tag has the form "row:col:code", for example "5:3:B". Row and column are cell
        ' indices in dg, which follow dtMain's row order.
        For cntb As Integer = 0 To aryboldvariable.Count - 1
            st1 = aryboldvariable.Item(cntb).ToString.Split(":")
            r = Val(st1(0))
            c = Val(st1(1))
            ' The branches handle "BY" (bold and yellow), "B" (bold), "Y" (yellow) and "I"
            ' (italic). This method itself only produces "B" and "Y" tags.
            If st1(2) = "BY" Then
                bf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(r).Cells(c).Style.font = bf

                myform.dg.Rows(r).Cells(c).Style.backcolor = Color.Yellow

            ElseIf st1(2) = "B" Then
                bf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(r).Cells(c).Style.font = bf

            ElseIf st1(2) = "Y" Then
                myform.dg.Rows(r).Cells(c).Style.backcolor = Color.Yellow

            ElseIf st1(2) = "I" Then
                bf = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(r).Cells(c).Style.font = bf

            End If
        Next


        ' Cleanup runs only on this normal path. Each early exit above closes just the connection.
        myTable.Dispose()
        cn.Close()
        SK_FrmCusparty.Close()
        JK_CloseProgressbar()

    End Sub


End Class
