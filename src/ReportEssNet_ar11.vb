Imports System.Data.OleDb

Partial Public Class ReportEssNet
    ''' <summary>
    ''' Runs the regular-customer listing for all doctors. It resets the grid and label on the
    ''' passed form and asks for a date range through Sk_CallDateDialog, returning Nothing if that
    ''' call reports a cancel. It formats cdt1 and cdt2 as yyyy/MM/dd and pushes a new entry onto
    ''' the caller's display stack. It then fills the grid through ar_DoctorWiseRegCustProdDetail,
    ''' with an empty doctor filter and the shared dtMain table. The result is a ListDictionary
    ''' whose key "1" holds the incremented stack position and key "2" the stack array, and under On
    ''' Error Resume Next a failing statement is skipped rather than raised.
    ''' </summary>
    Function SK_RegularCustomerDetailAll(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal Dispstack As Object, ByVal Disprecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next
        pmsConnectionString = constring
        Dim hash_dgcl As New Collections.Specialized.ListDictionary
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Cancel As Boolean = False
        Sk_CallDateDialog(Cancel)
        If Cancel Then Return Nothing
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ' Dispstack is passed by value, so the caller sees this increment only through the
        ' returned key "1"; Disprecord is an array, so the element writes below reach the caller's
        ' array directly.
        Dispstack = Dispstack + 1
        ' Column 0 packs the report title, "PMS" and 5, separated by pipes; columns 1 to 6 store
        ' the form, the connection string and the date range, both in its query format and in its
        ' original form.
        Disprecord(Dispstack, 0) = "Regular Customer Detail All|PMS|" & 5
        Disprecord(Dispstack, 1) = myform
        Disprecord(Dispstack, 2) = constring
        Disprecord(Dispstack, 3) = CStr(P_Dt1)
        Disprecord(Dispstack, 4) = CStr(P_Dt2)
        Disprecord(Dispstack, 5) = CStr(cdt1)
        Disprecord(Dispstack, 6) = CStr(cdt2)
        Disprecord(Dispstack, 7) = ""
        ' An empty doctor argument selects the query without a doctor filter; the remaining empty
        ' strings and 0 fill the optional menu path, legend and letter format.
        ar_DoctorWiseRegCustProdDetail(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, "", dtMain, LoginOperator, "", "", 0)
        hash_dgcl.Add("1", Dispstack)
        hash_dgcl.Add("2", Disprecord)
        Return hash_dgcl
    End Function

    ''' <summary>
    ''' Builds the grouped listing into dtmain and binds it to myform.dg: each doctor gets a yellow
    ''' header row, each customer under it a bold row, and each product a detail row whose first
    ''' cell shows the period only when it changes. P_Dt1 and P_Dt2 must already suit the #...#
    ''' literals of the query, and a nonempty P_TDoctor is pasted verbatim inside In (...), so it
    ''' must be a ready comma-separated list of quoted names.
    ''' </summary>
    Sub ar_DoctorWiseRegCustProdDetail(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal P_TDoctor As String, ByVal dtmain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        Dim OpenCn As New OleDbConnection
        OpenCn.ConnectionString = constring
        OpenCn.Open()
        With myform
            .Text = "Regular Customer Product Wise Listing"
            .lblGSTR.Text = "Regular Customer Doctor Wise And Product Wise Listing From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
            .Show()
        End With

        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim dr1 As DataRow
        Dim PartyName As String = String.Empty
        Dim prevdoc As String = ""
        Dim doctor As String = ""
        Dim divis As String = ""
        Dim compcode As String = ""
        Dim PartyCode As String = ""
        Dim PartyAdd1 As String = ""
        Dim PartyAdd2 As String = ""
        Dim cnt As Integer
        Dim cnt1 As Integer
        Dim PrevPartyName As String
        Dim prevperiod As String
        Dim prevFromDate As String
        PrevPartyName = ""
        prevperiod = ""
        prevFromDate = ""
        Dim alShade As New ArrayList
        Dim vfrmdate, vtodate As String
        Dim sSql As String

        ' The first Company row supplies the year bounds used below when a customer record has no
        ' From or To date; if the table is empty the row lookup fails and, under On Error Resume
        ' Next, both bounds stay unset.
        sSql = "Select * From Company"
        da.SelectCommand = New OleDbCommand(sSql, OpenCn)
        da.Fill(dt)
        vfrmdate = Format(dt.Rows(0).Item("YearFrom"), "dd/MM/yy")
        vtodate = Format(dt.Rows(0).Item("YearTo"), "dd/MM/yy")

        ' Six string columns match the grid layout; column 0 carries doctor, customer or period
        ' text depending on the row type.
        dtmain.Columns.Add(New DataColumn("REF BY/CUSTOMER/PERIOD", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("QTY", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("FOR DAYS", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("PROD-GROUP", GetType(System.String)))
        dtmain.Columns.Add(New DataColumn("COMPANY NAME", GetType(System.String)))

        '----------- PROGRESS BAR ------------------
        JK_ShowProgressbar("Regular Customer Product Wise", "Preparing...", myform, 0, 0, "")
        ' Both queries return one row per product line, and the Order By on doctor, customer, from
        ' date and product lets the loop below find group breaks by comparing each row with the
        ' previous one. Left joins keep lines whose doctor, product or maker company is missing,
        ' and those fields arrive as nulls.
        If P_TDoctor = "" Then
            sSql = "SELECT party.pname As Party, RegularCust.Fromdate As Fdate, RegularCust.Todate As Tdate, Doctor.Pname As Doctor, product.pname As Product, RegularCustdetail.Quantity As Qty, RegularCustdetail.ForDays As Days, product.groupname As Groupname, party_1.pname As Company " & _
                 "FROM ((RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) INNER JOIN party ON RegularCust.Pcode = party.pcode) INNER JOIN (RegularCustdetail LEFT JOIN (product LEFT JOIN party AS party_1 ON product.company = party_1.pcode) ON RegularCustdetail.Pno1 = product.pno1) ON RegularCust.Sno = RegularCustdetail.Sno " & _
                 "Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# " & _
                 "Order By Doctor.Pname,Party.Pname,Fromdate,Product.Pname"
        Else
            sSql = "SELECT party.pname As Party, RegularCust.Fromdate As Fdate, RegularCust.Todate As Tdate, Doctor.Pname As Doctor, product.pname As Product, RegularCustdetail.Quantity As Qty, RegularCustdetail.ForDays As Days, product.groupname As Groupname, party_1.pname As Company " & _
                 "FROM ((RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) INNER JOIN party ON RegularCust.Pcode = party.pcode) INNER JOIN (RegularCustdetail LEFT JOIN (product LEFT JOIN party AS party_1 ON product.company = party_1.pcode) ON RegularCustdetail.Pno1 = product.pno1) ON RegularCust.Sno = RegularCustdetail.Sno " & _
                 "Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Doctor.Pname In (" & P_TDoctor & ") " & _
                 "Order By Doctor.Pname,Party.Pname,Fromdate,Product.Pname"
        End If
        dt.Dispose()

        dt = New DataTable
        da.SelectCommand = New OleDbCommand(sSql, OpenCn)
        da.Fill(dt)
        ' A True result from the progress call ends the routine early, closing the connection and
        ' progress bar before any row is added to dtmain.
        If JK_ReSetProgressbar("Regular Customer Product Wise Listing", "Preparing...", 0, 0, "", -1) = True Then OpenCn.Close() : JK_CloseProgressbar() : Exit Sub

        ' A blank first row sets the listing apart from the top of the grid.
        dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)

        Dim tcnt As Integer
        tcnt = 0
        Dim vry As Object
        If dt.Rows.Count > 0 Then
            For cnt1 = 0 To dt.Rows.Count - 1
                cnt = cnt1
                ' DBNull converts to an empty string, so both null and empty doctor names are
                ' grouped under "BLANK".
                If dt.Rows(cnt).Item("Doctor").ToString <> "" Then
                    doctor = dt.Rows(cnt).Item("Doctor")
                Else
                    doctor = "BLANK"
                End If
                ' prevdoc starts as "" and doctor is never "", so the first data row always opens
                ' a doctor group.
                If doctor <> prevdoc Then
                    ' tcnt counts product rows written for the current doctor, so a spacer row
                    ' goes between doctor groups but not before the first one.
                    If tcnt > 0 Then
                        dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
                    End If
                    dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
                    dr1.Item(0) = doctor
                    ' alShade records "row:column:code" for the doctor cell, using the index of
                    ' the row just added, e.g. "1:0:Y" for the first doctor after the leading
                    ' blank row.
                    alShade.Add(CStr(dtmain.Rows.Count - 1) + ":" + "0" + ":" + "Y")

                    tcnt = 0
                    ' Clearing the previous customer forces a customer header even when the same
                    ' customer appears under the next doctor.
                    PrevPartyName = ""
                End If

                If Not IsDBNull(dt.Rows(cnt).Item("Doctor")) Then
                    If dt.Rows(cnt).Item("Doctor") <> "" Then
                        prevdoc = dt.Rows(cnt).Item("Doctor")
                    Else
                        prevdoc = "BLANK"
                    End If
                Else
                    prevdoc = "BLANK"
                End If
                ' A null customer name leaves PartyName at its previous value, so such a line
                ' joins the preceding customer's group.
                If Not IsDBNull(dt.Rows(cnt).Item("Party")) Then
                    PartyName = dt.Rows(cnt).Item("Party")
                End If

                If PartyName <> PrevPartyName Then
                    dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
                    dr1.Item(0) = PartyName
                    alShade.Add(CStr(dtmain.Rows.Count - 1) + ":" + "0" + ":" + "B")
                    ' Resetting prevperiod makes the first period of each customer print even if
                    ' it matches the last period of the previous customer.
                    prevFromDate = ""
                    prevperiod = ""
                End If
                If Not IsDBNull(dt.Rows(cnt).Item("Party")) Then
                    PrevPartyName = dt.Rows(cnt).Item("Party")
                End If

                ' Missing From or To dates fall back to the company year bounds read earlier, each
                ' shown as dd/MM/yy.
                If dt.Rows(cnt).Item("Fdate").ToString <> "" Then
                    PartyAdd1 = Format(dt.Rows(cnt).Item("Fdate"), "dd/MM/yy")
                Else
                    PartyAdd1 = vfrmdate
                End If
                If dt.Rows(cnt).Item("Tdate").ToString <> "" Then
                    PartyAdd2 = Format(dt.Rows(cnt).Item("Tdate"), "dd/MM/yy")
                Else
                    PartyAdd2 = vtodate
                End If

                prevFromDate = PartyAdd1 & " - " & PartyAdd2

                ' Both branches add exactly one detail row, and only the first row of a run of
                ' identical periods shows the period text in column 0. For the first doctor and
                ' customer, for example, the rows are 0 blank, 1 doctor, 2 customer, then 3 with
                ' the period and the first product.
                If prevFromDate <> prevperiod Then
                    dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
                    dr1.Item(0) = prevFromDate
                Else
                    dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
                End If
                prevperiod = prevFromDate

                dr1.Item(1) = dt.Rows(cnt).Item("Product")

                dr1.Item(2) = dt.Rows(cnt).Item("Qty")
                dr1.Item(3) = dt.Rows(cnt).Item("Days")
                ' Null group or company values leave their cells empty instead of being assigned.
                If Not IsDBNull(dt.Rows(cnt).Item("Groupname")) Then
                    dr1.Item(4) = dt.Rows(cnt).Item("Groupname")
                End If
                If Not IsDBNull(dt.Rows(cnt).Item("Company")) Then
                    dr1.Item(5) = dt.Rows(cnt).Item("Company")
                End If
                vry = doctor & "-" & dt.Rows(cnt).Item("Party")
                tcnt = tcnt + 1
            Next cnt1
        End If

        ' A closing blank row ends the listing.
        dr1 = dtmain.NewRow() : dtmain.Rows.Add(dr1)
        With myform.dg
            ' Clearing rows, columns and the data source first makes the grid rebuild its columns
            ' from dtmain's six columns, which the width and alignment settings below address by
            ' position.
            .Rows.Clear()
            .Columns.Clear()
            .datasource = Nothing
            .datasource = dtmain

            .columns(0).width = 220
            .columns(1).width = 230
            .columns(2).width = 60
            .columns(3).width = 80
            .columns(4).width = 100
            .columns(5).width = 220

            .columns(0).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleLeft
            .columns(1).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleLeft
            ' Quantity and days are right-aligned like numbers even though dtmain stores them as
            ' strings.
            .columns(2).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleRight
            .columns(3).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleRight
            .columns(4).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleLeft
            .columns(5).defaultcellstyle.alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        End With


        JK_CloseProgressbar()

        Dim ShadeArrLen As Integer
        Dim ShadeArr() As String
        Dim Rix As Integer
        Dim Cix As Integer
        Dim ff As Font
        ShadeArrLen = alShade.Count - 1
        For i = 0 To ShadeArrLen
            ShadeArr = alShade(i).ToString.Split(":")
            Rix = Val(ShadeArr(0))
            Cix = Val(ShadeArr(1))

            If CStr(ShadeArr(2)) = "BY" Then
                ff = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Rix).Cells(Cix).Style.font = ff
                myform.dg.Rows(Rix).Cells(Cix).Style.backcolor = Color.Yellow
            ElseIf CStr(ShadeArr(2)) = "B" Then
                ff = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Rix).Cells(Cix).Style.font = ff
            ElseIf CStr(ShadeArr(2)) = "Y" Then
                myform.dg.Rows(Rix).Cells(Cix).Style.backcolor = Color.Yellow
            ElseIf CStr(ShadeArr(2)) = "I" Then
                ff = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(Rix).Cells(Cix).Style.font = ff
            End If
        Next i

        dt.Dispose()

        OpenCn.Close()
    End Sub
End Class
