' Builds a supplier-by-company purchase report for a date range and shows it in the calling form's
' grid. The user first picks document types (purchase, transfer-in or both) and parties in a
' selection dialog. Those choices are turned into an Access-style SQL union, and the result rows
' are laid out as a supplier header row followed by one row per company. Each company row carries
' its last document number and date. Header rows are queued in a list and are styled only after
' the table is bound to the grid, because cell styles need the grid rows to exist.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

#Region "@@ INVOICE DATE WISE SELECTION"
    ''' <summary>
    ''' myform is used late-bound and must expose text, lblGSTR and dg. P_Dt1 and P_Dt2 go straight
    ''' into # date literals, while cddt1 and cddt2 only feed the caption. dtMain is passed ByVal,
    ''' so the table rebuilt here reaches the grid but not the caller's variable.
    ''' </summary>
    Sub ar_SupplierWiseCompanyList(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As DateTime, ByVal cddt2 As DateTime, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any runtime error skips to the next statement, so a failing grid lookup or conversion
        ' does not stop the report.
        On Error Resume Next
        Dim con As New OleDbConnection
        con.ConnectionString = constring
        con.Open()
        Dim dt As New DataTable
        Dim da As New OleDbDataAdapter
        Dim TypeList, TypeCaption, TypeColWidth, TypeFlag, PartySql, PartyCaption, PartyColWidth, PartyFlag As String
        Dim PurChk, Chk As Integer
        Dim subcompName As String = String.Empty
        Dim mSql, mSql1, mSql3 As String
        Dim FinalSql As String = String.Empty
        Dim SNoCnt As Integer = 0
        Dim SupplierNMT As Object
        Dim SupplierTyp As String = String.Empty
        Dim DrCrCnt As Integer = 0
        Dim CSupplierNM As String
        Dim ChkCmp As String = String.Empty
        Dim cRow As DataRow
        Dim xFont As Font
        Dim al As New ArrayList
        Dim SelCaption As String = String.Empty
        Dim vCol As Integer
        Dim vRow As Integer
        With myform
            TypeList = "|SL|PURCHASE,TRANSFERIN"
            TypeCaption = "Select"
            TypeColWidth = "1000"
            TypeFlag = "1"
            PartySql = "Select Distinct Party.Pname As Party,party.pcode From Purchase INNER JOIN Party On Purchase.Pcode = Party.Pcode UNION Select Distinct Party.Pname As Party,party.pcode From Transferin INNER JOIN Party On Transferin.Pcode = Party.Pcode Order By Party"
            PartyCaption = "Party Name, Pcode"
            PartyColWidth = "2500,800"
            PartyFlag = "1"
            PartyColWidth = "3500"
            SelCaption = "Invoice Type Party Wise Selection"
            ' Opens the selection dialog with the type list in its first grid and the party query
            ' in its second grid. The choices are then read back from SK_FrmCusparty.
            JK_LoadCusparty(TypeList, 1, TypeCaption, TypeColWidth, TypeFlag, 2, con, 0, "", "", PartySql, 0, PartyCaption, PartyColWidth, PartyFlag, 1, con, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", SelCaption)
            ' If the dialog reports it was closed, the routine exits with no query and no grid
            ' change.
            If SK_FrmCusparty.JK_Close Then con.Close() : Exit Sub

            ' The type choice maps to Chk: both rows or neither checked gives 3, only row 0 gives
            ' 1, and only row 1 gives 2.
            If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
                If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                    Chk = 3
                Else
                    Chk = 1
                End If
            ElseIf SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                Chk = 2
            Else
                Chk = 3
            End If

            ' PurChk becomes 5 as soon as any party is ticked; if it stays 0, every listed party
            ' is included.
            PurChk = 0
            For i As Integer = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                    PurChk = 5
                    Exit For
                End If
            Next
            ' Builds a quoted, comma-separated IN list from column 1, doubling embedded quotes.
            ' For example, ticking A and O'Neil gives 'A','O''Neil'.
            For i As Integer = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If PurChk = 0 Or SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                    If subcompName = "" Then
                        subcompName = "'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value).Replace("'", "''") & "'"
                    Else
                        subcompName = subcompName & ",'" & Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value).Replace("'", "''") & "'"
                    End If
                End If
            Next

            myform.text = "Supplier Wise Company List"
            myform.lblGSTR.text = "Supplier Wise Company List  From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
            JK_ShowProgressbar("Company Wise Supplier List", "Preparing...", myform)
            ' Replacing the parameter's table keeps the caller's object untouched.
            dtMain = Nothing
            dtMain = New DataTable()
            dtMain.Columns.Add(New DataColumn("SUPPLIER / COMPANY NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("LAST PUR NO", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("LAST PUR Date", GetType(System.String)))
            '-----------------
            mSql = "Select Party.Pname As Supplier,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno) LEFT JOIN Party On Purchase.Pcode = Party.Pcode) LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party.Pname In (" + subcompName + ") And Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "# And Val(Product.Pno1) = '0' Group By Party.Pname,Party_1.Pname"

            ' All three queries group by supplier and company names and use Last() for the
            ' document number (type-dash-number) and date. The first query additionally requires
            ' Val(Product.Pno1) to match zero, the second covers all purchases, and the third
            ' reads transfer-ins.
            mSql1 = "Select Party.Pname As Supplier,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno) LEFT JOIN Party On Purchase.Pcode = Party.Pcode) LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party.Pname In (" + subcompName + ") And Purchase.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "# Group By Party.Pname,Party_1.Pname"

            mSql3 = "Select Party.Pname As Supplier,Party_1.Pname As Company,Last(Transferin.Type + '-' + Transferin.Sno) As Sno,Last(Transferin.Sdate) As Sdate From (((Transferin LEFT JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno) LEFT JOIN Party On Transferin.Pcode = Party.Pcode) LEFT JOIN Product On Transferindetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party.Pname In (" + subcompName + ") And Transferin.Sdate Between #" + P_Dt1 + "# And #" + P_Dt2 + "# Group By Party.Pname,Party_1.Pname"

            ' UNION drops identical rows across the parts, and the final Order By sorts supplier
            ' rows together so the change detection below works. Chk is always 1 to 3, so FinalSql
            ' is always set.
            If Chk = 1 Then
                FinalSql = mSql + " UNION " + mSql1 + " Order By Supplier,Company"
            ElseIf Chk = 2 Then
                FinalSql = mSql + " UNION " + mSql3 + " Order By Supplier,Company"
            ElseIf Chk = 3 Then
                FinalSql = mSql + " UNION " + mSql1 + " UNION " + mSql3 + " Order By Supplier,Company"
            End If

            da.SelectCommand = New OleDbCommand(FinalSql, con)
            da.Fill(dt)
            ' Row 0 is left blank as a spacer above the report.
            cRow = dtMain.NewRow()
            dtMain.Rows.Add(cRow)
            If dt.Rows.Count > 0 Then

                ' SNoCnt always indexes the last, still-empty row of dtMain, which is where the
                ' next value is written.
                cRow = dtMain.NewRow()
                dtMain.Rows.Add(cRow)
                SNoCnt = SNoCnt + 1

                For vRow = 0 To dt.Rows.Count - 1

                    If JK_ReSetProgressbar("Company Wise Supplier List", "Preparing...") = True Then con.Close() : Exit Sub

                    SupplierNMT = dt.Rows(vRow)("Supplier")
                    ' When the supplier changes, the current empty row becomes its header and a
                    ' fresh row is appended for the companies.
                    If SupplierNMT <> SupplierTyp Then
                        dtMain.Rows(SNoCnt).Item(0) = dt.Rows(vRow)("Supplier")
                        ' Queues a style entry as "row:column:code". Because the header is the
                        ' last row, Count - 1 equals SNoCnt.
                        al.Add((dtMain.Rows.Count - 1).ToString & ":" & "0" + ":Y")
                        CSupplierNM = ""
                        ChkCmp = ""
                        cRow = dtMain.NewRow()
                        dtMain.Rows.Add(cRow)
                        SNoCnt = SNoCnt + 1
                    End If
                    SupplierTyp = dt.Rows(vRow)("Supplier")
                    CSupplierNM = dt.Rows(vRow)("Company")
                    ' A company is written only when it differs from the previous one, and its
                    ' name, number and date go only where non-empty.
                    If CSupplierNM <> ChkCmp Then
                        If dt.Rows(vRow)("Company").ToString <> "" Then
                            dtMain.Rows(SNoCnt).Item(0) = dt.Rows(vRow)("Company")
                        End If
                        If dt.Rows(vRow)("Sno").ToString <> "" Then
                            dtMain.Rows(SNoCnt).Item(1) = dt.Rows(vRow)("Sno")
                        End If
                        If dt.Rows(vRow)("Sdate").ToString <> "" Then
                            dtMain.Rows(SNoCnt).Item(2) = Format(dt.Rows(vRow)("Sdate"), "dd/MM/yy")
                        End If
                        DrCrCnt = DrCrCnt + 1
                    End If
                    ChkCmp = dt.Rows(vRow)("Company").ToString
                    ' Every source row advances one row, even a repeated company. For example,
                    ' rows (S1,C1), (S1,C2), (S2,C1) fill rows 1 S1, 2 C1, 3 C2, 4 S2, 5 C1 and
                    ' leave row 6 empty.
                    cRow = dtMain.NewRow()
                    dtMain.Rows.Add(cRow)
                    SNoCnt = SNoCnt + 1
                Next vRow
            End If
            ' The trailing empty row is removed and one blank row is added back, so the table
            ' always ends in exactly one blank row. This holds even when the query returned
            ' nothing.
            dtMain.Rows.RemoveAt(dtMain.Rows.Count - 1)
            cRow = dtMain.NewRow()
            dtMain.Rows.Add(cRow)
            myform.dg.DataSource = Nothing
            myform.dg.DataSource = dtMain
            myform.dg.Columns(0).Width = 200
            myform.dg.Columns(1).Width = 100
            myform.dg.Columns(2).Width = 110
            myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            For i As Integer = 0 To al.Count - 1
                Dim o() As String
                o = al(i).ToString.Split(":")
                vRow = Val(o(0))
                vCol = Val(o(1))
                If o(2) = "BY" Then
                    xFont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(vRow).Cells(vCol).Style.font = xFont
                    myform.dg.Rows(vRow).Cells(vCol).Style.backcolor = Color.Yellow
                ElseIf o(2) = "B" Then
                    xFont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(vRow).Cells(vCol).Style.font = xFont
                ElseIf o(2) = "Y" Then
                    myform.dg.Rows(vRow).Cells(vCol).Style.backcolor = Color.Yellow
                ElseIf o(2) = "I" Then
                    xFont = New Font("Tahoma", 8, FontStyle.Italic)
                    myform.dg.Rows(vRow).Cells(vCol).Style.font = xFont
                End If
            Next
        End With
        ' Normal exit closes the connection, releases the query table and closes the progress
        ' display.
        con.Close()
        dt.Dispose()
        JK_CloseProgressbar()
    End Sub
#End Region
End Class
