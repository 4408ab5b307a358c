Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Builds a grouped regular-customer listing into dtMain and shows it in myform's grid. It
    ''' reads the first company row's financial-year bounds, then runs one query over
    ''' regular-customer detail rows filtered by date range, doctor, company and product-group
    ''' lists, sorted by the ORDER BY text in bfstring. The sorted rows are walked once, and a
    ''' header row is emitted whenever the doctor (only when dg is True), the company or group, or
    ''' the period changes. The position and style code of each header cell is queued in alst as
    ''' "row:col:code" text and applied as grid cell styles after binding. The progress bar is
    ''' checked before the query and on every row, and a cancel closes the bar and the connection
    ''' and leaves at once.
    ''' </summary>
    Public Sub ar_DoctorWiseRegCustGROUPCOMPNAY(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal P_TDoctor As String, ByVal p_tprod1 As String, ByVal P_TPROD2 As String, ByVal R_GROUP As Integer, ByVal dg As Boolean, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Under On Error Resume Next a failing statement, such as reading Rows(0) of an empty
        ' company table, is skipped and execution carries on with the next line.
        On Error Resume Next
        pmsConnectionString = constring


        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim ctrlno, i As Integer
        Dim prevGroup, bfstring, prnstring, strprod, strcustname, sql As String
        Dim afont As System.Drawing.Font
        Dim alst As New ArrayList
        Dim da As New OleDb.OleDbDataAdapter
        Dim dacomp As New DataTable
        Dim ds As New DataTable
        Dim ro As DataRow
        Dim strCAT As String = String.Empty
        bfstring = "" : prevGroup = ""
        myform.text = "Group Company Wise Regular Customer Detail"
        myform.show()
        ' YearFrom and YearTo from the first company row are formatted as MM/dd/yy for use inside
        ' #...# date literals; for example, 1 April 2023 becomes "04/01/23".
        Dim SQLComp As String = "Select * from company"
        da.SelectCommand = New OleDb.OleDbCommand(SQLComp, cn)
        da.Fill(dacomp)
        Dim C_yrfrom As String = Format(dacomp.Rows(0)!YearFrom, "MM/dd/yy")
        Dim c_yrto As String = Format(dacomp.Rows(0)!YearTo, "MM/dd/yy")

        ' JK_ReSetProgressbar returning True is treated as a cancel, so nothing is queried and the
        ' open connection is closed before leaving.
        Call JK_ShowProgressbar("Regular Customer Company Group Wise", "Preparing...", myform, 0, 0, "")
        If JK_ReSetProgressbar("Regular Customer Company Group Wise", "Preparing...", 0, 0, "", -1) = True Then Call JK_CloseProgressbar() : cn.Close() : Exit Sub

        Dim firstctrl As String
        Dim lastctrl As String
        Dim cr As Integer
        Dim str As String = ""
        ' dg decides whether doctors form an outer grouping level, and R_GROUP = 1 groups by the
        ' product's company name (party_1) while any other value groups by product group. The
        ' bfstring order must match the change checks in the loop: doctor, then grouping key, then
        ' Fromdate, so that each header appears once per run of rows.
        If dg = True Then
            If R_GROUP = 1 Then
                strprod = "REF BY/COMPANY/PERIOD"
                bfstring = "Order By Doctor.Pname,Party_1.Pname,Fromdate,Product.Pname"
            Else
                strprod = "REF BY/GROUP/PERIOD"
                bfstring = "Order By Doctor.Pname,PRODUCT.GROUPNAME,Fromdate,Product.Pname"
            End If
            myform.lblGSTR.text = "Doctor Wise Regular Customer Detail From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
            myform.text = "Doctor Wise Regular Customer Detail"
        Else
            If R_GROUP = 1 Then
                strprod = "COMPANY/PERIOD"
                bfstring = "Order By Party_1.Pname,Fromdate,Product.Pname"
            Else
                strprod = "GROUP/PERIOD"
                bfstring = "Order By PRODUCT.GROUPNAME,Fromdate,Product.Pname"
            End If
            myform.lblGSTR.text = "Company/Group Wise Regular Customer Detail From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
            myform.text = "Company/Group Wise Regular Customer Detail"
        End If
        ' Both branches add the same seven columns in the same order, because the loop and the
        ' width settings address them by index 0–6. Column 0 carries headers and periods, and
        ' column 4 holds whichever of group or company is not the grouping key.
        If dg = True Then
            If R_GROUP = 1 Then
                dtMain.Columns.Add(New DataColumn("REF BY/COMPANY/PERIOD", GetType(String)))
            Else
                dtMain.Columns.Add(New DataColumn("REF BY/GROUP/PERIOD", GetType(String)))
            End If
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
            dtMain.Columns.Add(New DataColumn("FOR DAYS", GetType(String)))
            If R_GROUP = 1 Then
                dtMain.Columns.Add(New DataColumn("PROD-GROUP", GetType(String)))
            Else
                dtMain.Columns.Add(New DataColumn("COMPANY", GetType(String)))
            End If
            dtMain.Columns.Add(New DataColumn("CUSTOMER NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("DOCTOR NAME", GetType(String)))
        Else
            If R_GROUP = 1 Then
                dtMain.Columns.Add(New DataColumn("COMPANY/PERIOD", GetType(String)))
            Else
                dtMain.Columns.Add(New DataColumn("GROUP/PERIOD", GetType(String)))
            End If
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
            dtMain.Columns.Add(New DataColumn("FOR DAYS", GetType(String)))
            If R_GROUP = 1 Then
                dtMain.Columns.Add(New DataColumn("PROD-GROUP", GetType(String)))
            Else
                dtMain.Columns.Add(New DataColumn("COMPANY", GetType(String)))
            End If
            dtMain.Columns.Add(New DataColumn("CUSTOMER NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("DOCTOR NAME", GetType(String)))
        End If


        ' Doctor and product/company are LEFT JOINed, and a missing From or To date falls back to
        ' the year bounds through IIF(ISNULL(...)). P_Dt1 and P_Dt2 go inside #...# and must be
        ' dates the provider parses. The three list parameters are pasted into IN(...) as is, so
        ' they must already be comma-separated, quoted where needed.
        sql = "SELECT party.pname As Party, IIF(ISNULL(RegularCust.Fromdate)=TRUE,#" & C_yrfrom & "#,RegularCust.Fromdate) As Fdate, IIF(ISNULL(RegularCust.Todate)=TRUE,#" & c_yrto & "#,RegularCust.Todate) As Tdate, Doctor.Pname As Doctor, product.pname As Product, RegularCustdetail.Quantity As Qty, RegularCustdetail.ForDays As Days, product.groupname As Groupname, party_1.pname As Company FROM ((RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) INNER JOIN party ON RegularCust.Pcode = party.pcode)  INNER JOIN (RegularCustdetail LEFT JOIN (product LEFT JOIN party AS party_1 ON product.company = party_1.pcode)  ON RegularCustdetail.Pno1 = product.pno1) ON RegularCust.Sno = RegularCustdetail.Sno Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Doctor.Pname In (" & P_TDoctor & ") AND  PRODUCT.COMPANY IN(" & p_tprod1 & ") AND PRODUCT.GROUPNAME IN(" & P_TPROD2 & ")" & bfstring & ""


        da.SelectCommand = New OleDb.OleDbCommand(sql, cn)
        da.Fill(ds)
        myform.show()
        ' A blank first row is added before any data, so the first header lands at table row 1,
        ' and alst indices count that row.
        ro = dtMain.NewRow
        dtMain.Rows.Add(ro)
        ctrlno = 0
        If ds.Rows.Count > 0 Then
            Dim totalcustrec As Integer
            Dim tempcust As String
            Dim flag As Boolean
            Dim catrowindex As Integer
            Dim catcolindex As Integer
            ' The input rows are in sorted order, and strCAT, prevGroup and lastctrl hold the
            ' previous row's doctor, group and period for the change checks.
            For i = 0 To ds.Rows.Count - 1
                If JK_ReSetProgressbar("Regular Customer Company Group Wise", "Preparing...", 0, 0, "", -1) = True Then Call JK_CloseProgressbar() : cn.Close() : Exit Sub
                ' When the doctor changes, a blank separator row is added only if the previous
                ' doctor had detail rows, followed by a yellow doctor header. prevGroup is cleared
                ' so the group header repeats. Example: rows D1/A, D1/B, D2/A give D1, A, details,
                ' B, details, blank, D2, A, details.
                If dg = True Then
                    If ds.Rows(i)("Doctor") <> "" Then
                        tempcust = ds.Rows(i)("Doctor")
                    Else
                        tempcust = "BLANK"
                    End If
                    If tempcust <> strCAT Then
                        If totalcustrec > 0 Then
                            ro = dtMain.NewRow
                            dtMain.Rows.Add(ro)
                        End If
                        ro = dtMain.NewRow
                        dtMain.Rows.Add(ro)
                        ro(0) = tempcust
                        alst.Add((dtMain.Rows.Count - 1).ToString & ":" & 0 & ":Y")
                        totalcustrec = 0
                        prevGroup = ""
                    End If
                    If ds.Rows(i)("Doctor") <> "" Then
                        strCAT = ds.Rows(i)("Doctor")
                    Else
                        strCAT = "BLANK"
                    End If
                End If
                If R_GROUP = 1 Then
                    prnstring = ds.Rows(i)("COMPANY")
                Else
                    prnstring = ds.Rows(i)("GROUPNAME")
                End If
                ' A new company or group name adds a bold header in column 0. Clearing lastctrl
                ' makes the first detail row under it show its period.
                If prnstring <> prevGroup Then
                    ro = dtMain.NewRow
                    dtMain.Rows.Add(ro)
                    ro(0) = prnstring

                    alst.Add((dtMain.Rows.Count - 1).ToString & ":" & 0 & ":B")
                    firstctrl = ""
                    lastctrl = ""
                End If

                If R_GROUP = 1 Then
                    prevGroup = ds.Rows(i)("COMPANY")
                Else
                    prevGroup = ds.Rows(i)("GROUPNAME")
                End If

                ' The period label is formatted as "dd/MM/yy - dd/MM/yy", for example "01/04/23 -
                ' 31/03/24". It is written into column 0 only when it differs from the previous
                ' detail row's label, and otherwise column 0 stays blank.
                firstctrl = Format(ds.Rows(i)("Fdate"), "dd/MM/yy") & " - " & Format(ds.Rows(i)("Tdate"), "dd/MM/yy")
                If firstctrl <> lastctrl Then
                    ro = dtMain.NewRow
                    dtMain.Rows.Add(ro)
                    ro(0) = firstctrl
                Else
                    ro = dtMain.NewRow
                    dtMain.Rows.Add(ro)
                End If
                lastctrl = firstctrl
                ro(1) = ds.Rows(i)("Product")
                ro(2) = ds.Rows(i)("Qty")
                ro(3) = ds.Rows(i)("Days")
                If R_GROUP = 1 Then
                    ro(4) = ds.Rows(i)("GroupName")
                Else
                    ro(4) = ds.Rows(i)("Company")
                End If
                ro(5) = ds.Rows(i)("PARTY")
                ro(6) = ds.Rows(i)("DOCTOR")
                ' totalcustrec counts detail rows under the current doctor and is used only to
                ' decide on the separator row.
                totalcustrec = totalcustrec + 1
                ctrlno = ctrlno + 1
            Next
        End If
        ' A trailing blank row closes the listing.
        ro = dtMain.NewRow
        dtMain.Rows.Add(ro)

        ' Once the grid is bound to dtMain its rows follow the table's order, which is what lets
        ' the queued alst row numbers address grid rows.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 150
        myform.dg.Columns(2).Width = 60
        myform.dg.Columns(3).Width = 90
        myform.dg.Columns(4).Width = 150
        myform.dg.Columns(5).Width = 150
        myform.dg.Columns(6).Width = 220
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        ' Each queued entry is split on ':' into row, column and code. "B" sets a bold Tahoma 8
        ' font, "Y" a yellow background, "BY" both, and "I" italic.
        For i = 0 To alst.Count - 1
            Dim pord() As String = alst.Item(i).ToString.Split(":")
            ctrlno = Val(pord(0))
            Dim ctrlcolno As Integer = Val(pord(1))
            If pord(2) = "BY" Then
                afont = New Font("Tahoma", 8.0, FontStyle.Bold)
                myform.dg.Rows(ctrlno).Cells(ctrlcolno).Style.font = afont
                myform.dg.Rows(ctrlno).Cells(ctrlcolno).Style.backcolor = Color.Yellow
            ElseIf pord(2) = "B" Then

                afont = New Font("Tahoma", 8.0, FontStyle.Bold)
                myform.dg.Rows(ctrlno).Cells(ctrlcolno).Style.font = afont
            ElseIf pord(2) = "Y" Then
                myform.dg.Rows(ctrlno).Cells(ctrlcolno).Style.backcolor = Color.Yellow
            ElseIf pord(2) = "I" Then
                afont = New Font("Tahoma", 8.0, FontStyle.Italic)
                myform.dg.Rows(ctrlno).Cells(ctrlcolno).Style.font = afont
            End If
        Next

        ' The progress bar, the company table and the connection are released before
        ' SK_FrmCusparty is closed.
        Call JK_CloseProgressbar()
        dacomp.Dispose()
        cn.Close()

        SK_FrmCusparty.Close()

    End Sub
End Class
