Partial Public Class ReportEssNet

    Private Sub AS_RegularCustomerReport_PartyWise_160911(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal doctorcode As String, ByVal partyCode As String, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With On Error Resume Next, any failing statement, for example adding a null quantity or
        ' days value to a running total, is skipped and the build carries on with the next
        ' statement.
        On Error Resume Next

        pmsConnectionString = constring 'report priview connection
        Dim cnMain As New System.Data.OleDb.OleDbConnection()
        pmsOpenConnection(cnMain)
        Dim adpMain As New System.Data.OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim dt1 As New DataTable

        Dim k4 As Integer
        Dim rs1 As DataRow
        Dim str As String = String.Empty

        Dim samplefont As Font
        Dim mylist As New ArrayList


        Dim rwIndex As Integer
        Dim rwIndex1 As Integer

        myform.lblGSTR.text = " Regular Customer Report (Party Wise) From : " & Format(cdt1, "dd/MM/yy") & " To : " & Format(cdt2, "dd/MM/yy")
        myform.text = "Regular Customer Report"

        rs1 = dtMain.NewRow()
        dtMain.Rows.Add(rs1)

        ' dtMain was passed ByVal, so reassigning it here gives this method its own eight-column
        ' table of strings and leaves the caller's variable pointing at the table it passed in.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NO", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("DATE", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("REF BY", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("FROM DATE", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("TO DATE", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("PRODUCT", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("DOSE", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("FOR DAYS", GetType(System.String)))


        JK_ShowProgressbar("Regular Customer Report (Party Wise)", "Preparing...", myform, 0, 0, "")


        Dim sSql1 As String


        Dim cntRows As Integer
        Dim loopCntr As Integer

        Dim partycodestr As String

        Dim ihd As Integer

        Dim srno As Object

        Dim partycount As Integer
        Dim totalcount As Long

        Dim billcount As Integer


        Dim toqty As Double

        Dim todays As Long

        Dim bltoqty As Double

        Dim bltodays As Long


        ' A cancel check before the query runs; when it returns True, the connection opened above
        ' is closed and nothing is bound to the grid.
        If JK_ReSetProgressbar("Regular Customer Report (Party Wise)", "Preparing...", 0, 0, "", -1) Then
            cnMain.Close()
            Return
        End If
        ' The query yields one row per bill (Sno) and product, summing Quantity and ForDays across
        ' matching detail lines. doctorcode and partyCode are spliced in as IN lists, and the
        ' dates use the #MM/dd/yyyy# literal form. Ordering by party name, then sale date, keeps
        ' each party's rows together, which the name-change test in the loop depends on.
        sSql1 = " SELECT RegularCust.Sno, RegularCust.Sdate, Doctor.Pname AS RefBy, " & _
                " RegularCust.Fromdate, RegularCust.Todate, party.pname AS PartyName, " & _
                " sum(RegularCustdetail.Quantity) as quantity, sum(RegularCustdetail.ForDays) as fordays, product.pname AS ProductName" & _
                " FROM  ((party RIGHT OUTER JOIN (RegularCust INNER JOIN Doctor ON RegularCust.Doctorno = Doctor.sno) " & _
                "ON party.pcode = RegularCust.Pcode) LEFT OUTER JOIN " & _
                "(product RIGHT OUTER JOIN RegularCustdetail ON product.pno1 = RegularCustdetail.Pno1) " & _
                "ON RegularCust.Sno = RegularCustdetail.Sno) where regularcust.doctorno in(" & doctorcode & ") and regularcust.pcode in (" & partyCode & ") and " & _
                " regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & _
                "# and #" & Format(cdt2, "MM/dd/yyyy") & _
                "#  group by RegularCust.Sno, RegularCust.Sdate, Doctor.Pname,RegularCust.Fromdate, " & _
                "RegularCust.Todate, party.pname,product.pname order by party.pname,regularcust.sdate"

        adpMain.SelectCommand = New OleDb.OleDbCommand(sSql1, cnMain)

        adpMain.Fill(dt1)
        ' The connection is closed once the rows are filled, and everything after this works only
        ' on dt1 in memory.
        cnMain.Close()

        cntRows = dt1.Rows.Count()

        loopCntr = 0

        totalcount = dt1.Rows.Count


        ' The table always starts with one blank row, so even an empty result binds a grid with
        ' its headers.
        rs1 = dtMain.NewRow()
        dtMain.Rows.Add(rs1)


        srno = 0

        If dt1.Rows.Count > 0 Then

            partycount = 0
            billcount = 0
            toqty = 0
            todays = 0
            bltoqty = 0
            bltodays = 0
            partycodestr = ""

            srno = 0

            For ihd = 0 To dt1.Rows.Count - 1


                ' Cancellation is checked again for every source row, so the user can stop partway
                ' through a long build.
                If JK_ReSetProgressbar("Regular Customer Report (Party Wise)", "Preparing...", 0, 0, "", -1) Then
                    Return
                End If

                ' A new party begins whenever the name changes. For rows A, A, B this gives a
                ' heading for A, two detail rows, "Party Total: 2", a heading for B and one detail
                ' row. B gets no total line because its count is only 1.
                If partycodestr = "" Or partycodestr.ToString <> dt1.Rows(ihd).Item("partyname") Then

                    ' No total is written before the first heading, because partycodestr is still
                    ' empty at that point.
                    If partycodestr.ToString <> "" Then

                        If partycount > 1 Then

                            rs1 = dtMain.NewRow
                            dtMain.Rows.Add(rs1)

                            rs1.Item(2) = "Party Total: " & partycount
                            ' Each mylist entry has the form "row:column:code". The row is Count -
                            ' 1, the index of the row just added, and it matches the grid row
                            ' index once dtMain is bound, because rows are only ever appended.
                            mylist.Add(dtMain.Rows.Count - 1 & ":2:I")

                            rs1.Item(6) = CStr(toqty)
                            mylist.Add(dtMain.Rows.Count - 1 & ":6:I")

                            rs1.Item(7) = CStr(todays)
                            mylist.Add(dtMain.Rows.Count - 1 & ":7:I")

                        End If

                    End If

                    rs1 = dtMain.NewRow
                    dtMain.Rows.Add(rs1)

                    rs1.Item(2) = dt1.Rows(ihd).Item("partyname")
                    mylist.Add(dtMain.Rows.Count - 1 & ":2:Y")

                    partycodestr = dt1.Rows(ihd).Item("partyname")

                    partycount = 0
                    toqty = 0
                    todays = 0
                    ' billcount goes up once for each party heading, so it counts parties and
                    ' decides whether a grand total is shown.
                    billcount = billcount + 1
                    ' Resetting srno makes the first bill of each new party print its bill fields,
                    ' even if its Sno equals the last Sno of the previous party.
                    srno = 0

                End If

                rs1 = dtMain.NewRow
                dtMain.Rows.Add(rs1)


                k4 = 0

                ' The bill number, dates and doctor are written only on the first product line of
                ' each bill. Bill 12 with two products gives one full row followed by a row
                ' holding only product, quantity and days.
                If srno = 0 Or srno <> dt1.Rows(ihd).Item("sno") Then

                    rs1.Item(0) = dt1.Rows(ihd).Item("sno")
                    rs1.Item(1) = Format(dt1.Rows(ihd).Item("sdate"), "dd/MM/yy")
                    rs1.Item(2) = dt1.Rows(ihd).Item("refby")

                    rs1.Item(3) = Format(dt1.Rows(ihd).Item("fromdate"), "dd/MM/yy")
                    rs1.Item(4) = Format(dt1.Rows(ihd).Item("todate"), "dd/MM/yy")

                    srno = dt1.Rows(ihd).Item("sno")

                End If

                rs1.Item(5) = dt1.Rows(ihd).Item("productname")

                rs1.Item(6) = dt1.Rows(ihd).Item("quantity")
                ' toqty and todays total the current party and are reset at each heading, while
                ' bltoqty and bltodays run across the whole report.
                toqty = toqty + dt1.Rows(ihd).Item("quantity")
                bltoqty = bltoqty + dt1.Rows(ihd).Item("quantity")

                rs1.Item(7) = dt1.Rows(ihd).Item("fordays")
                todays = todays + dt1.Rows(ihd).Item("fordays")
                bltodays = bltodays + dt1.Rows(ihd).Item("fordays")

                partycount = partycount + 1

                loopCntr = loopCntr + 1


            Next

            ' The loop writes a party's total only when the next party starts, so the last party's
            ' total is written here after the loop ends.
            If partycount > 1 Then

                rs1 = dtMain.NewRow
                dtMain.Rows.Add(rs1)

                rs1.Item(2) = "Party Total: " & partycount
                mylist.Add(dtMain.Rows.Count - 1 & ":2:I")

                rs1.Item(6) = CStr(toqty)
                mylist.Add(dtMain.Rows.Count - 1 & ":6:I")

                rs1.Item(7) = CStr(todays)
                mylist.Add(dtMain.Rows.Count - 1 & ":7:I")

            End If

            ' A grand total appears only when more than one party was listed. Its count,
            ' totalcount, is the number of query rows, and blank rows come before and after it.
            If billcount > 1 Then


                rs1 = dtMain.NewRow
                dtMain.Rows.Add(rs1)

                rs1 = dtMain.NewRow
                dtMain.Rows.Add(rs1)

                rs1.Item(2) = "G Total : " & totalcount
                mylist.Add(dtMain.Rows.Count - 1 & ":2:Y")

                rs1.Item(6) = CStr(bltoqty)
                mylist.Add(dtMain.Rows.Count - 1 & ":6:Y")
                rs1.Item(7) = CStr(bltodays)
                mylist.Add(dtMain.Rows.Count - 1 & ":7:Y")


                rs1 = dtMain.NewRow
                dtMain.Rows.Add(rs1)

            End If

        End If


        ' Clearing DataSource before rebinding makes the grid rebuild its columns from the new
        ' table.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource() = dtMain


        ' Widths and alignments are set by position and follow the column order above. Quantity
        ' and days (6 and 7) are right-aligned, in their cells and in their headers.
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 200
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(5).Width = 220
        myform.dg.Columns(6).Width = 80
        myform.dg.Columns(7).Width = 80

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        myform.dg.Columns(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight


        For k As Integer = 0 To mylist.Count - 1

            Dim valsplit() As String = mylist.Item(k).ToString.Split(":")

            rwIndex = Val(valsplit(0))
            rwIndex1 = Val(valsplit(1))

            If valsplit(2) = "BY" Then
                samplefont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rwIndex).Cells(rwIndex1).Style.font = samplefont
                myform.dg.Rows(rwIndex).Cells(rwIndex1).Style.backcolor = Color.Yellow

            ElseIf valsplit(2) = "B" Then
                samplefont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rwIndex).Cells(rwIndex1).Style.font = samplefont

            ElseIf valsplit(2) = "Y" Then
                myform.dg.Rows(rwIndex).Cells(rwIndex1).Style.backcolor = Color.Yellow

            ElseIf valsplit(2) = "I" Then
                samplefont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(rwIndex).Cells(rwIndex1).Style.font = samplefont

            End If
        Next
        ' The progress display opened at the start is closed once the grid is filled and styled.
        JK_CloseProgressbar()
    End Sub

End Class
