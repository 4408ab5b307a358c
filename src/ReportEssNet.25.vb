' Builds a company-wise "short list" grid of products that moved in a date range and have no
' positive opening stock. A party dialog picks the companies, then one query gathers every product
' number that appears in sale, transfer-out, shortage, pack, breakage, sample or hold lines in the
' range. Products of the chosen companies are read ordered by company and product name and
' filtered through ReturnOpeningStock. For each product that is kept, further queries fill in its
' batch, packing, earliest receipt, earliest sale and latest stock rates. Rows are grouped under
' company headers with per-group and grand counts, styled through a queue of row markers, and
' bound to the caller's form grid.
Partial Public Class ReportEssNet
    ''' <summary>
    ''' Fills myform.dg, a late-bound grid on the caller's form, for the range cdt1 to cdt2. The
    ''' dtMain argument is replaced by a new local table, so the caller's table is never filled.
    ''' RptMenuPath, RptLegend, letterformat and LoginOperator are accepted but not read here.
    ''' </summary>
    Public Sub ar_ShortListProdCompany_g020720(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any runtime error makes execution resume at the next statement. A failed query therefore
        ' leaves its table empty or holding older rows, and the report keeps building instead of
        ' stopping.
        On Error Resume Next
        pmsConnectionString = constring
        Dim pmsConn As New OleDb.OleDbConnection
        pmsOpenConnection(pmsConn)
        Dim listDict As New Specialized.ListDictionary
        Dim rsshort2 As New DataTable
        Dim rptOleDbAdapter As OleDb.OleDbDataAdapter
        Dim rptOleDbCommand As New OleDb.OleDbCommand
        Dim MySqlStr As String
        Dim SqlString As String
        Dim CNTR As Long
        Dim CTR As Long
        Dim opnstock As Integer
        Dim pname1 As Integer
        Dim PTOT As Double
        Dim PGTOT As Double

        Dim rsSchemeCheck As New DataTable

        Dim ATOT As Double
        Dim GTOT As Double
        Dim ttot As Double
        Dim I As Long
        Dim vartmpstring As String
        Dim varaddstring As String

        Dim rsbarcoderule As New DataTable
        Dim rsCroom As New DataTable
        Dim rsPurchase As New DataTable
        Dim aftername As String
        Dim comparename As String
        Dim rowOpen As DataRow
        Dim tempString As String = String.Empty

        Dim objFont As Font
        Dim PNAME2 As String
        Dim COMPARE As String
        Dim ARMERGE As New ArrayList
        Dim SQLSTRING2 As String

        ' Both bounds are rewritten as yyyy/MM/dd so they can be placed inside the #...# date
        ' literals of the movement query.
        P_Dt1 = Format(CDate(cddt1), "yyyy/MM/dd")
        P_Dt2 = Format(CDate(cddt2), "yyyy/MM/dd")

        Dim Chkbatch As Long
        Dim chk As Long
        Dim MySql2 As String

        chk = 0

        '******FORM CUSTPARTY DAILOG**********

        Dim varHead As String
        Dim varwidth As String

        Dim PARTYSTR As String

        Dim CHKALL As Long

        ' varHead holds the numbers and varwidth holds the captions, and JK_LoadCusparty receives
        ' them in the order used below. varaddstring is reused later as a pack-size string.
        varHead = "4000,1000"
        varwidth = "COMPANY ,CODE"
        varaddstring = "1,1"

        ' The dialog lists only parties with accounttype 2, sorted by name. Their pcode values are
        ' what later filter product.company.
        MySqlStr = "SELECT pname,pcode from party where accounttype=2 order by pname"
        JK_LoadCusparty(MySqlStr, 0, varwidth, varHead, varaddstring, 1, pmsConn, 0, "", "With Batch", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Select The Range")

        ' When the dialog reports JK_Close, or offers no rows, the dialog and connection are
        ' closed and nothing is built. The rest of the routine assumes at least one party row
        ' exists.
        If SK_FrmCusparty.JK_Close = True Then
            SK_FrmCusparty.Close()
            pmsConn.Close()
            Exit Sub

        End If

        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            SK_FrmCusparty.Close()
            pmsConn.Close()
            Exit Sub
        End If
        ' Check1 decides whether column 2 shows a batch number taken from stock, with a header
        ' named by the parameter table.
        If SK_FrmCusparty.Check1.Checked = True Then
            chk = 1
        Else
            chk = 0
        End If
        PARTYSTR = ""
        CHKALL = 0
        ' The codes in column 2 of every ticked row are joined with commas. For example, rows
        ' coded 12, 15 and 20 with only 15 ticked give "15".
        For I = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(I).Cells(0).Value = True Then
                If PARTYSTR = "" Then
                    PARTYSTR = SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                Else
                    PARTYSTR = PARTYSTR & "," & SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                End If
                CHKALL = 1

            End If

        Next I
        ' When nothing is ticked, every listed party is used, so the same three rows give
        ' "12,15,20".
        If CHKALL = 0 Then
            For I = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                If PARTYSTR = "" Then
                    PARTYSTR = SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                Else
                    PARTYSTR = PARTYSTR & "," & SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                End If
            Next I
        End If
        '****CHECK ALL CUSTPARTY**********
        CTR = 0

        dtMain = Nothing

        dtMain = Nothing


        ' Column order matters because the rest of the code writes cells by index. 0 is the
        ' product number, 1 the name, 2 the batch, 3 packing and 4 the company. 5 to 9 are receipt
        ' details, 10 and 11 the sale, and 12 to 16 the stock rates.
        dtMain = New DataTable()
        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NAME", GetType(String)))

        ' CTR is still 0 here, so the header comes from the first parameter row. A null
        ' batchprintname falls back to "BATCH".
        If chk = 1 Then
            MySql2 = "select batchprintname from parameter"
            rptOleDbAdapter = New OleDb.OleDbDataAdapter(MySql2, pmsConn)
            rptOleDbAdapter.Fill(rsbarcoderule)
            Chkbatch = rsbarcoderule.Rows.Count
            If Not (IsDBNull((rsbarcoderule.Rows(CTR).Item("batchprintname")))) Then
                dtMain.Columns.Add(New DataColumn(rsbarcoderule.Rows(CTR).Item("batchprintname")))
            Else
                dtMain.Columns.Add(New DataColumn("BATCH", GetType(String)))
            End If
        Else
            dtMain.Columns.Add(New DataColumn("BATCH", GetType(String)))
        End If
        dtMain.Columns.Add(New DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New DataColumn("COMPANY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SUPPLIER", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REC NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REC DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P INVNO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P INVDATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S INVNO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S INVDATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MRP", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC", GetType(String)))

        ' lblGSTR, text, show and dg are resolved at run time on myform. The form must expose
        ' them, or the statements are skipped under the error mode above.
        myform.lblGSTR.text = "Short List-Company Wise From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")

        myform.text = "Short List-Company Wise"
        myform.show()
        JK_ShowProgressbar("Short List-Company Wise", "Preparing...", myform, 0, 0, "")
        ' Whenever JK_ReSetProgressbar returns True, here or inside the loop, control jumps
        ' straight to cleanup and the grid is never bound.
        If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
            GoTo ShortListCleanup
        End If

        ' UNION drops repeats, so a product sold and also transferred in the range appears once.
        ' Each branch keeps only document lines whose header invdate falls between P_Dt1 and P_Dt2
        ' inclusive.
        MySql2 = "select saledetail.pno1 from saledetail inner join sale on saledetail.invno=sale.invno " &
                "where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  " &
                " Union (select transferoutdetail.pno1 from transferoutdetail inner join transferout on transferoutdetail.invno=transferout.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# ) " &
                " Union (select shortagedetail.pno1 from shortagedetail inner join  shortage on shortagedetail.invno=shortage.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# ) " &
                " Union (select packdetail.pno1 from packdetail inner join pack on packdetail.invno=pack.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# )" &
                " Union  (select breakagedetail.pno1 from breakagedetail inner join breakage on breakagedetail.invno=breakage.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# ) " &
                " Union  (select sampledetail.pno1 from sampledetail inner join sample on sampledetail.invno=sample.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# ) " &
                " Union (select holddetail.pno1 from holddetail inner join hold on holddetail.invno=hold.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# )"

        rptOleDbAdapter = New OleDb.OleDbDataAdapter(MySql2, pmsConn)
        rptOleDbAdapter.Fill(rsshort2)
        Chkbatch = rsshort2.Rows.Count

        Dim pno As String
        pno = ""
        ' The moved product numbers are joined into a comma list for the IN clause below, for
        ' example "101,205,330".
        For CTR = 0 To rsshort2.Rows.Count - 1

            If pno = "" Then
                pno = rsshort2.Rows(CTR).Item("pno1")
            Else
                pno = pno & "," & rsshort2.Rows(CTR).Item("pno1")
            End If
        Next

        SqlString = ""
        ' The LEFT JOIN keeps products whose company has no party row, with pnme null. Ordering by
        ' company name then product name is what lets the loop detect group breaks by comparing
        ' neighbouring rows.
        SqlString = "select party.pname as pnme,Product.* from product LEFT JOIN party on product.company=party.pcode " &
         " where pno1 in(" & pno & ")" &
         " and product.company in (" & PARTYSTR & ")" &
         " order by party.pname,Product.pname"


        rptOleDbAdapter = New OleDb.OleDbDataAdapter(SqlString, pmsConn)
        rsshort2 = New DataTable
        rptOleDbAdapter.Fill(rsshort2)
        Chkbatch = rsshort2.Rows.Count

        I = 2
        CTR = 0
        If rsshort2.Rows.Count > 0 Then
            pname1 = rsshort2.Rows(CTR).Item("pno1")
            I = I + 1
        End If

        ' ATOT counts listed products in the current company group and GTOT accumulates the
        ' finished groups. COMPARE holds the company name of the last listed product.
        ttot = 0
        GTOT = 0
        ATOT = 0
        PGTOT = 0
        COMPARE = ""
        PNAME2 = ""
        I = 0
        ' dtMain always ends with one blank row that is the next to be written. Each header, total
        ' or product fills that row and then appends a fresh blank one.
        dtMain.Rows.Add()
        For CTR = 0 To rsshort2.Rows.Count - 1

            If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
                GoTo ShortListCleanup
            End If

            ' The counters CNTR, PTOT and PGTOT are cleared per product, and pname1 takes the
            ' current product number.
            CNTR = 0
            PTOT = 0
            PGTOT = 0
            pname1 = rsshort2.Rows(CTR).Item("pno1")

            ' Only products whose opening stock at cdt2, as returned by ReturnOpeningStock, is
            ' zero or less go into the list. Others are skipped without touching dtMain.
            opnstock = ReturnOpeningStock(pname1, cdt2, constring, "", "")
            If Not (opnstock > 0) Then

                If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
                    GoTo ShortListCleanup
                End If

                PNAME2 = rsshort2.Rows(CTR).Item("pnme").ToString()
                ' Company names are compared trimmed and case-insensitively, so "Abc " and "ABC"
                ' count as one group. The first listed product always differs from the empty
                ' COMPARE.
                If UCase(LTrim(RTrim(PNAME2))) <> UCase(LTrim(RTrim(COMPARE))) Then
                    ' A subtotal row is written only when the closing group listed two or more
                    ' products, and it is queued as bold. A single-product group gets no total
                    ' row. Either way its count joins GTOT.
                    If ATOT > 1 Then
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(1) = "Total : " & LTrim(Str(ATOT))
                        ARMERGE.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":B")
                        dtMain.Rows.Add()
                    End If
                    GTOT = GTOT + ATOT
                    ATOT = 0
                    ' The company header takes the current blank row and is queued for a yellow
                    ' background. A new blank row is then opened for the product itself.
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(1) = rsshort2.Rows(CTR).Item("pnme")
                    ARMERGE.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":Y")
                    dtMain.Rows.Add()

                End If

                COMPARE = rsshort2.Rows(CTR).Item("pnme").ToString()
                dtMain.Rows(dtMain.Rows.Count - 1).Item(0) = rsshort2.Rows(CTR).Item("pno1")
                dtMain.Rows(dtMain.Rows.Count - 1).Item(1) = rsshort2.Rows(CTR).Item("pname")

                ' The batch comes from the first stock row returned for the product. If the stock
                ' query fails, the error mode skips the assignment and the cell stays empty.
                If chk = 1 Then
                    SQLSTRING2 =
                   "SELECT batchno from stock where pno1=" & rsshort2.Rows(CTR).Item("pno1") & ""


                    rptOleDbAdapter = New OleDb.OleDbDataAdapter(SQLSTRING2, pmsConn)
                    rsbarcoderule.Clear()
                    rptOleDbAdapter.Fill(rsbarcoderule)
                    Chkbatch = rsbarcoderule.Rows.Count

                    If Not (IsDBNull(rsbarcoderule.Rows(0).Item("batchno"))) Then
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(2) = rsbarcoderule.Rows(0).Item("batchno")
                    End If
                Else
                    ' Without the batch option, column 2 is shrunk here and is also hidden once
                    ' the grid is bound.
                    myform.dg.Columns(2).width = 0
                End If

                ' subhead1 of the product's unit gives the text appended to the pack size. A
                ' missing unit row or a null value gives an empty suffix.
                SQLSTRING2 =
                    "SELECT UNIT.subhead1 FROM unit WHERE unit.unitno =" & rsshort2.Rows(CTR).Item("UNIT") & ""
                rptOleDbAdapter = New OleDb.OleDbDataAdapter(SQLSTRING2, pmsConn)
                rsbarcoderule.Clear()
                rptOleDbAdapter.Fill(rsbarcoderule)
                Chkbatch = rsbarcoderule.Rows.Count

                If (rsbarcoderule.Rows.Count > 0) Then
                    If Not (IsDBNull((rsbarcoderule.Rows(0).Item("subhead1")))) Then
                        aftername = rsbarcoderule.Rows(0).Item("subhead1")
                    Else
                        aftername = ""
                    End If
                Else
                    aftername = ""
                End If

                vartmpstring = LTrim(Str(rsshort2.Rows(I).Item("Pack1")))
                varaddstring = LTrim(Str(rsshort2.Rows(I).Item("Pack2")))
                ' The pack label uses the single nonzero pack size with five characters of the
                ' unit text, or both sizes joined by "x" with three characters. For example, Pack1
                ' 10, Pack2 0 and unit "TABLETS" give "10TABLE", while 10 and 15 with "TABLETS"
                ' give "10x15TAB".
                If varaddstring = 0 Then
                    comparename = LTrim(RTrim(Str(vartmpstring))) & Mid(aftername, 1, 5)
                Else
                    If vartmpstring = 0 Then
                        comparename = LTrim(RTrim(Str(varaddstring))) & Mid(aftername, 1, 5)
                    Else
                        comparename = LTrim(RTrim(Str(vartmpstring))) & "x" & LTrim(RTrim(Str(varaddstring))) & Mid(aftername, 1, 3)
                    End If
                End If
                dtMain.Rows(dtMain.Rows.Count - 1).Item(3) = comparename

                dtMain.Rows(dtMain.Rows.Count - 1).Item(4) = rsshort2.Rows(CTR).Item("pnme")


                ' Purchases and posted transfers-in are merged and sorted by sdate, so row 0 is
                ' the earliest receipt. Column 5 takes its party, 6 its type, 7 its sdate, 8 its
                ' invno and 9 its invdate.
                MySqlStr = "select purchase.sno,purchase.sdate,purchase.invno,purchase.invdate,purchase.type,party.pname " &
                    " from (purchase inner join purchasedetail on purchase.sno=purchasedetail.sno) inner join party on purchase.pcode = party.pcode" &
                    " where purchasedetail.pno1 = " & LTrim(Str(pname1)) &
                    " union select transferin.sno,transferin.sdate,transferin.invno,transferin.invdate,transferin.type,party.pname from (transferin inner join transferindetail on transferin.sno=transferindetail.sno)  inner join party on transferin.pcode = party.pcode where  transferindetail.pno1 = " & LTrim(Str(pname1)) & " and postinginreport=true order by sdate"

                rptOleDbAdapter = New OleDb.OleDbDataAdapter(MySqlStr, pmsConn)
                rsPurchase.Clear()
                rptOleDbAdapter.Fill(rsPurchase)
                Chkbatch = rsPurchase.Rows.Count

                If rsPurchase.Rows.Count > 0 Then

                    dtMain.Rows(dtMain.Rows.Count - 1).Item(5) = rsPurchase.Rows(0).Item("pname")
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(6) = rsPurchase.Rows(0).Item("type")
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(7) = Format(CDate(rsPurchase.Rows(0).Item("sdate")), "dd/MM/yy")
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(8) = rsPurchase.Rows(0).Item("invno")
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(9) = Format(CDate(rsPurchase.Rows(0).Item("invdate")), "dd/MM/yy")
                End If

                ' Sales and posted transfers-out are merged by invdate, so row 0 is the earliest.
                ' Column 10 shows it as type, a dash and invno, for example "S-1045".
                MySqlStr = "select sale.invno,sale.invdate,sale.type,party.pname" &
                  " from (sale inner join saledetail on sale.invno=saledetail.invno) inner join party on sale.pcode = party.pcode" &
                  " where  saledetail.pno1 = " & LTrim(Str(pname1)) &
                  " union select transferout.invno,transferout.invdate,transferout.type,party.pname from (transferout inner join transferoutdetail on transferout.invno=transferoutdetail.invno) inner join party on transferout.pcode = party.pcode where  pno1 = " & LTrim(Str(pname1)) & " and postinginreport = true order by invdate "

                rptOleDbAdapter = New OleDb.OleDbDataAdapter(MySqlStr, pmsConn)
                rsCroom.Clear()
                rptOleDbAdapter.Fill(rsCroom)
                Chkbatch = rsCroom.Rows.Count

                If rsCroom.Rows.Count > 0 Then
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(10) = rsCroom.Rows(0).Item("type") + "-" + rsCroom.Rows(0).Item("invno")
                    dtMain.Rows(dtMain.Rows.Count - 1).Item(11) = Format(CDate(rsCroom.Rows(0).Item("invdate")), "dd/MM/yy")
                    '*****STOCKCHECK*****

                    MySqlStr = "select stock.mrp,stock.salerate,stock.purchaserate,stock.scheme,stock.discount " &
                            "from stock where pno1 = " & LTrim(Str(pname1)) & " order by pno2 desc"

                    rptOleDbAdapter = New OleDb.OleDbDataAdapter(MySqlStr, pmsConn)
                    rsSchemeCheck.Clear()
                    rptOleDbAdapter.Fill(rsSchemeCheck)
                    Chkbatch = rsSchemeCheck.Rows.Count

                    If rsSchemeCheck.Rows.Count > 0 Then
                        ' MRP and discount are shown with two decimals, so 12.5 becomes "12.50".
                        ' The three rates go through DecimalUpto24Num.
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(12) = Format(rsSchemeCheck.Rows(0).Item("mrp"), "#######0.00")
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(13) = DecimalUpto24Num(rsSchemeCheck.Rows(0).Item("salerate"))
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(14) = DecimalUpto24Num(rsSchemeCheck.Rows(0).Item("purchaserate"))
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(15) = DecimalUpto24Num(rsSchemeCheck.Rows(0).Item("scheme"))
                        dtMain.Rows(dtMain.Rows.Count - 1).Item(16) = Format(rsSchemeCheck.Rows(0).Item("discount"), "##0.00")

                    End If
                End If

                ' The product is counted in its group only after all of its cells are written. The
                ' fresh blank row then becomes the target for the next header or product.
                ATOT = ATOT + 1
                dtMain.Rows.Add()
            End If
            I = I + 1

        Next CTR
        ' The last group is never closed inside the loop, so its count is added here. With groups
        ' of 3 and 1 products, GTOT is 4 and only the first group has a "Total : 3" row.
        GTOT = GTOT + ATOT
        dtMain.Rows.Add()

        ' If the last group had more than one product, its subtotal row is labelled "Total"
        ' in bold like the other groups. The grand-total row is then written below it.
        If ATOT > 1 Then
            dtMain.Rows(dtMain.Rows.Count - 1).Item(1) = "Total : " & LTrim(Str(ATOT))
            ARMERGE.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":B")
            dtMain.Rows.Add()
        End If
        ' The grand total is joined with no separator, so 4 products give "G Total4".
        dtMain.Rows(dtMain.Rows.Count - 1).Item(1) = "G Total" & LTrim(Str(GTOT))
        ARMERGE.Add(dtMain.Rows.Count - 1 & ":" & "1" & ":Y")

        ' Clearing DataSource first detaches the previous binding, so the grid picks up the new
        ' column set from dtMain.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 80
        myform.dg.Columns(2).Visible = (chk = 1)
        myform.dg.Columns(3).Width = 80
        myform.dg.Columns(4).Width = 150
        myform.dg.Columns(5).Width = 100
        myform.dg.Columns(6).Width = 100
        myform.dg.Columns(7).Width = 100
        myform.dg.Columns(8).Width = 100
        myform.dg.Columns(9).Width = 100
        myform.dg.Columns(10).Width = 100
        myform.dg.Columns(11).Width = 100
        myform.dg.Columns(12).Width = 100
        myform.dg.Columns(13).Width = 100
        myform.dg.Columns(14).Width = 100
        myform.dg.Columns(15).Width = 100
        myform.dg.Columns(16).Width = 100
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(12).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(16).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(12).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(13).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(14).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(15).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(16).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        For c As Integer = 0 To ARMERGE.Count - 1
            Dim arrstr() As String
            arrstr = ARMERGE(c).ToString.Split(":")
            Dim rno As Integer
            Dim cno As Integer

            rno = Val(arrstr(0))
            cno = Val(arrstr(1))
            If arrstr(2) = "BY" Then
                objFont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rno).Cells(cno).Style.font = objFont
                myform.dg.Rows(rno).Cells(cno).Style.backcolor = Color.Yellow
            ElseIf arrstr(2) = "B" Then

                objFont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rno).Cells(cno).Style.font = objFont

            ElseIf arrstr(2) = "Y" Then

                myform.dg.Rows(rno).Cells(cno).Style.backcolor = Color.Yellow

            ElseIf arrstr(2) = "I" Then
                objFont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(rno).Cells(cno).Style.font = objFont
            End If

        Next

' Normal completion and every progress-bar jump both end here. The party dialog, progress bar,
' work tables and connection are released whichever way the routine finishes.
ShortListCleanup:
        SK_FrmCusparty.Close()
        JK_CloseProgressbar()
        rsshort2.Dispose()
        rsCroom.Dispose()
        rsSchemeCheck.Dispose()
        rsPurchase.Dispose()
        dtMain.Dispose()
        rptOleDbAdapter.Dispose()
        pmsConn.Close()


    End Sub

End Class
