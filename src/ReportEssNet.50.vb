Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports System.Drawing

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Builds a two-part report in myform.dg: first each party's sale or transfer-out value and its
    ''' percentage of the total for that part, then each party's purchase or transfer-in value and
    ''' its percentage. qtype picks the outgoing source: 1 means SALE only, 2 means TRANSFEROUT
    ''' only, and any other value adds both together. P_Dt1 and P_Dt2 are placed as text between #
    ''' marks as Jet date literals. cddt1 and cddt2 are used only in the title. Because dtmain is
    ''' passed ByVal, the new table assigned to it later is not seen by the caller's variable.
    ''' </summary>
    Public Sub ar_ContPERParty(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal qtype As Integer, ByVal p_tprod1 As String, ByVal P_TPROD2 As String, ByVal P_TPROD3 As String, ByVal dtmain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With Resume Next, any statement that raises an error is skipped and execution carries
        ' on. For example, if a Fill fails, its table stays empty and the report is still built
        ' from whatever data did load.
        On Error Resume Next

        ' The module-level connection string is replaced with constring before the connection is
        ' opened, so this report uses the caller's database.
        pmsConnectionString = constring
        Dim pmsconn As New OleDbConnection
        pmsOpenConnection(pmsconn)
        Dim ds As New ListDictionary
        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim dt2 As New DataTable

        Dim dr As DataRow
        Dim P_sno As String = String.Empty
        Dim mm, col As Integer

        Dim sql As String
        Dim sql1, sql2 As String

        ' The title shows only the month and year of cddt1 and cddt2. The SQL filters use the
        ' exact P_Dt1 and P_Dt2 strings, so the title and the filtered range can differ.
        myform.lblGSTR.Text = "Sale Purchase Summary Party/Supplier Wise Precent From : " & Format(cddt1, "MMM yyyy") & " To " & Format(cddt2, "MMM yyyy")

        myform.Text = "Sale Purchase Percentage"
        myform.Show()
        ' The progress bar is shown before any query runs. If JK_ReSetProgressbar returns True,
        ' the method closes the connection and leaves before anything is queried or the grid is
        ' touched.
        JK_ShowProgressbar("Sale Purchase Percentage ", "Preparing...", myform, 0, 0, "")
        Dim totjk As Double
        If JK_ReSetProgressbar("Sale Purchase Percentage ", "Preparing...", 0, 0, "", -1) Then
            pmsconn.Close()
            Exit Sub
        End If
        ' salepur is a bit sum taken from two checkbox rows of SK_FrmCusparty.DataGridView1. Row 2
        ' checked adds 1, giving purchase only. Row 3 checked adds 2, giving transfer-in only.
        ' Both checked gives 3, and neither gives 0. Both 0 and 3 fall into the Else branches
        ' further down, which combine purchase and transfer-in.
        Dim salepur As Integer
        If SK_FrmCusparty.DataGridView1.Rows(2).Cells(0).Value = True Then salepur = 1
        If SK_FrmCusparty.DataGridView1.Rows(3).Cells(0).Value = True Then salepur = salepur + 2
        Dim fontbold As Font
        ' Each entry is a string "row:column:flag". The entries are collected while rows are built
        ' and applied as cell styles only after the grid is bound, because grid rows do not exist
        ' until then.
        Dim neglist As New ArrayList

        ' Each line's value is (quantity + freequantity + repqty) × rate, so free and replacement
        ' quantities are valued at the line rate. For example, 10 + 2 + 1 at rate 5 gives 65.
        ' p_tprod1 and P_TPROD3 are inserted as-is into IN lists, so each must already be a
        ' comma-separated list that is valid SQL.
        If qtype = 1 Then
            sql = "SELECT SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate) AS AMT " & _
                    "FROM  saledetail LEFT JOIN SALE ON SALE.invno=saledetail.invno  where SALE.PCODE IN(" & p_tprod1 & ") " & _
                    "AND SALE.DOCTORNO IN( " & P_TPROD3 & ") and sale.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# "
        ElseIf qtype = 2 Then
            sql = "SELECT SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate) AS AMT " & _
                   "FROM TRANSFEROUTdetail LEFT JOIN TRANSFEROUT ON TRANSFEROUT.invno=TRANSFEROUTdetail.invno  where TRANSFEROUT.PCODE IN(" & p_tprod1 & ") " & _
                   "AND TRANSFEROUT.DOCTORNO IN( " & P_TPROD3 & ") and TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#"
        Else
            sql1 = " SELECT SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate) AS AMT1 " & _
                    "FROM  saledetail LEFT JOIN SALE ON SALE.invno=saledetail.invno where SALE.PCODE IN(" & p_tprod1 & ") " & _
                     "AND SALE.DOCTORNO IN( " & P_TPROD3 & ") and sale.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#"
            sql2 = " SELECT SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate) AS AMT1 " & _
                     "FROM  TRANSFEROUTdetail LEFT JOIN TRANSFEROUT ON TRANSFEROUT.invno=TRANSFEROUTdetail.invno  where TRANSFEROUT.PCODE IN(" & p_tprod1 & ") " & _
                   "AND TRANSFEROUT.DOCTORNO IN( " & P_TPROD3 & ") and TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#"
            ' In the combined case, each inner query returns one summed row, and the outer SUM
            ' adds the sale total and the transfer-out total into one grand total.
            sql = " SELECT SUM(AMT1) AS AMT FROM (" & sql1 & " UNION " & sql2 & ") "
        End If
        da.SelectCommand = New OleDbCommand(sql, pmsconn)
        da.Fill(dt1)
        ' An aggregate query returns one row even when nothing matches, and in that case AMT is
        ' Null. Compute then yields DBNull, and assigning it to the Double raises an error that
        ' Resume Next skips, so totjk keeps its default of 0.
        If dt1.Rows.Count > 0 Then
            totjk = dt1.Compute("sum(AMT)", "")
        Else : totjk = 0
        End If
        ' The percentage is worked out in SQL by inserting the grand total as literal text. For
        ' example, a party with 250 against a total of 1000 gets PR = 250 × 100 / 1000 = 25. Party
        ' and district are LEFT JOINed, so a party with no matching district still appears, with a
        ' Null district name.
        If qtype = 1 Then
            sql = " SELECT PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname," & _
                   "SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate) AS AMT, (SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate)*100/ " & totjk & ") AS PR " & _
                    "FROM  ((saledetail " & _
                    "LEFT JOIN SALE ON SALE.invno=saledetail.invno) " & _
                   "LEFT JOIN party ON party.pcode=SALE.pcode)  " & _
                   "LEFT JOIN district ON district.districtno=party.partydistrict  " & _
                   "WHERE SALE.PCODE IN(" & p_tprod1 & ") " & _
                     "AND SALE.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# AND SALE.DOCTORNO IN( " & P_TPROD3 & ")  group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname ORDER BY PARTY.PNAME"
        ElseIf qtype = 2 Then
            sql = " SELECT PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname," & _
                   "SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate) AS AMT, " & _
                   "(SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate)*100/ " & totjk & ") AS PR " & _
                   "FROM  ((TRANSFEROUTdetail " & _
                   "LEFT JOIN TRANSFEROUT ON TRANSFEROUT.invno=TRANSFEROUTdetail.invno) " & _
                   "LEFT JOIN party ON party.pcode=TRANSFEROUT.pcode)  " & _
                   "LEFT JOIN district ON district.districtno=party.partydistrict  " & _
                   "WHERE TRANSFEROUT.PCODE IN(" & p_tprod1 & ") " & _
                   "AND TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# AND TRANSFEROUT.DOCTORNO IN( " & P_TPROD3 & ")  " & _
                   "group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname ORDER BY PARTY.PNAME"
        Else
            sql1 = " SELECT PARTY.PCODE AS PCODE1,PARTY.PNAME AS PNAME1,PARTY.CITY AS CITY1, DISTRICT.districtname AS DIS," & _
                   "SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate) AS AMT1, " & _
                   " (SUM((saledetail.quantity+saledetail.freequantity+saledetail.repqty)*saledetail.rate)*100/ " & totjk & ") AS PR1 " & _
                   "FROM  ((saledetail LEFT JOIN SALE ON SALE.invno=saledetail.invno) " & _
                   "LEFT JOIN party ON party.pcode=SALE.pcode) LEFT JOIN district ON district.districtno=party.partydistrict  " & _
                   "WHERE SALE.PCODE IN(" & p_tprod1 & ") AND SALE.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# AND SALE.DOCTORNO IN( " & P_TPROD3 & ")  " & _
                   "group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname "
            sql2 = "SELECT PARTY.PCODE AS PCODE1,PARTY.PNAME AS PNAME1,PARTY.CITY AS CITY1, DISTRICT.districtname AS DIS," & _
                   "SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate) AS AMT1, " & _
                   " (SUM((TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*TRANSFEROUTdetail.rate)*100/ " & totjk & ") AS PR1 " & _
                   "FROM  ((TRANSFEROUTdetail LEFT JOIN TRANSFEROUT ON TRANSFEROUT.invno=TRANSFEROUTdetail.invno) " & _
                   "LEFT JOIN party ON party.pcode=TRANSFEROUT.pcode)  LEFT JOIN district ON district.districtno=party.partydistrict  " & _
                   "WHERE TRANSFEROUT.PCODE IN(" & p_tprod1 & ") AND TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# AND TRANSFEROUT.DOCTORNO IN( " & P_TPROD3 & ")  " & _
                   "group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname"
            ' The outer query groups the union again by party, so a party found in both SALE and
            ' TRANSFEROUT gets one row. Both branches divide by the same combined totjk, so adding
            ' PR1 gives the combined share. For example, 100 and 50 against 600 give 16.67 + 8.33
            ' = 25.
            sql = "SELECT PCODE1 AS PCODE, PNAME1 AS PNAME,CITY1 AS CITY,DIS AS districtname,SUM(AMT1) AS AMT, " & _
                    "SUM(PR1) AS PR FROM  (" & sql1 & " UNION " & sql2 & ") GROUP BY PCODE1,PNAME1,CITY1,DIS ORDER BY PNAME1"
        End If
        da.SelectCommand = New OleDbCommand(sql, pmsconn)
        dt = New DataTable
        da.Fill(dt)
        ' A fresh table is built for display. The grid's binding, rows and columns are cleared
        ' first so that the old layout does not mix with the new columns.
        dtmain = Nothing
        dtmain = New DataTable
        myform.dg.DataSource = (Nothing)
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        ' All six columns are strings, so amounts and percentages are stored already formatted and
        ' are not summed again after this point.
        dtmain.Columns.Add(New DataColumn("PCODE", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("PARTY NAME", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("CITY NAME", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("HQtr NAME", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("AMT", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("PERCENT", GetType(System.String)))
        ' Row 0 is left blank as a spacer. Row 1 becomes the TOTAL SALE row, and its label and
        ' amount cells are queued for yellow highlighting as "1:1:Y" and "1:4:Y".
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)
        dr.Item(1) = "TOTAL SALE"
        neglist.Add((dtmain.Rows.Count - 1).ToString & ":1:" & "Y")

        ' The format "########0.00" always keeps at least one whole-number digit and exactly two
        ' decimals. For example, 1234.5 becomes "1234.50" and 0.456 becomes "0.46".
        dr.Item(4) = (Format(totjk, "########0.00"))
        neglist.Add((dtmain.Rows.Count - 1).ToString & ":4:" & "Y")
        ' One grid row is added per party from the grouped query, keeping the query's order by
        ' party name. These rows follow directly after the TOTAL SALE row.
        For mm = 0 To dt.Rows.Count - 1
            dr = dtmain.NewRow
            dtmain.Rows.Add(dr)
            dr.Item(0) = dt.Rows(mm).Item("PCODE")
            col = col + 1
            dr.Item(1) = dt.Rows(mm).Item("PNAME")
            col = col + 1
            dr.Item(2) = dt.Rows(mm).Item("CITY")
            col = col + 1
            dr.Item(3) = dt.Rows(mm).Item("districtname")
            dr.Item(4) = (Format(dt.Rows(mm).Item("AMT"), "########0.00"))
            col = col + 1
            dr.Item(5) = (Format(dt.Rows(mm).Item("PR"), "########0.00"))
            col = col + 1
            col = col + 1
        Next
        ' The progress check runs a second time between the sale part and the purchase part. If it
        ' returns True, the method leaves with the grid still unbound.
        If JK_ReSetProgressbar("Sale Purchase Percentage ", "Preparing...", 0, 0, "", -1) Then
            pmsconn.Close()
            Exit Sub
        End If
        ' A blank row separates the sale part from the purchase part.
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)

        ' The purchase side uses P_TPROD2 as its party list and has no DOCTORNO filter. Line value
        ' is (qtybilled + qtyfree + qtyrepl) × purchaserate.
        If salepur = 1 Then
            sql = " SELECT SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate) AS AMT " & _
                    " FROM purchasedetail LEFT JOIN purchase ON purchase.sno=purchasedetail.sno " & _
                    " Where purchase.PCODE IN(" & P_TPROD2 & ") AND purchase.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# "
        ElseIf salepur = 2 Then
            sql = " SELECT SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate) AS AMT " & _
                   " FROM transferindetail LEFT JOIN transferin ON transferin.sno=transferindetail.sno " & _
                   " Where transferin.PCODE IN(" & P_TPROD2 & ") AND transferin.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# "
        Else
            sql1 = " SELECT SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate) AS AMT1 " & _
                    " FROM purchasedetail LEFT JOIN purchase ON purchase.sno=purchasedetail.sno " & _
                    " Where purchase.PCODE IN(" & P_TPROD2 & ") AND purchase.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# "
            sql2 = "SELECT SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate) AS AMT1 " & _
                   " FROM transferindetail LEFT JOIN transferin ON transferin.sno=transferindetail.sno " & _
                   " where transferin.PCODE IN(" & P_TPROD2 & ") AND transferin.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# "

            sql = "SELECT SUM(AMT1) AS AMT FROM (" & sql1 & " UNION " & sql2 & ")"
        End If
        da.SelectCommand = New OleDbCommand(sql, pmsconn)
        dt2 = New DataTable
        da.Fill(dt2)
        ' Unlike the sale total, this check tests for DBNull explicitly, so when no purchase rows
        ' match, totjk is set to 0 directly.
        If dt2.Rows.Count > 0 AndAlso Not IsDBNull(dt2.Compute("sum(AMT)", "")) Then
            totjk = dt2.Compute("sum(AMT)", "")
        Else : totjk = 0
        End If
        ' These per-party purchase queries have the same shape as the sale ones. Here PR is each
        ' party's share of the purchase total just computed, not of the sale total.
        If salepur = 1 Then
            sql = "SELECT PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname," & _
                 "SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate) AS AMT, (SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate)*100/ " & totjk & ") AS PR " & _
                  "FROM ((purchasedetail LEFT JOIN purchase ON purchase.sno=purchasedetail.sno) LEFT JOIN party ON party.pcode=purchase.pcode) LEFT JOIN district ON district.districtno=party.partydistrict " & _
                  "WHERE purchase.PCODE IN(" & P_TPROD2 & ") AND purchase.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname ORDER BY PARTY.PNAME"
        ElseIf salepur = 2 Then
            sql = "SELECT PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname," & _
                 "SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate) AS AMT, (SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate)*100/ " & totjk & ") AS PR " & _
                  "FROM ((transferindetail LEFT JOIN transferin ON transferin.sno=transferindetail.sno) LEFT JOIN party ON party.pcode=transferin.pcode) LEFT JOIN district ON district.districtno=party.partydistrict " & _
                  "WHERE transferin.PCODE IN(" & P_TPROD2 & ") AND transferin.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname ORDER BY PARTY.PNAME"
        Else
            sql1 = "SELECT PARTY.PCODE AS PCODE1,PARTY.PNAME AS PNAME1,PARTY.CITY AS CITY1, DISTRICT.districtname AS DIS," & _
                       "SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate) AS AMT1, (SUM((purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)*purchasedetail.purchaserate)*100/ " & totjk & ") AS PR1 " & _
                      "FROM ((purchasedetail LEFT JOIN purchase ON purchase.sno=purchasedetail.sno) LEFT JOIN party ON party.pcode=purchase.pcode) LEFT JOIN district ON district.districtno=party.partydistrict " & _
                      "WHERE purchase.PCODE IN(" & P_TPROD2 & ") AND purchase.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname "
            sql2 = "SELECT PARTY.PCODE AS PCODE1,PARTY.PNAME AS PNAME1,PARTY.CITY AS CITY1, DISTRICT.districtname AS DIS," & _
                "SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate) AS AMT1, (SUM((transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)*transferindetail.purchaserate)*100/ " & totjk & ") AS PR1 " & _
                   "FROM ((transferindetail LEFT JOIN transferin ON transferin.sno=transferindetail.sno) LEFT JOIN party ON party.pcode=transferin.pcode) LEFT JOIN district ON district.districtno=party.partydistrict " & _
                   "WHERE transferin.PCODE IN(" & P_TPROD2 & ") AND transferin.sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  group by PARTY.PCODE,PARTY.PNAME,PARTY.CITY, DISTRICT.districtname"
            sql = "SELECT PCODE1 AS PCODE, PNAME1 AS PNAME,CITY1 AS CITY,DIS AS districtname,SUM(AMT1) AS AMT, " & _
                     "SUM(PR1) AS PR FROM (" & sql1 & " UNION " & sql2 & ") GROUP BY PCODE1,PNAME1,CITY1,DIS ORDER BY PNAME1"
        End If
        da.SelectCommand = New OleDbCommand(sql, pmsconn)
        dt = New DataTable
        da.Fill(dt)
        ' The index of the TOTAL PURCHASE row depends on how many sale rows there are. With 4 sale
        ' parties, rows 2 to 5 hold them, row 6 is the blank separator, and this total lands at
        ' row 7, queued as "7:1:Y" and "7:4:Y".
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)
        dr.Item(1) = "TOTAL PURCHASE"
        neglist.Add((dtmain.Rows.Count - 1).ToString & ":1:" & "Y")

        dr.Item(4) = (Format(totjk, "########0.00"))
        neglist.Add((dtmain.Rows.Count - 1).ToString & ":4:" & "Y")
        ' Purchase party rows come after the purchase total, in the same column layout as the sale
        ' rows.
        For mm = 0 To dt.Rows.Count - 1
            dr = dtmain.NewRow
            dtmain.Rows.Add(dr)
            dr.Item(0) = dt.Rows(mm).Item("PCODE")
            col = col + 1
            dr.Item(1) = dt.Rows(mm).Item("PNAME")
            col = col + 1
            dr.Item(2) = dt.Rows(mm).Item("CITY")
            col = col + 1
            dr.Item(3) = dt.Rows(mm).Item("districtname")
            col = col + 1
            dr.Item(4) = (Format(dt.Rows(mm).Item("AMT"), "########0.00"))
            col = col + 1
            dr.Item(5) = (Format(dt.Rows(mm).Item("PR"), "########0.00"))
            col = col + 1
            col = col + 1
        Next

        ' A blank row closes the report after the last purchase party.
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)
        dr = dt.NewRow
        dt.Rows.Add(dr)

        ' Binding creates the grid columns in dtmain's order, so indexes 0 to 5 here refer to
        ' code, name, city, HQtr, amount and percent.
        myform.dg.datasource = (dtmain)
        myform.dg.Columns(0).Width = 100
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 150
        myform.dg.Columns(3).Width = 150
        myform.dg.Columns(4).Width = 150
        myform.dg.Columns(5).Width = 100

        ' Text columns are aligned left. The amount and percent cells, and their headers, are
        ' aligned right so the decimal points line up.
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        ' Each queued entry is split on ":" into row, column and flag. The flag chooses bold with
        ' yellow, bold only, yellow only, or italic. Every entry queued by this method uses "Y",
        ' so only the yellow background is applied here.
        Dim parts As String()
        For I As Integer = 0 To neglist.Count - 1
            parts = neglist.Item(I).ToString.Split(":")
            mm = Val(parts(0))
            col = Val(parts(1))
            If parts(2) = "BY" Then
                fontbold = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(mm).Cells(col).Style.font = fontbold
                myform.dg.Rows(mm).Cells(col).Style.backcolor = Color.Yellow
            ElseIf parts(2) = "B" Then
                fontbold = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(mm).Cells(col).Style.font = fontbold
            ElseIf parts(2) = "Y" Then
                myform.dg.Rows(mm).Cells(col).Style.backcolor = Color.Yellow
            ElseIf parts(2) = "I" Then
                fontbold = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(mm).Cells(col).Style.font = fontbold
            End If
        Next
        ' Cleanup runs only when no progress check has exited earlier. Setting myform to Nothing
        ' clears only the local parameter; the caller's form stays open and keeps its bound grid.
        dt.Dispose()
        pmsconn.Close()
        myform = Nothing
        JK_CloseProgressbar()

    End Sub
End Class
