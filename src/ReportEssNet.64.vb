Imports System.Data.OleDb

Imports QuareNex.mdlCommon
Imports QuareNex.mdlConstants
Imports QuareNex.mdlMain


Imports QuareNex.frmPara

Imports QuareNex.clspreviewasrtf

Partial Public Class ReportEssNet

  
    ''' <summary>
    ''' Asks for a date range, records the request as a new row of the history array, runs
    ''' arShortListProdAllUptoDate to fill myform's grid, and returns a ListDictionary holding the
    ''' new depth and the array. myform is late bound, so it must expose dg, lblGSTR, text and show.
    ''' The dates used come from cdt1 and cdt2, not from the cddt1 and cddt2 parameters.
    ''' </summary>
    Function ar_ShortListProdAllUptoDate(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Under On Error Resume Next a failing statement is skipped and execution continues, so a
        ' failed query or grid call leaves a partial report instead of raising.
        On Error Resume Next
        pmsConnectionString = constring
        Dim con As New OleDbConnection
        pmsOpenConnection(con)


        Dim al As New Collections.Specialized.ListDictionary
        Dim dg As New System.Windows.Forms.DataGrid
        ' Clearing happens before the dialog, so even a cancelled request leaves the grid and its
        ' title label empty.
        myform.dg.datasource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim edt2 As Date
        edt2 = Nothing
        Dim sdt2 As Date
        sdt2 = Nothing
        Dim bycancel As Boolean = False


        ' Cancelling leaves the history stack untouched and the function returns Nothing.
        Call Sk_CallDateDialog(bycancel)
        If bycancel = True Then
            con.Close()
            Exit Function
        End If

        ' The yyyy/MM/dd text is placed between # delimiters as Jet/Access date literals in the
        ' queries, which keeps day and month from being swapped by local formats.
        P_Dt1 = Format$(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format$(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so this increment is visible to the caller only through the
        ' returned dictionary.
        DispStack = DispStack + 1
        ' Row layout is title, connection string, formatted start and end dates, then raw start
        ' and end dates, so the report can be rebuilt later.
        disprecord(DispStack, 0) = "Short List-Current|PMS|" & 5
        disprecord(DispStack, 1) = constring
        disprecord(DispStack, 2) = CStr(P_Dt1)
        disprecord(DispStack, 3) = CStr(P_Dt2)
        disprecord(DispStack, 4) = CStr(cdt1)
        disprecord(DispStack, 5) = CStr(cdt2)

        ' dtMain is passed ByVal and replaced inside, so the caller's variable keeps its old
        ' table; the built table reaches the screen only as the grid's DataSource.
        arShortListProdAllUptoDate(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, loginoperator, "", "", 0)

        ' Key "1" holds the new stack depth and key "2" holds the records.
        al.Clear()
        al.Add("1", DispStack)
        al.Add("2", disprecord)
        con.Close()
        Return al
    End Function

    ''' <summary>
    ''' Builds the short list: products that left stock in the period and for which
    ''' ReturnOpeningStock at cdt2 is not positive, grouped by company with subtotals and a grand
    ''' total. Each row also gets its earliest receipt, its earliest sale and prices from the stock
    ''' row with the highest pno2. cddt1 and cddt2 must already be yyyy/MM/dd text because they are
    ''' pasted into the SQL.
    ''' </summary>
    Public Sub arShortListProdAllUptoDate(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)
        Dim da1 As New OleDbDataAdapter
        Dim t1 As New DataTable
        Dim t2 As DataTable
        Dim dr As DataRow
        Dim arr As New ArrayList
        Dim selectstr As String
        Dim pno As String = ""
        Dim mno As Long
        Dim s1 As String = ""
        Dim ATOT As Integer = 0
        Dim GTOT As Integer = 0

        dtMain = Nothing
        dtMain = New DataTable
        ' All 16 columns are strings, so numbers and dates are stored as formatted text.
        For Each colName As String In New String() {"NO", "NAME", "PACKING", "COMPANY", "SUPPLIER", "REC NO", "REC DATE", "P INVNO", "P INVDATE", "S INVNO", "S INVDATE", "MRP", "S RATE", "P RATE", "SCHEME", "DISC"}
            dtMain.Columns.Add(New DataColumn(colName, GetType(String)))
        Next
        myform.lblGSTR.text = "Short List-Current From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
        myform.text = "Short List-Current"
        myform.show()
        JK_ShowProgressbar("Short List-Current", "Preparing...", myform, 0, 0, "")
        ' A True result from JK_ReSetProgressbar stops the report here and inside the loop,
        ' closing the connection first; the grid keeps whatever it already showed.
        If JK_ReSetProgressbar("Short List-Current", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub

        ' UNION drops duplicates, so each product that appears in any of the seven outgoing
        ' document types within the range is listed once.
        selectstr = "select saledetail.pno1 from saledetail inner join sale on saledetail.invno=sale.invno " &
                "where invdate between # " & cddt1 & "# and # " & cddt2 & "#  " &
                " Union (select transferoutdetail.pno1 from transferoutdetail inner join transferout on transferoutdetail.invno=transferout.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# ) " &
                " Union (select shortagedetail.pno1 from shortagedetail inner join  shortage on shortagedetail.invno=shortage.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# ) " &
                " Union (select packdetail.pno1 from packdetail inner join pack on packdetail.invno=pack.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# )" &
                " Union  (select breakagedetail.pno1 from breakagedetail inner join breakage on breakagedetail.invno=breakage.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# ) " &
                " Union  (select sampledetail.pno1 from sampledetail inner join sample on sampledetail.invno=sample.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# ) " &
                " Union (select holddetail.pno1 from holddetail inner join hold on holddetail.invno=hold.invno where invdate between # " & cddt1 & "# and # " & cddt2 & "# )"
        da1.SelectCommand = New OleDbCommand(selectstr, cn)
        da1.Fill(t1)
        ' Joins the numbers into an IN list; for example, rows 12, 40 and 7 give "12,40,7". With
        ' no rows, pno stays empty and the next query gets an empty IN list.
        For i As Integer = 0 To t1.Rows.Count - 1
            If pno = "" Then
                pno = t1.Rows(i)("pno1")
            Else
                pno = pno & "," & t1.Rows(i)("pno1")
            End If
        Next

        t1 = New DataTable
        ' Ordering by company name and then product name keeps each company's products together,
        ' which the group-break test below relies on. The left join keeps products with no
        ' matching party; their pnme is null, and ToString gives "".
        da1.SelectCommand = New OleDbCommand("select party.pname as pnme,Product.* from product LEFT JOIN party on product.company=party.pcode where pno1 in(" & pno & ") order by party.pname,Product.pname", cn)
        da1.Fill(t1)

        ' A blank first row separates the column headers from the first company heading.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        For i As Integer = 0 To t1.Rows.Count - 1
            If JK_ReSetProgressbar("Short List-Current", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub
            mno = CLng(t1.Rows(i)("pno1"))
            ' Products with positive stock at the end date are dropped, so only those at zero or
            ' below count toward the totals.
            If ReturnOpeningStock(mno, cdt2, constring, "", "") > 0 Then Continue For

            ' A new group starts on the first listed product or when the trimmed, case-insensitive
            ' company name changes. GTOT + ATOT = 0 also covers a blank first company name, which
            ' would otherwise equal the empty s1.
            If GTOT + ATOT = 0 OrElse UCase(Trim(t1.Rows(i)("pnme").ToString)) <> UCase(Trim(s1)) Then
                ' A subtotal is written only for groups of two or more, so a one-product company
                ' gets a heading but no Total row.
                If ATOT > 1 Then
                    dr = dtMain.NewRow : dtMain.Rows.Add(dr)
                    dr(1) = "Total : " & ATOT
                    ' Style marks are "row:column:flag" text. B makes the cell bold later, and any
                    ' other flag paints it yellow. The row index is taken right after Add, so it
                    ' matches the grid row after binding.
                    arr.Add(dtMain.Rows.Count - 1 & ":1:B")
                End If
                GTOT = GTOT + ATOT
                ATOT = 0
                dr = dtMain.NewRow : dtMain.Rows.Add(dr)
                dr(1) = t1.Rows(i)("pnme").ToString
                arr.Add(dtMain.Rows.Count - 1 & ":1:Y")
            End If
            s1 = t1.Rows(i)("pnme").ToString

            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(0) = t1.Rows(i)("pno1")
            dr(1) = t1.Rows(i)("Pname")
            ' Val reads the leading number; for example, Pack1 "10" and Pack2 "15" give "10X15",
            ' and blank values give "0X0".
            dr(2) = Val(t1.Rows(i)("Pack1").ToString) & "X" & Val(t1.Rows(i)("Pack2").ToString)
            dr(3) = t1.Rows(i)("pnme")

            ' Receipts combine purchases with transfers-in flagged postinginreport. Ordering by
            ' sdate ascending makes row 0 the earliest receipt, and UNION collapses repeated
            ' detail lines of one document.
            selectstr = "select purchase.sno,purchase.sdate,purchase.invno,purchase.invdate,purchase.type,party.pname " &
                " from (purchase inner join purchasedetail on purchase.sno=purchasedetail.sno) inner join party on purchase.pcode = party.pcode" &
                " where purchasedetail.pno1 = " & LTrim(Str(mno)) &
                " union select transferin.sno,transferin.sdate,transferin.invno,transferin.invdate,transferin.type,party.pname from (transferin inner join transferindetail on transferin.sno=transferindetail.sno)  inner join party on transferin.pcode = party.pcode where  transferindetail.pno1 = " & LTrim(Str(mno)) & " and postinginreport=true order by sdate"
            t2 = New DataTable
            da1.SelectCommand = New OleDbCommand(selectstr, cn)
            da1.Fill(t2)
            If t2.Rows.Count > 0 Then
                dr(4) = t2.Rows(0)("pname")
                ' Column 5, headed REC NO, receives the document's type field, while the supplier
                ' name goes to column 4.
                dr(5) = t2.Rows(0)("type")
                dr(6) = Format(CDate(t2.Rows(0)("sdate")), "dd/MM/yy")
                dr(7) = t2.Rows(0)("invno")
                dr(8) = Format(CDate(t2.Rows(0)("invdate")), "dd/MM/yy")
            End If

            ' Sales and posted transfers-out are ordered by invdate ascending, so row 0 is the
            ' earliest outgoing document for the product.
            selectstr = "select sale.invno,sale.invdate,sale.type,party.pname" &
              " from (sale inner join saledetail on sale.invno=saledetail.invno) inner join party on sale.pcode = party.pcode" &
              " where  saledetail.pno1 = " & LTrim(Str(mno)) &
              " union select transferout.invno,transferout.invdate,transferout.type,party.pname from (transferout inner join transferoutdetail on transferout.invno=transferoutdetail.invno) inner join party on transferout.pcode = party.pcode where  pno1 = " & LTrim(Str(mno)) & " and postinginreport = true order by invdate "
            t2 = New DataTable
            da1.SelectCommand = New OleDbCommand(selectstr, cn)
            da1.Fill(t2)
            If t2.Rows.Count > 0 Then
                dr(9) = t2.Rows(0)("type") + "-" + t2.Rows(0)("invno")
                dr(10) = Format(CDate(t2.Rows(0)("invdate")), "dd/MM/yy")
                t2 = New DataTable
                ' Prices are read only when a sale was found. Descending pno2 makes row 0 the
                ' stock record with the highest pno2.
                da1.SelectCommand = New OleDbCommand("select stock.mrp,stock.salerate,stock.purchaserate,stock.scheme,stock.discount from stock where pno1 = " & LTrim(Str(mno)) & " order by pno2 desc", cn)
                da1.Fill(t2)
                If t2.Rows.Count > 0 Then
                    ' Uses two fixed decimals; for example, 45.5 becomes "45.50".
                    dr(11) = Format(t2.Rows(0)("mrp"), "#######0.00")
                    dr(12) = DecimalUpto24Num(t2.Rows(0)("salerate"))
                    dr(13) = DecimalUpto24Num(t2.Rows(0)("purchaserate"))
                    dr(14) = t2.Rows(0)("scheme")
                    dr(15) = Format(t2.Rows(0)("discount"), "##0.00")
                End If
            End If
            ' The product is counted whether or not receipt, sale or price data were found.
            ATOT = ATOT + 1
        Next
        ' Closes the last group, since the loop writes a subtotal only when a new company begins.
        If ATOT > 1 Then
            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(1) = "Total : " & ATOT
            arr.Add(dtMain.Rows.Count - 1 & ":1:B")
        End If
        GTOT = GTOT + ATOT
        ' Adds a blank spacer row before the grand total.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        dr(1) = "G Total : " & GTOT
        arr.Add(dtMain.Rows.Count - 1 & ":1:Y")

        ' Setting DataSource to Nothing first makes the grid rebind to dtMain and take its
        ' columns.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(3).Width = 150
        myform.dg.Columns(4).Width = 150
        ' Columns 11 to 15 hold the price, scheme and discount text, right-aligned in both cells
        ' and headers.
        For c As Integer = 11 To 15
            myform.dg.Columns(c).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(c).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        ' Styling must follow binding, because the grid rows exist only once DataSource is set.
        For j As Integer = 0 To arr.Count - 1
            Dim cinfo() As String = arr(j).ToString.Split(":")
            If cinfo(2) = "B" Then
                myform.dg.Rows(Val(cinfo(0))).Cells(Val(cinfo(1))).Style.font = New Font("Tahoma", 8, FontStyle.Bold)
            Else
                myform.dg.Rows(Val(cinfo(0))).Cells(Val(cinfo(1))).Style.backcolor = Color.Yellow
            End If
        Next
        JK_CloseProgressbar()
        da1.Dispose()
        cn.Close()
    End Sub

  
End Class
