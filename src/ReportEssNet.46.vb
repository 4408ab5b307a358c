' Builds a company-wise supplier report. A selection dialog picks the invoice types and companies.
' An Access SQL query then fetches the last purchase or transfer-in details for each supplier,
' product and company in a date range, and the rows are laid out in a DataTable bound to the
' calling form's grid. The procedure opens and closes its own OleDb connection. It reads the
' choices from the two grids of SK_FrmCusparty after JK_LoadCusparty returns, and it polls a
' progress bar that is shown before the row loop and closed at the end. Company header rows are
' recorded as "row:column:style" strings and styled only after binding, because the grid rows
' exist only then.
Imports System
Imports System.Math
Imports System.Data.OleDb
Imports System.Windows.Forms.Cursors
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Data
Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic

Partial Public Class ReportEssNet

#Region "Print - Preview , PDF , Excel Report"

    ''' <summary>
    ''' myform is late-bound and must expose lblGSTR, dg, text and show. P_Dt1 and P_Dt2 are pasted
    ''' between # marks as Access date literals, so they must already be in a form the database
    ''' engine parses.
    ''' </summary>
    Public Sub ar_CompanyWiseSupplierList(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' Any failing statement is skipped and the next one runs, so an error does not stop the
        ' report. For example, a failed Fill leaves dt empty, and the grid then shows only the
        ' blank leading and trailing rows.
        On Error Resume Next

        Dim cnt As Object
        Dim ocon As New OleDbConnection
        ocon.ConnectionString = constring
        ocon.Open()

        Dim fnt As Font
        Dim bandnumber As New ArrayList

        Dim prevgroup, cgroup, prevsubgroup, csubgroup As String
        Dim i As Integer
        Dim rowno As Integer

        ' Select Type & Product Name
        Dim sFields, sCaption, sWidth, sColAlign, sSqlstr As String
        Dim sPartyFields, sPartyCaption, sPartyWidth As String
        Dim sGridTitle As String = ""
        sFields = ""
        sCaption = ""
        sWidth = ""
        sSqlstr = ""
        sPartyFields = ""
        sPartyCaption = ""
        sPartyWidth = ""
        sColAlign = ""

        Dim sKey As String = String.Empty
        Dim frmReport As Object = myform

        ' Rows 0 and 1 of the first selection grid are read further down as the Purchase and
        ' Transfer In choices, in that order.
        sGridTitle = "|SL|PURCHASE,TRANSFERIN"
        sFields = "SELECT TYPE"
        sCaption = "2000"
        sWidth = "1"

        ' Lists each party that is the Company of at least one product, once each because of
        ' Distinct; these are the names the report can be filtered by.
        sSqlstr = "Select Distinct Party.Pname As Party,party.pcode From Product INNER JOIN Party On Product.Company = Party.Pcode"

        sPartyFields = "PARTY NAME, PCODE"
        sPartyCaption = "3000,1000"
        sPartyWidth = "1,1"

        sKey = "Invoice Type Party Wise Selection"

        ' Shows the selection dialog. When it returns, SK_FrmCusparty holds both the checked rows
        ' and the JK_Close flag tested next.
        JK_ModCusparty.JK_LoadCusparty(sGridTitle, 1, sFields, sCaption, sWidth, 1, ocon, 0, "", "", sSqlstr, 0, sPartyFields, sPartyCaption, sPartyWidth, 1, ocon, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", sKey)

        ' The dialog was closed without confirming, so nothing is shown.
        If SK_FrmCusparty.JK_Close Then
            ocon.Close()
            Exit Sub
        End If

        Dim da As OleDbDataAdapter = New OleDbDataAdapter
        Dim ds As New DataTable
        Dim dt As New DataTable
        Dim InvType As Integer
        Dim dr As DataRow


        Dim sSuppName As String = String.Empty

        ' dtMain is passed ByVal, so the new table reaches the caller only through the grid
        ' binding below. Every column is a String, which lets the loop store values already
        ' formatted.
        dtMain = Nothing
        dtMain = New DataTable()
        dtMain.Columns.Add(New DataColumn("COMPANY / PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SUPPLIER NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LAST PUR NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LAST PUR DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("FREE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PUR RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NET RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC %", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("TAX", GetType(String)))

        ' With no party rows there is nothing to build an IN list from, so the procedure exits
        ' before the report form is shown.
        If SK_FrmCusparty.DataGridView2.RowCount = 0 Then
            ocon.Close()
            Exit Sub
        End If

        ' Both boxes checked gives 3, only Purchase gives 1, only Transfer In gives 2. Neither
        ' checked also falls back to 3, the widest query.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                InvType = 3 ' Purchase and Transfer In
            Else
                InvType = 1 ' Purchase
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                InvType = 2 ' Transfer In
            Else
                InvType = 3 ' None selected
            End If
        End If

        ' SFlag stays 0 when no party is checked. The next loop then takes every row, so an empty
        ' selection means all companies.
        Dim SFlag As Integer = 0
        For i = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                SFlag = 5 ' Supplier Selected One
                Exit For
            End If
        Next

        ' Builds the SQL IN list, quoting each name and doubling any apostrophe inside it. For
        ' example, names A'B and C become 'A''B','C'.
        For i = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SFlag = 0 Or SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                If sSuppName = "" Then
                    sSuppName = "'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                Else
                    sSuppName = sSuppName & ",'" & Replace(SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                End If
            End If
        Next

        ' The heading shows the module-level dates JK_ModCommonForAll.cdt1 and cdt2, while the
        ' query filters by P_Dt1 and P_Dt2.
        myform.lblGSTR.Text = "Company Wise Product Supplier From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")

        myform.text = " Company Wise Supplier List "
        myform.show()

        ' Must be shown before the row loop, because JK_ReSetProgressbar is polled there for
        ' cancellation.
        JK_ShowProgressbar(" Company Wise Supplier List", "Preparing...", myform, 0, 0, "")

        Dim sqlstr, sQry1, sQry2, sQry3 As String

        sqlstr = String.Empty
        ' Each query groups by supplier, product and company name. Last() takes each column from
        ' the last record of the group, so one row describes one purchase line rather than a
        ' total. sQry1 also keeps only products whose Pno1 evaluates to zero; sQry3 reads
        ' Transferin tables instead of Purchase.
        sQry1 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate,Last(Purchasedetail.Qtybilled) As Qty,Last(Purchasedetail.qtyfree) As Free,Last(Purchasedetail.purchaserate) As Prate,Last(Purchasedetail.NetRate) As Netrate,Last(Purchasedetail.discountper) As Discper,Last(Purchasedetail.scheme) As scheme,Last(Purchasedetail.taxper) As Tax From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno) LEFT JOIN Party On Purchase.Pcode = Party.Pcode) LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party_1.Pname In (" & sSuppName & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Val(Product.Pno1) = '0' Group By Party.Pname,Product.Pname,Party_1.Pname"

        sQry2 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate,Last(Purchasedetail.Qtybilled) As Qty,Last(Purchasedetail.qtyfree) As Free,Last(Purchasedetail.Purchaserate) As Prate,Last(Purchasedetail.NetRate) As Netrate,Last(Purchasedetail.discountper) As Discper,Last(Purchasedetail.scheme) As scheme,Last(Purchasedetail.taxper) As Tax From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno) LEFT JOIN Party On Purchase.Pcode = Party.Pcode) LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party_1.Pname In (" & sSuppName & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Party.Pname,Product.Pname,Party_1.Pname"

        sQry3 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Transferin.Type + '-' + Transferin.Sno) As Sno,Last(Transferin.Sdate) As Sdate,Last(Transferindetail.Qtybilled) As Qty,Last(Transferindetail.qtyfree) As Free,Last(Transferindetail.Purchaserate) As Prate,Last(Transferindetail.NetRate) As Netrate,Last(Transferindetail.discountper) As Discper,Last(Transferindetail.scheme) As scheme,Last(Transferindetail.taxper) As Tax From (((Transferin LEFT JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno) LEFT JOIN Party On Transferin.Pcode = Party.Pcode) LEFT JOIN Product On Transferindetail.Pno1 = Product.Pno1) LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode Where Party_1.Pname In (" & sSuppName & ") And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Group By Party.Pname,Product.Pname,Party_1.Pname"

        ' UNION drops rows that are identical across the parts. The final Order By sorts the whole
        ' union by Company then Product, which the grouping loop needs so each company and product
        ' arrives as one contiguous run.
        If InvType = 1 Then
            sqlstr = sQry1 & " UNION " & sQry2 & " Order By Company,Product"
        ElseIf InvType = 2 Then
            sqlstr = sQry1 & " UNION " & sQry3 & " Order By Company,Product"
        ElseIf InvType = 3 Then
            sqlstr = sQry1 & " UNION " & sQry2 & " UNION " & sQry3 & " Order By Company,Product"
        End If

        da.SelectCommand = New OleDbCommand(sqlstr, ocon)
        da.Fill(dt)

        ' Leading blank row; it shifts every later grid row index by one.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        If dt.Rows.Count > 0 Then
            For rowno = 0 To dt.Rows.Count - 1
                ' A true return means the user cancelled. The form is already visible but has
                ' nothing bound yet.
                If JK_ReSetProgressbar("Company Wise Supplier List", "Preparing...", 0, 0, "", -1) Then
                    ocon.Close()
                    Exit Sub
                End If

                cgroup = dt.Rows(rowno).Item("company")
                ' A new company starts. If the previous company produced product rows (cnt > 0), a
                ' blank spacer row goes first; cnt is still unset for the first company, so no
                ' spacer precedes it.
                If cgroup <> prevgroup Then
                    If cnt > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                    End If
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = dt.Rows(rowno).Item("company")
                    ' Records the header's row index, column 0 and style Y. Rows.Count - 1 is the
                    ' row just added, and it is also its grid row after binding.
                    bandnumber.Add(String.Concat(dtMain.Rows.Count - 1, ":", "0:Y"))
                    cnt = 0
                    csubgroup = ""
                    prevsubgroup = ""
                End If
                prevgroup = dt.Rows(rowno).Item("company")
                csubgroup = dt.Rows(rowno).Item("Product")

                ' Only the first result row for each product under a company is written. For
                ' sorted rows (C1,P1,S1), (C1,P1,S2), (C1,P2,S1) the table gets a C1 header, then
                ' P1 with supplier S1, then P2 with S1; S2 is not shown.
                If csubgroup <> prevsubgroup Then
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    If IsDBNull(dt.Rows(rowno).Item("Product")) = False Then dr(0) = dt.Rows(rowno).Item("Product")
                    cnt = 0
                    If IsDBNull(dt.Rows(rowno).Item("Company")) = False Then dr(1) = dt.Rows(rowno).Item("Supplier")
                    If IsDBNull(dt.Rows(rowno).Item("Sno")) = False Then dr(2) = dt.Rows(rowno).Item("Sno")
                    ' Dates become dd/MM/yyyy text and rates two-decimal text, so a rate of 12.5
                    ' is stored as "12.50".
                    If IsDBNull(dt.Rows(rowno).Item("Sdate")) = False Then dr(3) = Format(dt.Rows(rowno).Item("Sdate"), "dd/MM/yyyy")
                    If IsDBNull(dt.Rows(rowno).Item("Qty")) = False Then dr(4) = dt.Rows(rowno).Item("Qty")
                    If IsDBNull(dt.Rows(rowno).Item("Free")) = False Then dr(5) = dt.Rows(rowno).Item("Free")
                    If IsDBNull(dt.Rows(rowno).Item("Prate")) = False Then dr(6) = Format(dt.Rows(rowno).Item("Prate"), "########0.00")
                    If IsDBNull(dt.Rows(rowno).Item("Netrate")) = False Then dr(7) = Format(dt.Rows(rowno).Item("Netrate"), "########0.00")
                    If IsDBNull(dt.Rows(rowno).Item("Discper")) = False Then dr(8) = Format(dt.Rows(rowno).Item("Discper"), "########0.00")
                    If IsDBNull(dt.Rows(rowno).Item("Scheme")) = False Then dr(9) = dt.Rows(rowno).Item("Scheme")
                    If IsDBNull(dt.Rows(rowno).Item("Tax")) = False Then dr(10) = dt.Rows(rowno).Item("Tax")
                    cnt = cnt + 1
                End If
                prevsubgroup = dt.Rows(rowno).Item("Product")
                i = i + 1
            Next
        End If

        ' Trailing blank row after the last product.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        ' Clearing DataSource first drops the columns of any table bound earlier before the new
        ' one is attached.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Widths are set by index, so they follow the order in which dtMain's columns were added
        ' above.
        myform.dg.Columns(0).Width = 260
        myform.dg.Columns(1).Width = 270
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 110
        myform.dg.Columns(4).Width = 80
        myform.dg.Columns(5).Width = 80
        myform.dg.Columns(6).Width = 90
        myform.dg.Columns(7).Width = 90
        myform.dg.Columns(8).Width = 90
        myform.dg.Columns(9).Width = 90
        myform.dg.Columns(10).Width = 90

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        ' Quantity, free, rates and discount are right-aligned as numbers, while scheme and tax
        ' stay left-aligned.
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        Dim colno, rno As Integer
        For i = 0 To bandnumber.Count - 1
            Dim s() As String = bandnumber(i).ToString.Split(":")
            rno = CInt(Val(s(0)))
            colno = CInt(Val(s(1)))

            If s(2) = "BY" Then
                fnt = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rno).Cells(colno).Style.font = fnt
                myform.dg.Rows(rno).Cells(colno).Style.backcolor = Color.Yellow
            ElseIf s(2) = "B" Then
                fnt = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(rno).Cells(colno).Style.font = fnt
            ElseIf s(2) = "Y" Then
                myform.dg.Rows(rno).Cells(colno).Style.backcolor = Color.Yellow
            ElseIf s(2) = "I" Then
                fnt = New Font("Tahoma", 8, Drawing.FontStyle.Italic)
                myform.dg.Rows(rno).Cells(colno).Style.font = fnt
            End If
        Next

        ' The selection form is closed only after its grids have been read, and the progress bar
        ' is closed last, once the grid is filled.
        dt.Dispose()
        ocon.Close()

        SK_FrmCusparty.Close()

        JK_CloseProgressbar()

        frmReport = Nothing

    End Sub

#End Region

End Class
