Imports System.Data.OleDb
Imports QuareNex.JK_ModCommonForAll

Partial Public Class ReportEssNet
    ''' <summary>
    ''' Builds the product-wise regular customer report in memory and shows it in myform.dg. It runs
    ''' one grouped query over the dates cdt1 to cdt2 and the product codes in ProductCode. It
    ''' writes a header row per product, one row per customer group, optional product subtotals and
    ''' a grand total, then applies cell styles recorded while building.
    ''' </summary>
    Private Sub AS_RegularCustomerReport_ProductWise_160911(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As DateTime, ByVal cddt2 As DateTime, ByVal dtMain As DataTable, ByVal ProductCode As String, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Every runtime error moves on to the next statement. For example, if adding a DBNull dose
        ' throws, that total keeps its old value and the loop continues.
        On Error Resume Next
        ' The connection string is set here, before pmsOpenConnection is called on the next lines.
        pmsConnectionString = constring
        Dim cnt, nMonth As Double
        Dim cntdays As Long
        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)
        Dim da As OleDbDataAdapter = New OleDbDataAdapter
        Dim cdt As DataTable = New DataTable
        Dim dtAll As DataTable = New DataTable
        Dim cntCol As Integer
        Dim rs As DataRow
        Dim cntCol1, cntCol2 As Long
        Dim TName As String = String.Empty
        Dim sql As String
        Dim ft As Font
        Dim alFontRows As New ArrayList
        With myform
            ' Both dates in the caption use the dd/MM/yy pattern, matching the date cells written
            ' below.
            .lblGSTR.text = "Regular Customer Report (Product Wise) From : " & Format(cdt1, "dd/MM/yy") & " To : " & Format(cdt2, "dd/MM/yy")
            .text = "Regular Customer Report"
            ' The blank row goes into the caller's table object. The local variable is then
            ' pointed at a new table, so the caller's table keeps only that row and the report is
            ' built in the new one.
            rs = dtMain.NewRow()
            dtMain.Rows.Add(rs)
            dtMain = Nothing
            dtMain = New DataTable
            ' The six columns are addressed by position (rs(0) to rs(5)) in the build loop and by
            ' index in the width and alignment settings, so their order must stay fixed.
            dtMain.Columns.Add(New DataColumn("PRODUCT / PARTY NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("REF BY", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("FROM DATE", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("TO DATE", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("DOSE", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("FOR DAYS", GetType(System.String)))
            JK_ShowProgressbar("Regular Customer Report (Product Wise)", "Preparing...", myform, 0, 0, "")
            ' When JK_ReSetProgressbar returns True, the connection is closed and the method
            ' returns before any query runs.
            If JK_ReSetProgressbar("Regular Customer Report (Product Wise)", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub

            ' Detail rows are summed per product, party, doctor and from/to dates. Date literals
            ' use the #MM/dd/yyyy# form. ProductCode is placed inside IN (...) as given, so it
            ' must be a comma-separated list of pno1 values. The ORDER BY on product name is what
            ' lets the loop below detect product changes by comparing adjacent rows.
            sql = "SELECT product.pname AS ProductName, party.pname AS PartyName, Doctor.Pname AS RefBy, " & _
                  " RegularCust.Fromdate, RegularCust.Todate, SUM(RegularCustdetail.Quantity) AS Dose, " & _
                  " SUM(RegularCustdetail.ForDays) AS ForDays FROM ((product RIGHT OUTER JOIN RegularCustdetail ON " & _
                  "product.pno1 = RegularCustdetail.Pno1) RIGHT OUTER JOIN ((RegularCust LEFT OUTER JOIN Doctor ON RegularCust.Doctorno = Doctor.sno) " & _
                  "LEFT OUTER JOIN party ON RegularCust.Pcode = party.pcode) ON RegularCustdetail.Sno = RegularCust.Sno) where " & _
                  "regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & "# and #" & Format(cdt2, "MM/dd/yyyy") & "# and regularcustdetail.pno1 in (" & ProductCode & ") GROUP BY party.pname, Doctor.Pname, " & _
                  "RegularCust.Fromdate, RegularCust.Todate, product.pname ORDER BY product.pname, party.pname"
            da.SelectCommand = New OleDbCommand(sql, cn)
            da.Fill(cdt)
            ' The connection is closed right after Fill; everything after this works only on the
            ' in-memory tables.
            cn.Close()
            cntCol = 0
            ' cntCol1 holds the number of grouped rows and later becomes the count shown on the
            ' grand total row.
            cntCol1 = cdt.Rows.Count
            ' This blank row becomes the first grid row, so every style index recorded later is
            ' offset by one.
            rs = dtMain.NewRow()
            dtMain.Rows.Add(rs)
            Dim AmtCol5 As Object
            AmtCol5 = 0

            ' With no matching rows, the table holds only the blank rows and no totals are
            ' written.
            If cdt.Rows.Count > 0 Then
                Dim ttot1 As Integer
                Dim tot As Double
                Dim ctot As Long
                Dim ttot As Double
                Dim cttot As Long
                ttot1 = 0
                Dim tot1 As Integer
                Dim ls_cmpf, ls_cmpf1 As String
                ttot1 = 0
                tot = 0
                ctot = 0
                tot = 0
                ctot = 0
                ls_cmpf = ""
                For i = 0 To cdt.Rows.Count - 1
                    ' A True result here returns mid-build, before the grid is bound.
                    If JK_ReSetProgressbar("Regular Customer Report (Product Wise)", "Preparing...", 0, 0, "", -1) = True Then Exit Sub
                    ' A product change starts a new group. Example: rows A/p1, A/p2, B/p3 give
                    ' header A, p1, p2, "Product Total : 2", header B, p3 with no subtotal, then a
                    ' blank row and "G Total : 3".
                    If ls_cmpf = "" Or ls_cmpf <> cdt.Rows(i).Item("productname") Then
                        If ls_cmpf <> "" Then
                            ' A product subtotal is written only when that product had more than
                            ' one row.
                            If tot1 > 1 Then
                                rs = dtMain.NewRow()
                                dtMain.Rows.Add(rs)
                                rs(0) = "Product Total : " & tot1
                                ' Style entries take the form "row:column:code". The row index is
                                ' taken after Rows.Add, so it matches the grid row once dtMain is
                                ' bound.
                                alFontRows.Add(dtMain.Rows.Count - 1 & ":0:I")
                                rs(4) = CStr(tot)
                                alFontRows.Add(dtMain.Rows.Count - 1 & ":4:I")
                                rs(5) = CStr(ctot)
                                alFontRows.Add(dtMain.Rows.Count - 1 & ":5:I")
                            End If
                        End If
                        rs = dtMain.NewRow()
                        dtMain.Rows.Add(rs)
                        rs(0) = CType(cdt.Rows(i).Item("productname"), System.Object)
                        ls_cmpf = cdt.Rows(i).Item("productname")
                        alFontRows.Add(dtMain.Rows.Count - 1 & ":0:Y")
                        tot1 = 0
                        tot = 0
                        ctot = 0
                        ' ttot1 counts distinct products and decides whether the grand total
                        ' appears.
                        ttot1 = ttot1 + 1
                    End If
                    rs = dtMain.NewRow()
                    dtMain.Rows.Add(rs)
                    rs(0) = cdt.Rows(i).Item("partyname")
                    rs(1) = cdt.Rows(i).Item("refby")
                    rs(2) = Format(cdt.Rows(i).Item("fromdate"), "dd/MM/yy")
                    rs(3) = Format(cdt.Rows(i).Item("todate"), "dd/MM/yy")
                    rs(4) = cdt.Rows(i).Item("dose")
                    ' tot and ctot are per-product sums, reset at each new product; ttot and cttot
                    ' accumulate across all rows.
                    tot = tot + cdt.Rows(i).Item("dose")
                    ttot = ttot + cdt.Rows(i).Item("dose")
                    rs(5) = cdt.Rows(i).Item("fordays")
                    ctot = ctot + cdt.Rows(i).Item("fordays")
                    cttot = cttot + cdt.Rows(i).Item("fordays")
                    tot1 = tot1 + 1
                    AmtCol5 = AmtCol5 + 1
                Next
                ' After the loop, the last product's subtotal is written here, under the same
                ' more-than-one-row rule.
                If tot1 > 1 Then
                    rs = dtMain.NewRow()
                    dtMain.Rows.Add(rs)
                    rs(0) = "Product Total : " & tot1
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":0:I")
                    rs(4) = CStr(tot)
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":4:I")
                    rs(5) = CStr(ctot)
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":5:I")
                End If
                ' The grand total is written only when there is more than one product, with an
                ' empty separator row before it.
                If ttot1 > 1 Then
                    rs = dtMain.NewRow()
                    dtMain.Rows.Add(rs)
                    rs = dtMain.NewRow()
                    dtMain.Rows.Add(rs)
                    rs(0) = "G Total : " & cntCol1
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":0:Y")
                    rs(4) = CStr(ttot)
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":4:Y")
                    rs(5) = CStr(cttot)
                    alFontRows.Add(dtMain.Rows.Count - 1 & ":5:Y")
                End If
            End If

            ' The grid is cleared and unbound before binding, so it regenerates its columns from
            ' dtMain.
            .dg.Rows.Clear()
            .dg.Columns.Clear()
            .dg.DataSource = Nothing
            .dg.DataSource = dtMain
            .dg.Columns(0).Width = 200
            .dg.Columns(1).Width = 200
            .dg.Columns(2).Width = 100
            .dg.Columns(3).Width = 100
            .dg.Columns(4).Width = 80
            .dg.Columns(5).Width = 90
            .dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            ' This row is added after binding, so it shows up through the binding as a trailing
            ' blank row.
            rs = dtMain.NewRow()
            dtMain.Rows.Add(rs)
            Dim aa As Integer
            Dim sRowCol() As String
            Dim rowLoop, colLoop As Integer
            For aa = 0 To alFontRows.Count - 1
                sRowCol = alFontRows(aa).ToString().Split(":"c)
                rowLoop = Val(sRowCol(0))
                colLoop = Val(sRowCol(1))
                If sRowCol(2) = "BY" Then
                    ' A new Tahoma 8 font is created for each styled cell.
                    ft = New Font("Tahoma", 8, FontStyle.Bold)
                    .dg.Rows(rowLoop).Cells(colLoop).Style.font = ft
                    .dg.Rows(rowLoop).Cells(colLoop).Style.backcolor = Color.Yellow
                ElseIf sRowCol(2) = "B" Then
                    ft = New Font("Tahoma", 8, FontStyle.Bold)
                    .dg.Rows(rowLoop).Cells(colLoop).Style.font = ft
                ElseIf sRowCol(2) = "Y" Then
                    .dg.Rows(rowLoop).Cells(colLoop).Style.backcolor = Color.Yellow
                ElseIf sRowCol(2) = "I" Then
                    ft = New Font("Tahoma", 8, FontStyle.Italic)
                    .dg.Rows(rowLoop).Cells(colLoop).Style.font = ft
                End If
            Next
        End With
        ' Reached on normal completion; the progress bar is closed after the styles are applied.
        JK_CloseProgressbar()
    End Sub
End Class
