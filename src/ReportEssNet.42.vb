' Builds a supplier-wise product list. The user picks parties and source types in a selection
' dialog. The code then looks up the last purchase or transfer-in figures for each supplier and
' product in a date range, and lays them out in the grid of the passed form. Control runs from the
' dialog opened by JK_LoadCusparty, whose grids are read back through mdlCommon.SK_FrmCusparty, to
' one UNION query, and then into dtMain as supplier header rows followed by product rows. Cell
' styling is deferred: positions are stored in DirectArraylist while rows are built, and applied
' to dg after binding. Once the progress bar is shown, each exit closes the connection, the dialog
' and the progress bar.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Windows.Forms.DataGridViewCellStyle
Partial Public Class ReportEssNet

    ''' <summary>
    ''' myform is used late-bound and must expose show, text, lblGSTR and a DataGridView named dg.
    ''' P_Dt1 and P_Dt2 are spliced into the SQL between # delimiters, so they must be date text the
    ''' database engine can parse. dtMain is passed ByVal, so building the table here replaces only
    ''' the local reference; the result reaches the screen through dg's DataSource.
    ''' </summary>
    Public Sub ar_SupplierWiseProductList(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Every runtime error below is skipped and execution continues with the next statement. A
        ' failing query or cell read leaves its target unset instead of stopping the report, and
        ' the caller never sees an error.
        On Error Resume Next
        Dim conn As New OleDbConnection
        conn.ConnectionString = constring
        conn.Open()
        Dim cmd As OleDbCommand
        Dim cmd1 As OleDbCommand

        Dim drow As DataRow
        Dim RowList1 As IList(Of Int32)
        Dim RowList As IList(Of String)
        Dim newfont As System.Drawing.Font
        Dim DirectArraylist As New ArrayList
        Dim ReportType As String = ""
        Dim ReportOrder As String = ""
        Dim ReportFilterSno As String = ""
        Dim ReportFilterSno1 As String = ""
        Dim ReportFilterSno2 As String = ""
        Dim FieldList1 As String = ""
        Dim FieldList2 As String = ""
        Dim FieldList3 As String = ""
        Dim FieldList4 As String = ""
        Dim FieldList5 As String = ""
        Dim FieldList6 As String = ""
        Dim FieldList7 As String = ""
        Dim FieldList8 As String = ""
        Dim FieldList9 As String = ""
        Dim WinCaption As String = String.Empty
        Dim myobject As Object
        myobject = myform

        'For SqlPrintFilterIn
        ReportType = "|SL|PURCHASE,TRANSFERIN"
        ReportFilterSno = "SELECT TYPE"
        ReportFilterSno1 = "2000"
        ReportFilterSno2 = "1"
        ' The dialog lists party names taken from both purchase and transfer-in headers. UNION
        ' plus Distinct shows each name once, sorted by name.
        ReportOrder = "Select Distinct Party.Pname As Party From Purchase INNER JOIN Party On Purchase.Pcode = Party.Pcode UNION Select Distinct Party.Pname As Party From Transferin INNER JOIN Party On Transferin.Pcode = Party.Pcode Order By Party"
        FieldList1 = "PARTY NAME, PCODE"
        FieldList2 = "3000,1000"
        FieldList3 = "1,1"
        WinCaption = "Invoice Type Party Wise Selection"

        ' Opens the party selection dialog. The choice is read back afterwards from
        ' SK_FrmCusparty's two grids, so this call must complete before any of those grids is read
        ' below.
        Call JK_ModCusparty.JK_LoadCusparty(ReportType, 1, ReportFilterSno, ReportFilterSno1, ReportFilterSno2, 1, conn, 0, _
        "", "", ReportOrder, 0, FieldList1, FieldList2, FieldList3, 1, conn, "", 0, "", _
        "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", WinCaption)

        'For Sql Print Filter in 
        If mdlCommon.SK_FrmCusparty.JK_Close = True Then
            ' A True JK_Close ends the report before any output; at this point only the connection
            ' has been opened.
            conn.Close()
            Exit Sub
        End If

        Dim da As New Data.OleDb.OleDbDataAdapter
        Dim dt As New Data.DataTable
        Dim dt1 As New Data.DataTable
        Dim SqlQuery As String
        Dim i As Integer
        Dim cnt As Integer
        Dim DR As DataRow
        Dim SqlCriteria As String = ""

        dtMain = Nothing
        dtMain = New DataTable
        ' Eleven text columns. Their order is the index used when filling rows and when sizing and
        ' aligning dg.Columns(0) to (10). Numeric values are stored already formatted as strings.
        dtMain.Columns.Add(New DataColumn("SUPPLIER / PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("COMPANY NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LAST PUR NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LAST PUR DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("FREE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PUR RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NET RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC %", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("TAX", GetType(String)))


        ' With no party rows there is nothing to build the IN list from, so the report stops here.
        If mdlCommon.SK_FrmCusparty.DataGridView2.RowCount = 0 Then
            conn.Close()
            Exit Sub
        End If

        Dim cnt1 As Integer
        ' The check cells of the first two rows of DataGridView1 pick the sources. Both ticked or
        ' neither ticked gives 3, only the first gives 1, and only the second gives 2. cnt1
        ' therefore always selects one of the three unions built at the query step.
        If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                cnt1 = 3
            Else
                cnt1 = 1
            End If
        Else
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                cnt1 = 2
            Else
                cnt1 = 3
            End If
        End If


        Dim chk As Integer
        chk = 0

        ' chk becomes 5 as soon as any party row is ticked. If it stays 0, the next loop takes
        ' every listed party instead of only the ticked ones.
        For i = 0 To mdlCommon.SK_FrmCusparty.DataGridView2.RowCount - 1
            If mdlCommon.SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                chk = 5
                Exit For
            End If
        Next

        For i = 0 To mdlCommon.SK_FrmCusparty.DataGridView2.RowCount - 1
            If chk = 0 Or mdlCommon.SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                If SqlCriteria = "" Then
                    ' SqlCriteria becomes a quoted, comma-separated list for the IN clause, with
                    ' each apostrophe doubled and a null cell turned into empty text by & "". For
                    ' parties Shop's and Depot it reads 'Shop''s','Depot'.
                    SqlCriteria = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                Else
                    SqlCriteria = SqlCriteria + ",'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                End If
            End If
        Next


        ' The form is shown before querying so the progress bar has a visible owner. The heading
        ' dates come from JK_ModCommonForAll.cdt1 and cdt2, not from the P_Dt strings used in the
        ' SQL.
        myobject.show
        myobject.text = "Supplier Wise Product List "
        myobject.lblGSTR.text = "Supplier Wise Product List From : " & Strings.Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Strings.Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")


        Call JK_Modprogress.JK_ShowProgressbar("Supplier Wise Product List", "Preparing...", myform)

        ' A True result from JK_ReSetProgressbar aborts the report. The same check runs for every
        ' result row in the loop below, and each abort closes the connection, the selection dialog
        ' and the progress bar.
        If JK_Modprogress.JK_ReSetProgressbar("Supplier Wise Product List", "Preparing...") = True Then
            conn.Close()
            mdlCommon.SK_FrmCusparty.Close()
            Call JK_Modprogress.JK_CloseProgressbar()
            Exit Sub
        End If

        Dim SqlQuery1 As String
        Dim SqlQuery2 As String
        Dim SqlQuery3 As String
        SqlQuery = String.Empty

        ' Each query groups by supplier, product and product company, and uses Last() for every
        ' other field. Each group therefore gives one row whose values come from the last record
        ' the engine reads in that group, not from a date sort. The LEFT JOINs keep headers that
        ' have no detail or product, so Product or Company can be null; the IsDBNull checks later
        ' handle this. SqlQuery1 differs from SqlQuery2 only by its extra Val(Product.Pno1) = '0'
        ' condition.
        SqlQuery1 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate," _
                  & "Last(Purchasedetail.Qtybilled) As Qty,Last(Purchasedetail.qtyfree) As Free,Last(Purchasedetail.purchaserate) As Prate,Last(Purchasedetail.NetRate) As Netrate," _
                  & "Last(Purchasedetail.discountper) As Discper,Last(Purchasedetail.scheme) As scheme,Last(Purchasedetail.taxper) As Tax" _
                  & " From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno)" _
                  & " LEFT JOIN Party On Purchase.Pcode = Party.Pcode)" _
                  & " LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1)" _
                  & " LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode" _
                  & " Where Party.Pname In (" & SqlCriteria & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Val(Product.Pno1) = '0'" _
                  & " Group By Party.Pname,Product.Pname,Party_1.Pname"

        SqlQuery2 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Purchase.Type + '-' + Purchase.Sno) As Sno,Last(Purchase.Sdate) As Sdate," _
                  & "Last(Purchasedetail.Qtybilled) As Qty,Last(Purchasedetail.qtyfree) As Free,Last(Purchasedetail.Purchaserate) As Prate,Last(Purchasedetail.NetRate) As Netrate," _
                  & "Last(Purchasedetail.discountper) As Discper,Last(Purchasedetail.scheme) As scheme,Last(Purchasedetail.taxper) As Tax" _
                  & " From (((Purchase LEFT JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno)" _
                  & " LEFT JOIN Party On Purchase.Pcode = Party.Pcode)" _
                  & " LEFT JOIN Product On Purchasedetail.Pno1 = Product.Pno1)" _
                  & " LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode" _
                  & " Where Party.Pname In (" & SqlCriteria & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                  & " Group By Party.Pname,Product.Pname,Party_1.Pname"

        ' Same shape as SqlQuery2, but it reads transfer-in headers and details, so its rows land
        ' under the same supplier and product names as purchase rows.
        SqlQuery3 = "Select Party.Pname As Supplier,Product.Pname As Product,Party_1.Pname As Company,Last(Transferin.Type + '-' + Transferin.Sno) As Sno,Last(Transferin.Sdate) As Sdate," _
                  & "Last(Transferindetail.Qtybilled) As Qty,Last(Transferindetail.qtyfree) As Free,Last(Transferindetail.Purchaserate) As Prate,Last(Transferindetail.NetRate) As Netrate," _
                  & "Last(Transferindetail.discountper) As Discper,Last(Transferindetail.scheme) As scheme,Last(Transferindetail.taxper) As Tax" _
                  & " From (((Transferin LEFT JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno)" _
                  & " LEFT JOIN Party On Transferin.Pcode = Party.Pcode)" _
                  & " LEFT JOIN Product On Transferindetail.Pno1 = Product.Pno1)" _
                  & " LEFT JOIN Party As Party_1 On Product.Company = Party_1.Pcode" _
                  & " Where Party.Pname In (" & SqlCriteria & ") And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                  & " Group By Party.Pname,Product.Pname,Party_1.Pname"

        ' UNION drops rows that are identical in every column. The single Order By sorts the
        ' combined result by supplier and then product, which lets the loop below treat each
        ' supplier as one consecutive block.
        If cnt1 = 1 Then
            SqlQuery = SqlQuery1 & " UNION " & SqlQuery2 & " Order By Supplier,Product"
        ElseIf cnt1 = 2 Then
            SqlQuery = SqlQuery1 & " UNION " & SqlQuery3 & " Order By Supplier,Product"
        ElseIf cnt1 = 3 Then
            SqlQuery = SqlQuery1 & " UNION " & SqlQuery2 & " UNION " & SqlQuery3 & " Order By Supplier,Product"
        End If

        da.SelectCommand = New OleDbCommand(SqlQuery, conn)
        da.Fill(dt)

        Dim cnt2 As Integer
        Dim cnt3 As Integer
        Dim Supplier As String
        Dim Supplier1 As String
        Dim PName As String
        Dim PName1 As String

        PName1 = ""
        PName = ""
        Supplier = ""
        Supplier1 = ""

        ' Row 0 stays blank as a spacer above the first supplier. cnt3 always holds the index of
        ' the last row added, which is the row the next values are written into.
        cnt3 = 0
        drow = dtMain.NewRow
        dtMain.Rows.Add(drow)

        If dt.Rows.Count > 0 Then

            ' The layout is a supplier header row followed by one row per product for that
            ' supplier. A fresh empty row is added after every product row written.
            drow = dtMain.NewRow
            dtMain.Rows.Add(drow)
            cnt3 = cnt3 + 1
            For cnt2 = 0 To dt.Rows.Count - 1

                If JK_Modprogress.JK_ReSetProgressbar("Supplier Wise Product List", "Preparing...") = True Then
                    conn.Close()
                    mdlCommon.SK_FrmCusparty.Close()
                    Call JK_Modprogress.JK_CloseProgressbar()
                    Exit Sub
                End If

                Supplier = dt.Rows(cnt2).Item("Supplier")
                ' A new supplier name fills the current blank row as a header and records row:0:Y
                ' so its first cell turns yellow. It then opens a fresh row and clears the product
                ' memory, so the first product of each supplier is always written.
                If Supplier <> Supplier1 Then
                    dtMain.Rows(cnt3).Item(0) = dt.Rows(cnt2).Item("Supplier")
                    DirectArraylist.Add((dtMain.Rows.Count - 1).ToString & ":" & "0" & ":" & "Y")
                    cnt = 0
                    drow = dtMain.NewRow
                    dtMain.Rows.Add(drow)
                    cnt3 = cnt3 + 1
                    PName1 = ""
                    PName = ""
                End If
                Supplier1 = dt.Rows(cnt2).Item("Supplier")

                PName = dt.Rows(cnt2).Item("Product")
                ' Only the first row of a run with the same product name is written. Later rows
                ' for that product, such as a transfer-in row after a purchase row or a second
                ' company, are skipped. For result rows (A,p1), (A,p2), (B,p1) the rows are 1=A,
                ' 2=p1, 3=p2, 4=B, 5=p1, and 6 is left blank.
                If PName <> PName1 Then
                    If IsDBNull(dt.Rows(cnt2).Item("Product")) = False Then dtMain.Rows(cnt3).Item(0) = dt.Rows(cnt2).Item("Product")
                    If IsDBNull(dt.Rows(cnt2).Item("Company")) = False Then dtMain.Rows(cnt3).Item(1) = dt.Rows(cnt2).Item("Company")
                    If IsDBNull(dt.Rows(cnt2).Item("Sno")) = False Then dtMain.Rows(cnt3).Item(2) = dt.Rows(cnt2).Item("Sno")
                    ' Dates are shown as two-digit day, month and year, separated by slashes.
                    If IsDBNull(dt.Rows(cnt2).Item("Sdate")) = False Then dtMain.Rows(cnt3).Item(3) = Strings.Format(dt.Rows(cnt2).Item("Sdate"), "dd/MM/yy")
                    If IsDBNull(dt.Rows(cnt2).Item("Qty")) = False Then dtMain.Rows(cnt3).Item(4) = dt.Rows(cnt2).Item("Qty")
                    If IsDBNull(dt.Rows(cnt2).Item("Free")) = False Then dtMain.Rows(cnt3).Item(5) = dt.Rows(cnt2).Item("Free")
                    ' Rates and the discount get at least one digit before the point and exactly
                    ' two after it, so 12.5 shows as 12.50.
                    If IsDBNull(dt.Rows(cnt2).Item("Prate")) = False Then dtMain.Rows(cnt3).Item(6) = Strings.Format(dt.Rows(cnt2).Item("Prate"), "########0.00")
                    If IsDBNull(dt.Rows(cnt2).Item("Netrate")) = False Then dtMain.Rows(cnt3).Item(7) = Strings.Format(dt.Rows(cnt2).Item("Netrate"), "########0.00")
                    If IsDBNull(dt.Rows(cnt2).Item("Discper")) = False Then dtMain.Rows(cnt3).Item(8) = Strings.Format(dt.Rows(cnt2).Item("Discper"), "########0.00")
                    If IsDBNull(dt.Rows(cnt2).Item("Scheme")) = False Then dtMain.Rows(cnt3).Item(9) = dt.Rows(cnt2).Item("Scheme")
                    If IsDBNull(dt.Rows(cnt2).Item("Tax")) = False Then dtMain.Rows(cnt3).Item(10) = dt.Rows(cnt2).Item("Tax")
                    drow = dtMain.NewRow
                    dtMain.Rows.Add(drow)
                    cnt3 = cnt3 + 1
                End If
                PName1 = dt.Rows(cnt2).Item("Product")
            Next cnt2
        End If


        ' The loop always leaves a blank row at the end. That row is removed and a new blank row
        ' is added, so the table ends with one empty row. With no results, the single spacer row
        ' is swapped in the same way.
        dtMain.Rows.RemoveAt(dtMain.Rows.Count - 1)
        drow = dtMain.NewRow
        dtMain.Rows.Add(drow)

        ' dg is bound to dtMain, so the indexes of dg.Columns and dg.Rows below follow dtMain's
        ' column and row order.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 110
        myform.dg.Columns(4).Width = 80
        myform.dg.Columns(5).Width = 80
        myform.dg.Columns(6).Width = 80
        myform.dg.Columns(7).Width = 100
        myform.dg.Columns(8).Width = 100
        myform.dg.Columns(9).Width = 100
        myform.dg.Columns(10).Width = 100


        myform.dg.Columns(0).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        ' QTY through DISC % hold numbers and are right-aligned, along with their headers below.
        ' Text and date columns stay left-aligned.
        myform.dg.Columns(4).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(10).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft

        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight


        Dim cnt8 As Integer
        Dim amount As Double
        Dim amount1 As Double
        Dim amount2 As Double
        Dim amount3, amount4, amount5, amount6, amount7, amount8 As Double
        Dim mainrow, maincolumn As Integer
        For cnt8 = 0 To DirectArraylist.Count - 1
            Dim mainary() As String = DirectArraylist(cnt8).ToString().Split(New Char() {":"c})
            ' Val returns a Double, which is stored into the Integer row and column indexes.
            mainrow = Val(mainary(0))
            maincolumn = Val(mainary(1))
            If mainary(2) = "BY" Then
                newfont = New Font("Tahoma", 8, FontStyle.Bold)
                With myform.dg.Rows(mainrow).Cells(maincolumn)
                    .Style.font = newfont
                End With
                With myform.dg.Rows(mainrow).Cells(maincolumn)
                    .Style.backcolor = Color.Yellow
                End With
            Else
                If mainary(2) = "B" Then
                    newfont = New Font("Tahoma", 8, FontStyle.Bold)
                    With myform.dg.Rows(mainrow).Cells(maincolumn)
                        .Style.font = newfont
                    End With
                Else
                    If mainary(2) = "Y" Then
                        With myform.dg.Rows(mainrow).Cells(maincolumn)
                            .Style.backcolor = Color.Yellow
                        End With
                    Else
                        If mainary(2) = "I" Then
                            newfont = New Font("Tahoma", 8, FontStyle.Italic)
                            With myform.dg.Rows(mainrow).Cells(maincolumn)
                                .Style.font = newfont
                            End With
                        End If
                    End If
                End If
            End If
        Next
        ' This final cleanup matches the abort paths: the connection, the selection dialog and the
        ' progress bar are closed, and the late-bound form reference is released.
        dt.Dispose()
        conn.Close()

        mdlCommon.SK_FrmCusparty.Close()

        Call JK_Modprogress.JK_CloseProgressbar()
        myobject = Nothing
    End Sub

End Class
