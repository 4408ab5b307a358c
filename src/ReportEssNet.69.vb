' Builds a doctor, company and product sales report into a grid on the form passed in as myform.
' It first opens a selection form through JK_ModCusparty.JK_LoadCusparty, then reads the ticked
' doctors, companies and invoice types back from the three grids of SK_FrmCusparty and turns them
' into comma lists and a query choice. A UNION query over sale and transfer-out invoices fills a
' table ordered by doctor, company and product. One pass over that table writes header, product
' and total rows into a new four-column DataTable. Cell styles are recorded as row:column:code
' strings during that pass and applied to myform.dg only after the table is bound.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet


    ''' <summary>
    ''' myform is late-bound, so it must expose lblGSTR, text, show and a grid named dg with at
    ''' least four columns, or the member calls fail at run time.
    ''' </summary>
    Public Sub ar_DoctorSaleProductWise_210320(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any run-time error, such as a failing query or a DBNull read into a String, moves on to
        ' the next statement instead of leaving the method. A failed Fill, for example, leaves
        ' t_Table empty, and the report then shows only blank rows.
        On Error Resume Next
        Dim cn As New OleDb.OleDbConnection
        cn.ConnectionString = constring
        cn.Open()
        Dim cnt1 As Integer
        Dim cnt2 As Integer
        Dim sSql As String = String.Empty
        Dim sSql1 As String = ""
        Dim sSql2 As String = ""
        Dim sSql3 As String = ""
        Dim sSql4 As String = ""
        Dim cgroupname As String = ""
        Dim prevDoctor As String = ""
        Dim tAmount As Double
        Dim tfinaldocamt As Double
        Dim tgfinalqty As Integer
        Dim cPname As String = ""
        Dim cOldParty As String = ""
        Dim nQty As Double
        Dim nmsg As Double
        Dim invdate As String = ""
        Dim z, po As Integer
        Dim z1 As DataRow
        Dim adp1 As New OleDb.OleDbDataAdapter
        Dim iParti As String = ""
        Dim iCol As String = ""
        Dim iwidth As String = ""
        Dim iformat As String = ""
        Dim iParti1 As String = ""
        Dim iCol1 As String = ""
        Dim iwidth1 As String = ""
        Dim iformat1 As String = ""
        Dim Xtrfld As String = ""
        Dim Xtrcol As String = ""
        Dim Xtrwidth As String = ""
        Dim Xtralign As String = ""
        Dim t_Table As New DataTable
        Dim newFont As Font
        Dim myTag As New ArrayList

        ' Each selection list is given as a query, a comma-separated header list, column widths
        ' and formats. The same open connection serves both lists.
        iParti = "Select PNAME,SNO From Doctor ORDER BY PNAME "
        iCol = "DOCTOR NAME, D NO"
        iwidth = "3000,1000"
        iformat = "1,1"
        iParti1 = "Select Distinct Party.Pname As Company,PARTY.PCODE From Product INNER JOIN Party On Product.Company = Party.Pcode Order By Party.Pname"
        iCol1 = "COMPANY NAME, PCODE"
        iwidth1 = "3000,1000"
        iformat1 = "1,1"
        ' The invoice-type list gives two entries, SALE and TRANSFEROUT. The code below reads them
        ' as rows 0 and 1 of DataGridView3.
        Xtrfld = "|SL|SALE,TRANSFEROUT"
        Xtrcol = "SELECT INVOICE TYPE"
        Xtrwidth = "2000"
        Xtralign = "1"
        sSql = "Invoice Type Doctor / Company Wise Selection"
        ' The choices are not returned by this call. They are read afterwards from the grids of
        ' SK_FrmCusparty, which stays open until the end of this method.
        JK_ModCusparty.JK_LoadCusparty(CStr(iParti), 0, CStr(iCol), CStr(iwidth), CStr(iformat), 1, cn, 0, "", "", CStr(iParti1), 0, CStr(iCol1), CStr(iwidth1), CStr(iformat1), 1, cn, CStr(Xtrfld), 1, CStr(Xtrcol), CStr(Xtrwidth), CStr(Xtralign), 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", CStr(sSql))
        cn.Close()
        ' When the selection form reports JK_Close, nothing has been built yet and the method ends
        ' before any report work.
        If SK_FrmCusparty.JK_Close Then Exit Sub
        ' Row 0 with row 1 ticked gives 3, and row 0 alone gives 1. With row 0 clear, row 1 ticked
        ' gives 2, and anything else gives 3.
        If SK_FrmCusparty.DataGridView3.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True Then
                po = 3
            Else
                po = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True Then
                po = 2
            Else
                po = 3
            End If
        End If
        Dim cnt As Integer
        Dim scon As Integer
        Dim tvar1 As String = ""
        cnt = 0
        ' Column 0 of each grid holds the tick and column 2 holds the code that is placed in the
        ' SQL IN list. For ticked codes 4 and 9, tvar1 becomes "4,9".
        For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                If tvar1 = "" Then
                    tvar1 = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    tvar1 = tvar1 & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If
                scon = scon + 1
                cnt = cnt + 1
            End If
        Next
        ' With nothing ticked, every row is used, so an empty selection means all doctors. The
        ' company list below follows the same rule.
        If cnt = 0 Then
            For I = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If tvar1 = "" Then
                    tvar1 = SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                Else
                    tvar1 = tvar1 & "," & SK_FrmCusparty.DataGridView1.Rows(I).Cells(2).Value
                End If
                scon = scon + 1
            Next
        End If

        cnt = 0
        Dim tvar2 As String = ""
        For i = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                If tvar2 = "" Then
                    tvar2 = SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                Else
                    tvar2 = tvar2 & "," & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                End If
                scon = scon + 1
                cnt = cnt + 1
            End If
        Next
        If cnt = 0 Then
            For I = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If tvar2 = "" Then
                    tvar2 = SK_FrmCusparty.DataGridView2.Rows(I).Cells(2).Value
                Else
                    tvar2 = tvar2 & "," & SK_FrmCusparty.DataGridView2.Rows(I).Cells(2).Value
                End If
                scon = scon + 1
            Next

        End If


        Dim tfinaldocqty As Integer
        ' tvar2 can only stay empty when the company grid has no rows. In that case the report is
        ' skipped before the form is shown.
        If tvar2 = "" Then
            Exit Sub
        End If

        ' The heading uses cddt1 and cddt2, while the queries use the strings P_Dt1 and P_Dt2. The
        ' caller must pass the same range in both forms.
        myform.lblGSTR.text = " Doctor/Product Wise Sale Report From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
        myform.text = " Refer by Product Wise "
        myform.show()
        ' The progress bar opens here. Every later early exit taken on JK_ReSetProgressbar
        ' returning True leaves the method without reaching the closing calls at its end.
        JK_ShowProgressbar("Doctor/Product Wise Sale Report", "Preparing...", myform, 0, 0, "")
        dtMain = Nothing
        dtMain = New DataTable
        ' All four columns are String, so quantities and amounts are stored as text and totals are
        ' kept in separate variables.
        dtMain.Columns.Add(New DataColumn("REFF BY/COMPANY/PRODUCT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("AMT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NO OF BILLS", GetType(String)))
        If JK_ReSetProgressbar("Doctor/Product Wise Sale Report", "Preparing...", 0, 0, "", -1) = True Then Exit Sub

        ' Both dates go inside # delimiters, which is the Jet date-literal form, so P_Dt1 and
        ' P_Dt2 must be strings Jet can parse there. The extra Sale.Doctorno = 0 test limits sSql1
        ' to doctor number 0. Those rows match the sSql2 rows for that doctor in every column, so
        ' the UNION merges them.
        sSql1 = "SELECT Doctor.pname As Doctor,Party.Pname As Company,Doctor.Sno As Doctorno," & _
        "Product.Pname As Product,Sum(saledetail.quantity) AS Qty," & _
        "Sum(saledetail.quantity * saledetail.rate) AS Amount, (Select Count(S2.Invno) From Sale AS S2 Where S2.Doctorno = Doctor.Sno And S2.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And S2.Invno In (Select D2.Invno From (Saledetail AS D2 INNER JOIN Product AS P2 On D2.Pno1 = P2.Pno1) INNER JOIN Party AS C2 On P2.Company = C2.Pcode Where P2.Pname = Product.Pname And C2.Pname = Party.Pname)) AS Nbills " & _
        "FROM (((sale INNER JOIN saledetail ON sale.invno = saledetail.invno) INNER JOIN Doctor ON sale.Doctorno = Doctor.Sno) INNER JOIN Product On Saledetail.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode " & _
        "Where Doctor.SNO In (" & tvar1 & ") And Party.PCODE In (" & tvar2 & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Sale.Doctorno = 0 " & _
        "GROUP BY Doctor.pname,Doctor.Sno,Party.Pname,Product.Pname "
        ' Nbills counts the invoices of the doctor within the date range that contain the company
        ' and product of the row.
        sSql2 = "SELECT Doctor.pname As Doctor,Party.Pname As Company,Doctor.Sno As Doctorno,Product.Pname As Product, Sum(saledetail.quantity) AS Qty," & _
                "Sum(saledetail.quantity * saledetail.rate) AS Amount, (Select Count(S2.Invno) From Sale AS S2 Where S2.Doctorno = Doctor.Sno And S2.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And S2.Invno In (Select D2.Invno From (Saledetail AS D2 INNER JOIN Product AS P2 On D2.Pno1 = P2.Pno1) INNER JOIN Party AS C2 On P2.Company = C2.Pcode Where P2.Pname = Product.Pname And C2.Pname = Party.Pname)) AS Nbills " & _
        "FROM (((sale INNER JOIN saledetail ON sale.invno = saledetail.invno) INNER JOIN Doctor ON sale.Doctorno = Doctor.Sno) INNER JOIN Product On Saledetail.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode " & _
        "Where Doctor.SNO In (" & tvar1 & ") And Party.PCODE In (" & tvar2 & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# " & _
        "GROUP BY Doctor.pname,Doctor.Sno,Party.Pname,Product.Pname"
        ' This query mirrors sSql2 column for column over Transferout and Transferoutdetail. Its
        ' Nbills counts transfer invoices, which lets the two queries stack in one UNION.
        sSql3 = "SELECT Doctor.pname As Doctor,Party.Pname As Company,Doctor.Sno As Doctorno,Product.Pname As Product, Sum(Transferoutdetail.quantity) AS Qty," & _
                "Sum(Transferoutdetail.quantity * Transferoutdetail.rate) AS Amount, (Select Count(T2.Invno) From Transferout AS T2 Where T2.Doctorno = Doctor.Sno And T2.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And T2.Invno In (Select D2.Invno From (Transferoutdetail AS D2 INNER JOIN Product AS P2 On D2.Pno1 = P2.Pno1) INNER JOIN Party AS C2 On P2.Company = C2.Pcode Where P2.Pname = Product.Pname And C2.Pname = Party.Pname)) AS Nbills " & _
        "FROM (((Transferout INNER JOIN Transferoutdetail ON Transferout.invno = Transferoutdetail.invno) INNER JOIN Doctor ON Transferout.Doctorno = Doctor.Sno) INNER JOIN Product On Transferoutdetail.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode " & _
        "Where Doctor.SNO In (" & tvar1 & ") And Party.PCODE In (" & tvar2 & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# " & _
        "GROUP BY Doctor.pname,Doctor.Sno,Party.Pname,Product.Pname"

        ' UNION drops rows that are identical in every column, and the Order By uses the aliases
        ' of sSql1, which always comes first. Option 1 adds sales, option 2 adds transfers, with
        ' sSql1 left without rows by HAVING 1 = 0, and option 3 adds both.
        If po = 1 Then
            sSql4 = sSql1 & " UNION " & sSql2
            sSql4 = sSql4 & " Order By Doctor,Company,Product"
        ElseIf po = 2 Then
            sSql4 = sSql1 & " HAVING 1 = 0 UNION " & sSql3
            sSql4 = sSql4 & " Order By Doctor,Company,Product"

        ElseIf po = 3 Then
            sSql4 = sSql1 & " UNION " & sSql2 & " UNION " & sSql3
            sSql4 = sSql4 & " Order By Doctor,Company,Product"
        End If
        ' Fill opens the closed connection itself and closes it again afterwards.
        adp1.SelectCommand = New OleDb.OleDbCommand(sSql4, cn)
        adp1.Fill(t_Table)
        ' A blank first row is always added, so data rows start at index 1.
        z1 = dtMain.NewRow
        dtMain.Rows.Add(z1)
        If t_Table.Rows.Count > 0 Then
            For z = 0 To t_Table.Rows.Count - 1
                If JK_ReSetProgressbar("Doctor/Product Wise Sale Report", "Preparing...", 0, 0, "", -1) = True Then Exit Sub
                ' The result is sorted by doctor, so a change in doctor name marks a new group.
                ' Totals for the previous doctor are written before the new doctor's header.
                cgroupname = t_Table.Rows(z)("Doctor")
                If cgroupname <> prevDoctor Then
                    ' cnt1 counts product rows under the current company, and cnt2 counts
                    ' companies under the current doctor. A subtotal is written only when it
                    ' covers more than one line.
                    If cnt1 > 1 Then
                        z1 = dtMain.NewRow
                        dtMain.Rows.Add(z1)
                        z1(0) = "TOTAL : "
                        ' The tag records the index of the row just added, which equals its grid
                        ' row once dtMain is bound in the same order.
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                        z1(2) = Format(Val(tAmount), "########0.00")
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:B")
                    End If
                    If cnt2 > 1 Then
                        z1 = dtMain.NewRow
                        dtMain.Rows.Add(z1)
                        z1(0) = "DOCTOR TOTAL : "
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                        z1(2) = Format(Val(tfinaldocamt), "########0.00")
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:B")
                    End If
                    ' cnt2 is above zero only when a previous doctor exists, so the spacer row
                    ' never precedes the first doctor.
                    If cnt2 > 0 Then
                        z1 = dtMain.NewRow
                        dtMain.Rows.Add(z1)
                    End If
                    z1 = dtMain.NewRow
                    dtMain.Rows.Add(z1)
                    z1(0) = t_Table.Rows(z)("Doctor")
                    myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:Y")
                    ' Resetting cnt1 here stops the company-change check below from writing the
                    ' same TOTAL a second time. Clearing cOldParty makes the first company of
                    ' every doctor print its header, even when the name matches the last company
                    ' of the previous doctor.
                    cnt1 = 0
                    cnt2 = 0
                    tAmount = 0
                    tfinaldocamt = 0
                    ' tgfinalqty counts doctor groups and later decides whether a grand total is
                    ' written.
                    tgfinalqty = tgfinalqty + 1
                    cPname = ""
                    cOldParty = ""
                End If
                prevDoctor = t_Table.Rows(z)("Doctor")

                cPname = t_Table.Rows(z)("Company")
                If cPname <> cOldParty Then
                    ' Example: doctor A has products p1 (100) and p2 (50) under company X, then p3
                    ' (30) under Y. The output is blank, A, X, p1, p2, TOTAL 150.00, Y, p3. Y gets
                    ' no TOTAL because cnt1 is 1, and DOCTOR TOTAL 180.00 follows because cnt2 is
                    ' 2.
                    If cnt1 > 1 Then
                        z1 = dtMain.NewRow
                        dtMain.Rows.Add(z1)

                        z1(0) = "TOTAL : "
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                        z1(2) = Format(Val(tAmount), "########0.00")
                        myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:B")

                    End If
                    z1 = dtMain.NewRow
                    dtMain.Rows.Add(z1)
                    z1(0) = t_Table.Rows(z)("Company")
                    myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                    cnt1 = 0
                    tAmount = 0
                    cnt2 = cnt2 + 1
                End If
                cOldParty = t_Table.Rows(z)("Company")

                z1 = dtMain.NewRow
                dtMain.Rows.Add(z1)
                z1(0) = t_Table.Rows(z)("Product")
                ' Format rounds to two places and gives text, and the assignment turns that text
                ' back into a Double. Val then drops trailing zeros, so 12.50 appears as 12.5 in
                ' QTY.
                nQty = Format(t_Table.Rows(z)("Qty"), "########0.00")
                z1(1) = Val(nQty)
                z1(2) = Format(t_Table.Rows(z)("Amount"), "########0.00")
                ' Each amount is rounded to two places before it is added, so the company total,
                ' the doctor total and the grand total in nmsg match the sum of the figures shown.
                tAmount = Val(tAmount) + Format(t_Table.Rows(z)("Amount"), "########0.00")
                tfinaldocamt = Val(tfinaldocamt) + Format(t_Table.Rows(z)("Amount"), "########0.00")
                nmsg = Val(nmsg) + Format(t_Table.Rows(z)("Amount"), "########0.00")
                z1(3) = t_Table.Rows(z)("Nbills")
                cnt1 = cnt1 + 1
                invdate = cgroupname & "-" & t_Table.Rows(z)("Product")
            Next
            If Val(tfinaldocqty) > 0 Then
                t_Table.Dispose()
            End If

            ' After the last row, the final company and doctor totals still need writing. They
            ' follow the same more-than-one rules as inside the loop.
            If cnt1 > 1 Then
                z1 = dtMain.NewRow
                dtMain.Rows.Add(z1)
                z1(0) = "TOTAL : "
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                z1(2) = Format(Val(tAmount), "########0.00")
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:B")
            End If
            If cnt2 > 1 Then
                z1 = dtMain.NewRow
                dtMain.Rows.Add(z1)
                z1(0) = "DOCTOR TOTAL : "
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:B")
                z1(2) = Format(Val(tfinaldocamt), "########0.00")
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:B")
            End If

            ' The grand total is written only when more than one doctor appeared, after a spacer
            ' row. Like the doctor names, it is tagged yellow without bold.
            If tgfinalqty > 1 Then
                z1 = dtMain.NewRow
                dtMain.Rows.Add(z1)

                z1 = dtMain.NewRow
                dtMain.Rows.Add(z1)
                z1(0) = "G TOTAL : "
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":0:Y")
                z1(2) = Format(Val(nmsg), "########0.00")
                myTag.Add((dtMain.Rows.Count - 1).ToString & ":2:Y")
            End If
            If Val(tfinaldocqty) > 0 Then
                t_Table.Dispose()
            End If

        End If
        ' A blank row always ends the table. An empty result therefore shows just two blank rows.
        z1 = dtMain.NewRow
        dtMain.Rows.Add(z1)

        ' Clearing the source first drops the earlier binding. The grid then builds columns for
        ' the four dtMain columns, which the widths below index.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 70
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 90


        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        For z = 0 To myTag.Count - 1
            Dim xstr() = myTag(z).ToString.Split(":")
            cnt1 = Val(xstr(0))
            cnt2 = Val(xstr(1))
            If xstr(2) = "BY" Then
                newFont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(cnt1).Cells(cnt2).Style.font = newFont
                myform.dg.Rows(cnt1).Cells(cnt2).Style.backcolor = Color.Yellow
            ElseIf xstr(2) = "B" Then
                newFont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(cnt1).Cells(cnt2).Style.font = newFont
            ElseIf xstr(2) = "Y" Then
                myform.dg.Rows(cnt1).Cells(cnt2).Style.backcolor = Color.Yellow
            ElseIf xstr(2) = "I" Then
                newFont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(cnt1).Cells(cnt2).Style.font = newFont
            End If
        Next z
        ' After styling, the result table is disposed, the selection form is closed and the
        ' progress bar is removed.
        t_Table.Dispose()
        SK_FrmCusparty.Close()
        JK_CloseProgressbar()
    End Sub
End Class
