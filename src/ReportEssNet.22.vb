' Builds a purchase-order list of products to reorder and shows it in the grid of the form passed
' in. The single method reads the report options from SK_FrmCusparty and asks for extra numbers by
' InputBox. It then assembles one large SQL text from correlated subqueries, whose HAVING clause
' ORs together one condition per chosen mode. It runs that query over the OleDb connection, works
' out a required quantity for each product row, and looks up best and master suppliers for each
' product. It writes the results as text lines into a two-column DataTable bound to myform.dg.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office
Imports Excel = Microsoft.Office.Interop.Excel
Imports AxMSHierarchicalFlexGridLib
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class ReportEssNet
    ''' <summary>
    ''' The steps run in a fixed order: show the form, read the dialog choices, build the subquery
    ''' texts, build the HAVING conditions, build and run the main query, then loop over its rows
    ''' appending report lines to dtMain. Because dtMain is passed ByVal, assigning a new table to
    ''' it below leaves the caller's reference untouched. The report reaches the screen only through
    ''' myform.dg, which is bound to the new table.
    ''' </summary>
    Public Sub ar_PurOrderDailyWanting_020620_G21022022(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Under On Error Resume Next a failing statement is skipped and execution goes on with the
        ' next one. So a query that cannot run, or a value that cannot be converted, leaves the
        ' affected variable or table as it was, and the report carries on with what it has.
        On Error Resume Next

        ' The connection stays open for every query in the method. Each early Exit Sub below is
        ' preceded by con.Close(), and the normal path closes it after the row loop.
        Dim con As New OleDbConnection
        con.ConnectionString = constring
        con.Open()
        Dim da As New OleDbDataAdapter
        Dim dtPurOD As New DataTable
        Dim dtRow As DataRow

        ' psp1 is the one table reused for every supplier lookup, for both best and master
        ' suppliers of each product.
        Dim psp1 As New DataTable
        Dim Itm As Integer
        Dim BSlr As String
        Dim S As String
        Dim Comp As String

        Dim Pno As Integer
        Dim CmpCode As Integer
        Dim Pdts As String
        Dim BSN As String

        ' CurQty, MINQTY, MAXQTY and ReqQty are Integers, so stock sums and computed needs become
        ' whole numbers when assigned. For example, a stock sum of 2.5 becomes 2 under Visual
        ' Basic's round-half-to-even conversion.
        Dim CurQty As Integer
        Dim PrvSpl2 As String
        Dim PrvComp As String
        Dim Itm2 As Integer
        Dim NoOfItm As Integer
        Dim MINQTY As Integer
        Dim MAXQTY As Integer
        Dim CMINQTY As String
        Dim itm3 As Integer
        Dim a As Integer
        Dim K As Integer
        Dim ChkSts As Integer
        Dim S1 As String
        Dim CurrStk As Double
        Dim ReqQty As Integer
        Dim CRSQTY As Double
        Dim BlnkCnt As Integer
        Dim StrHead As String
        Dim IncludeAdd1 As Integer
        Dim IncludeAdd2 As Integer
        Dim IncludeAdd3 As Integer
        Dim ChkGrp As Integer
        Dim ChkGrp1 As Integer
        Dim UsedSalesDayRange As Integer
        Dim Q As Integer
        Dim SSalesQty As Double
        Dim SalesQty As Double
        Dim ReturnQty As Double
        Dim ChkQty As Integer
        Dim SalesDays As Object
        Dim ShortSaleWherestr As String = String.Empty
        Dim SaleInvnoWherestr As String = String.Empty
        Dim TranOutInvnoWherestr As String
        Dim SaleQtySelstr As String
        Dim TranOutQtySelstr As String
        ' PurOrdWantingStr collects the HAVING conditions. It starts empty, so the first selected
        ' mode assigns it and each later one appends its condition after " Or ".
        Dim PurOrdWantingStr As String = ""
        Dim PSP2 As String = ""
        Dim PurOrdWantingCntStr As String
        Dim ChkStockSelstr As String
        Dim TranOutStockSelstr As String
        Dim ShortStock As Integer
        Dim ssd As Integer
        Dim dat1 As String
        Dim dat2 As String
        Dim CompLastBillDate As String
        Dim FinalNetRate As String

        Dim ChkOrdGRec As Integer
        ' OrdGRecord receives the two parts of an OrdGQty value after it is split on "::".
        Dim OrdGRecord() As String
        Dim OrderGenRecord As String
        Dim OrderGenSelStr As String
        Dim ChkOrdGRecQty As Integer
        Dim ChkOrdGRemrks As String
        Dim ReportQty As Object
        Dim ChkReportQty As Double
        Dim StockSupplier As String
        Dim LastPurchasedate As String
        Dim LastPurchase As String
        Dim LastInterState As String
        Dim PurOrdWantingWhereStr As String
        Dim LastPurchaseInterState As String

        Dim BSupMRPNET As String
        Dim MINBSupNet As String
        Dim MaxSupNet As String
        Dim FMinBSupnet As String
        Dim BestSupPNetNet As String
        Dim FinBestSupState As String
        Dim BSupMRPNETI As String
        Dim MINBSupNeti As String
        Dim MaxSupNeti As String
        Dim FMinBSupneti As String
        Dim BestSupPNetNeti As String
        Dim FinBestSupStatei As String

        Dim BSupRec As String
        Dim BSupRecInter As String
        Dim BSupRecstr As String
        Dim MSupRec As String
        Dim RPNm As String
        Dim RPNmCap As String
        Dim MSub As String
        ' l80, L1, l70, C20 and C30 are shared by every text-wrapping loop below. l80 holds the
        ' remaining trimmed length, L1 the break position, C20 the first 70-character window and
        ' C30 the character being tested.
        Dim l80 As Integer
        Dim L1 As Integer
        Dim l70 As Integer
        Dim C20 As String
        Dim C30 As String

        ' The form is titled and shown before the option dialog appears, and it is shown again at
        ' the end once the grid has been filled.
        myform.lblGSTR.Text = "Purchase Order Report As On : " & Format(Today(), "dd/MM/yy")
        myform.text = "Purchase Order Daily Wanting"
        myform.show()
        cdt1 = Format(cdt1, "yyyy/MM/dd")
        cdt2 = Format(cdt2, "yyyy/MM/dd")
        dtMain = Nothing
        dtMain = New DataTable
        ' myFormSrn is a second reference to the same form object; it is used only for the final
        ' Show and is then set to Nothing.
        Dim myFormSrn As Object = myform

        ' After this call returns, the choices are read back from SK_FrmCusparty's DataGridView1,
        ' DataGridView2, DataGridView3 and Text1 purely by row index, so every later step depends
        ' on the row positions in those grids.
        JK_LoadCusparty("BY MIN/MAX,BY DAILY WANTING, BY SALES,BY SHORT STOCK,BY STOCK MIN QTY ", 1, "Select", 1000, 1, 1, con, 0, "NO OF LINES", "", "|SL|PRODUCT/SUPPLIER WISE,GROUP BY BEST SUPPLIER,GROUP BY COMPANY", 1, "Select", 1000, 1, 1, con, "INCLUDE CURR QTY,SPACE AFTER PRODUCT,ADD REMARKS", 1, "Select", 1000, 1, 1, con, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Please Select By Sales And Group Wise ")
        ' A True JK_Close, or an empty first grid, ends the method before any query runs; the
        ' connection opened above is closed first.
        If SK_FrmCusparty.JK_Close = True Then con.Close() : Exit Sub
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then con.Close() : Exit Sub
        ' Each of the first five rows of DataGridView1 sets one 0/1 flag. Going by their use
        ' below, ChkOrdGRec drives the minimum/maximum test, ChkGrp1 the OrderGenTemp lookup,
        ' ChkGrp the sales-rate test, ChkSts the out-of-stock test and ChkQty the
        ' below-a-typed-quantity test. Any combination may be set, and their conditions are ORed.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            ChkOrdGRec = 1
        Else
            ChkOrdGRec = 0
        End If

        If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
            ChkGrp1 = 1
        Else
            ChkGrp1 = 0
        End If


        If SK_FrmCusparty.DataGridView1.Rows(2).Cells(0).Value = True Then
            ChkGrp = 1
        Else
            ChkGrp = 0
        End If
        If SK_FrmCusparty.DataGridView1.Rows(3).Cells(0).Value = True Then
            ChkSts = 1
        Else
            ChkSts = 0
        End If
        If SK_FrmCusparty.DataGridView1.Rows(4).Cells(0).Value = True Then
            ChkQty = 1
        Else
            ChkQty = 0
        End If

        ' UsedSalesDayRange picks the ordering and grouping of the rows: 1 orders by product, 2
        ' groups by best supplier and 3 groups by company. The three checks run in order, so when
        ' several rows are ticked the last wins; rows 0 and 2 ticked gives 3. With none ticked the
        ' value stays 0 and no ORDER BY variant is built.
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            UsedSalesDayRange = 1
        End If
        If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
            UsedSalesDayRange = 2
        End If
        If SK_FrmCusparty.DataGridView2.Rows(2).Cells(0).Value = True Then
            UsedSalesDayRange = 3
        End If

        ' NoOfItm selects the print layout used in the row loop. The values 4, 3 and 2 spread a
        ' product over several rows; any other value uses the one-line layout.
        NoOfItm = Val(SK_FrmCusparty.Text1.Text)
        Q = Val(ChkOrdGRec) + Val(ChkGrp1) + Val(ChkGrp) + Val(ChkSts) + Val(ChkQty)

        ' IncludeAdd1 adds the current stock in brackets after the required quantity. IncludeAdd2
        ' inserts an empty row after each product's main line. IncludeAdd3 adds the OrderGenTemp
        ' remarks in brackets and switches on wrapping of long product lines.
        If SK_FrmCusparty.DataGridView3.Rows(0).Cells(0).Value = True Then
            IncludeAdd1 = 1
        End If
        If SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True Then
            IncludeAdd2 = 1
        End If
        If SK_FrmCusparty.DataGridView3.Rows(2).Cells(0).Value = True Then
            IncludeAdd3 = 1
        Else
            IncludeAdd3 = 0
        End If

        If UsedSalesDayRange = 2 Or UsedSalesDayRange = 3 Then
            SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = 2
        End If
        ' The first column's header lists the parts of a product line and shows (CURR QTY) only
        ' when IncludeAdd1 is set. The second column, REMARKS, is filled only by the one-line
        ' layout.
        If IncludeAdd1 = 1 Then
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME  [COMPANY]  (QTY)  (CURR QTY)  [BEST SUPPLIERS]  [MASTER SUPPLIERS]", GetType(String)))
        Else
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME [COMPANY]  (QTY)  [BEST SUPPLIERS]  [MASTER SUPPLIERS]", GetType(String)))
        End If
        dtMain.Columns.Add(New DataColumn("REMARKS", GetType(String)))
        'datagridview
        myform.dg.Rows.Clear()
        ' The grid is cleared and rebound to the new dtMain while it has only its two columns.
        ' Rows added to dtMain later appear through the binding, which is why the column widths
        ' and alignment can be set right away.
        myform.dg.Columns.Clear()
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 600
        myform.dg.Columns(1).Width = 250
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' The daily wanting window reuses the selected range, formatted MM/dd/yyyy, for the
        ' OrderGenTemp date filter.
        If Val(ChkGrp1) > 0 Then
            CompLastBillDate = Format(cdt1, "MM/dd/yyyy")
            LastPurchasedate = Format(cdt2, "MM/dd/yyyy")
        End If
        ' By Sales mode overwrites P_Dt1 and P_Dt2 with the chosen range in MM/dd/yyyy, the form
        ' read by Jet's #...# date literals. SalesDays counts both ends of the range, so the 1st
        ' to the 30th of a month gives 30.
        If Val(ChkGrp) > 0 Then
            P_Dt1 = Format(cdt1, "MM/dd/yyyy")
            P_Dt2 = Format(cdt2, "MM/dd/yyyy")
            SalesDays = DateDiff("d", cdt1, cdt2) + 1
            ' ReportQty holds the typed number of days of stock to order for. Val turns it into a
            ' number later, so blank or non-numeric input gives a sales need of 0.
            ReportQty = InputBox("Enter Order For Stock Days", "By Sales", "")
            ' These four subqueries are tied to the outer query through Product.Pno1, so each is
            ' evaluated per product. The Sum pair supplies the quantities returned as SaleQty and
            ' ToutQty. The Count pair only tests, in the HAVING clause, whether any sale line or
            ' posted transfer-out line falls in the range. Transfer-outs count only where
            ' postinginreport is True.
            SaleInvnoWherestr = "Select Sum(Saledetail.Quantity) From Sale INNER JOIN Saledetail On Sale.Invno = Saledetail.Invno Where Saledetail.Pno1 = Product.Pno1 And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
            TranOutInvnoWherestr = "Select Sum(Transferoutdetail.Quantity) From Transferout INNER JOIN Transferoutdetail On Transferout.Invno = Transferoutdetail.Invno Where Transferout.postinginreport = True And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
            SaleQtySelstr = "Select Count(Saledetail.Pno1) From Sale INNER JOIN Saledetail On Sale.Invno = Saledetail.Invno Where Saledetail.Pno1 = Product.Pno1 And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
            TranOutQtySelstr = "Select Count(Transferoutdetail.Pno1) From Transferout INNER JOIN Transferoutdetail On Transferout.Invno = Transferoutdetail.Invno Where Transferout.postinginreport = True And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        End If
        If Val(ChkSts) > 0 Then
            ShortStock = InputBox("Enter No. of Days", "By Short Stock", "")
            ' ssd is the typed day count negated so that DateAdd steps backwards. For example, 7
            ' makes dat2 the date seven days before today, kept as dd/MM/yy text like dat1.
            ssd = -Val(ShortStock)
            dat1 = Format(Today(), "dd/MM/yy")
            dat2 = DateAdd("d", Val(ssd), Today())
            dat2 = Format(dat2, "dd/MM/yy")
            ShortSaleWherestr = "Select Sum(Saledetail.Quantity) From Sale INNER JOIN Saledetail On Sale.Invno = Saledetail.Invno Where Saledetail.Pno1 = Product.Pno1 And Sale.Invdate "
            ChkStockSelstr = "SELECT Count(Saledetail.Pno1) FROM sale INNER JOIN saledetail ON sale.invno = saledetail.invno Where Saledetail.Pno1 = Product.Pno1 And sale.invdate "
            TranOutStockSelstr = "SELECT Count(Transferoutdetail.Pno1) FROM Transferout INNER JOIN Transferoutdetail ON Transferout.invno = Transferoutdetail.invno Where Transferout.postinginreport = True And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.invdate "
        End If
        If Val(ChkQty) > 0 Then
            ' CMINQTY is kept as the typed text. The stock-minimum condition and need are used
            ' only when Val of it is above zero, so blank or 0 input adds nothing.
            CMINQTY = InputBox("Enter Min Qty", "By Stock Min Qty", "")
        End If

        PurOrdWantingWhereStr = "Select Sum(Stock.Quantity) From Stock Where Stock.Pno1 = Product.Pno1"

        ' OrderGenSelStr yields one text value per product: the summed unordered quantity, then
        ' "::", then the last remarks or an empty string, for example "12::urgent". The row loop
        ' splits it on "::" back into quantity and remarks. It and PurOrdWantingCntStr go into the
        ' main query only when ChkGrp1 is set, which is also the only case where their date range
        ' text is filled in.
        OrderGenSelStr = "Select Ltrim(Rtrim(Str(Sum(OrderGenTemp.Qty)))) + '::' + iif(Last(OrderGenTemp.Remarks)<>null,Last(OrderGenTemp.Remarks),'') From OrderGenTemp Where OrderGenTemp.Pno1 = Product.Pno1 And OrderGenTemp.Odate Between #" & CompLastBillDate & "# And #" & LastPurchasedate & "# And OrderGenTemp.Ordered = False"
        PurOrdWantingCntStr = "Select Count(OrderGenTemp.Pno1) From OrderGenTemp Where OrderGenTemp.Odate Between #" & CompLastBillDate & "# And #" & LastPurchasedate & "# And OrderGenTemp.Pno1 = Product.Pno1 And OrderGenTemp.Ordered = False"
        ' LastInterState selects, through Jet's Last over the matching rows, a companyorder date
        ' on or before today for the product. LastPurchase and LastPurchaseInterState wrap it in
        ' IIf tests and count purchase lines and posted transfer-in lines dated after it. Every
        ' mode except daily wanting requires both of those results to be above zero.
        LastInterState = "Select Last(companyorder.date) From companyorder INNER JOIN companyorderdetail On companyorder.Sno = companyorderdetail.Sno Where companyorder.date <= #" & Format(Today(), "MM/dd/yyyy") & "# And companyorderdetail.Pno1 = Product.Pno1"
        LastPurchase = "Select iif((" & LastInterState & ")<>Null,Count(Purchasedetail.Pno1),1) From Purchasedetail INNER JOIN Purchase On Purchase.Sno = Purchasedetail.Sno Where Purchase.Sdate > iif((" & LastInterState & ")<>Null,(" & LastInterState & "),Purchase.Sdate) And Purchasedetail.Pno1 = Product.Pno1"
        LastPurchaseInterState = "Select iif((" & LastInterState & ")<>Null,Count(Transferindetail.Pno1),1) From Transferindetail INNER JOIN TransferIn On Transferin.Sno = Transferindetail.Sno Where Transferin.postinginreport = True And Transferin.Sdate > iif((" & LastInterState & ")<>Null,(" & LastInterState & "),Transferin.Sdate) And Transferindetail.Pno1 = Product.Pno1"
        ' The progress bar is shown before the long query work starts. Whenever
        ' JK_ReSetProgressbar returns True, here and at each later check, the method closes the
        ' connection and exits, leaving the grid with whatever rows were already added.
        JK_ShowProgressbar("Purchase Order Report", "Preparing...", myform, 0, 0, "")
        If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
        ' Minimum/maximum mode: the reorder level is Minimum, or Maximum when Minimum is 0. That
        ' level must be above zero and above the summed stock, with a missing stock sum counting
        ' as 0. For example, Minimum 0, Maximum 50 and stock 20 qualifies because 50 > 20.
        If Val(ChkOrdGRec) > 0 Then
            If PurOrdWantingStr = "" Then
                ' These conditions use Sum(Stock.Quantity), which is why they go in HAVING rather
                ' than WHERE: they are tested after the rows are grouped by product.
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif(Product.Minimum=0,Product.Maximum,Product.Minimum) > (0)) And (iif(Product.Minimum=0,Product.Maximum,Product.Minimum) > (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),0)))"
            Else
                ' Each appended piece is " Or " followed by a chain of And terms. SQL evaluates
                ' And before Or, so A Or B And C And D groups as A Or (B And C And D). This keeps
                ' each mode's conditions together without extra parentheses.
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif(Product.Minimum=0,Product.Maximum,Product.Minimum) > (0)) And (iif(Product.Minimum=0,Product.Maximum,Product.Minimum) > (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),0)))"
            End If
        End If
        ' Daily wanting mode: a product qualifies when PurOrdWantingCntStr finds at least one
        ' OrderGenTemp row in the chosen date range that is not yet ordered. Unlike the other
        ' modes, it does not add the purchase-count conditions.
        If Val(ChkGrp1) > 0 Then
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & PurOrdWantingCntStr & ")<>Null,(" & PurOrdWantingCntStr & "),0) > (0))"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & PurOrdWantingCntStr & ")<>Null,(" & PurOrdWantingCntStr & "),0) > (0))"
            End If
        End If

        ' Sales mode adds two alternatives, one needing a sale line in the range and one needing a
        ' posted transfer-out line, so either kind of movement is enough. The second If always
        ' finds a non-empty string after the first, so it always takes the Or branch.
        If Val(ChkGrp) > 0 Then
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & SaleQtySelstr & ")<>Null,(" & SaleQtySelstr & "),0) > (0))"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & SaleQtySelstr & ")<>Null,(" & SaleQtySelstr & "),0) > (0))"
            End If
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & TranOutQtySelstr & ")<>Null,(" & TranOutQtySelstr & "),0) > (0))"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & TranOutQtySelstr & ")<>Null,(" & TranOutQtySelstr & "),0) > (0))"
            End If

        End If
        ' Short-stock mode keeps products whose summed stock is 0 or less. A missing sum counts as
        ' 1 here rather than 0, so a product with no Stock rows at all is left out. For example, a
        ' sum of -2 passes but a Null sum does not. The sale and transfer-out alternatives are
        ' paired the same way as in sales mode.
        If Val(ChkSts) > 0 Then
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & ChkStockSelstr & ")<>Null,(" & ChkStockSelstr & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),1)) <= (0)"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & ChkStockSelstr & ")<>Null,(" & ChkStockSelstr & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),1)) <= (0)"
            End If
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & TranOutStockSelstr & ")<>Null,(" & TranOutStockSelstr & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),1)) <= (0)"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif((" & TranOutStockSelstr & ")<>Null,(" & TranOutStockSelstr & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),1)) <= (0)"
            End If
        End If

        ' Stock-minimum mode keeps products whose stock lies strictly between 0 and the typed
        ' quantity. With CMINQTY 10, stock 4 passes while 0 and 10 do not. The typed value is
        ' inserted as a number through Val.
        If Val(ChkQty) > 0 And Val(CMINQTY) > 0 Then
            If PurOrdWantingStr = "" Then
                PurOrdWantingStr = "(iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),0)) < (" & Val(CMINQTY) & ") And (IIf(Sum(Stock.Quantity) <> Null, Sum(Stock.Quantity), 0)) > (0)"
            Else
                PurOrdWantingStr = PurOrdWantingStr & " Or (iif((" & LastPurchase & ")<>Null,(" & LastPurchase & "),0) > (0)) And (iif((" & LastPurchaseInterState & ")<>Null,(" & LastPurchaseInterState & "),0) > (0)) And (iif(Sum(Stock.Quantity)<>null,Sum(Stock.Quantity),0)) < (" & Val(CMINQTY) & ") And (IIf(Sum(Stock.Quantity) <> Null, Sum(Stock.Quantity), 0)) > (0)"
            End If
        End If
        If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
        ' The next block builds the text that picks one supplier per product for the Spl2 column.
        ' BSupMRPNET is the highest margin percentage, (mrp - Netrate) / mrp * 100, over purchase
        ' lines with an MRP above zero; MRP 100 and Netrate 80 give 20. MINBSupNet takes the party
        ' name on a line with exactly that margin, using Last when several lines share it.
        BSupMRPNET = "Select Max((Purchasedetail.mrp - Purchasedetail.Netrate)/Purchasedetail.mrp*100) From Purchasedetail Where Purchasedetail.Pno1 = Product.pno1 And Purchasedetail.mrp > (0) And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null"
        MINBSupNet = "Select Last(Party.Pname) From (Purchase Inner Join Purchasedetail On Purchase.Sno = Purchasedetail.Sno) Inner Join Party On Purchase.Pcode = Party.Pcode Where Purchasedetail.Pno1 = Product.pno1 And ((Purchasedetail.mrp - Purchasedetail.Netrate)/Purchasedetail.mrp*100) = (" & BSupMRPNET & ") And Purchasedetail.mrp > (0) And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null And Purchase.Pcode is Not null"
        ' For lines without a positive MRP the measure is the lowest Netrate instead, and
        ' FMinBSupnet names the party on a line at that rate. BestSupPNetNet and FinBestSupState
        ' choose the margin figure and its party, falling back to the lowest-rate figure and
        ' party.
        MaxSupNet = "Select Min(Purchasedetail.Netrate) From Purchasedetail Where Purchasedetail.Pno1 = Product.pno1 And Purchasedetail.mrp <= (0) And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null"
        FMinBSupnet = "Select Last(Party.Pname) From (Purchase Inner Join Purchasedetail On Purchase.Sno = Purchasedetail.Sno) Inner Join Party On Purchase.Pcode = Party.Pcode Where Purchasedetail.Pno1 = Product.pno1 And Purchasedetail.Netrate = (" & MaxSupNet & ") And Purchasedetail.mrp <= (0) And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null And Purchase.Pcode is Not null"
        BestSupPNetNet = "IIf((" & BSupMRPNET & ") <> Null, (" & BSupMRPNET & "), (" & MaxSupNet & "))"
        FinBestSupState = "IIf((" & MINBSupNet & ") <> Null, (" & MINBSupNet & "), (" & FMinBSupnet & "))"
        ' The same four subqueries are repeated over posted transfer-in lines, with names ending
        ' in i, so stock received by transfer can also supply the best supplier.
        BSupMRPNETI = "Select Max((Transferindetail.mrp - Transferindetail.Netrate)/Transferindetail.mrp*100) From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno Where Transferin.postinginreport = True And Transferindetail.Pno1 = Product.pno1 And Transferindetail.mrp > (0) And Transferindetail.mrp is not null And Transferindetail.Netrate is not null"
        MINBSupNeti = "Select Last(Party.Pname) From (Transferin Inner Join Transferindetail On Transferin.Sno = Transferindetail.Sno) Inner Join Party On Transferin.Pcode = Party.Pcode Where Transferin.postinginreport = True And Transferindetail.Pno1 = Product.pno1 And ((Transferindetail.mrp - Transferindetail.Netrate)/Transferindetail.mrp*100) = (" & BSupMRPNETI & ") And Transferindetail.mrp > (0) And Transferindetail.mrp is not null And Transferindetail.Netrate is not null And Transferin.Pcode is not null"
        MaxSupNeti = "Select Min(Transferindetail.Netrate) From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno Where Transferin.postinginreport = True And Transferindetail.Pno1 = Product.pno1 And Transferindetail.mrp <= (0) And Transferindetail.mrp is not null And Transferindetail.Netrate is not null"
        FMinBSupneti = "Select Last(Party.Pname) From (Transferin Inner Join Transferindetail On Transferin.Sno = Transferindetail.Sno) Inner Join Party On Transferin.Pcode = Party.Pcode Where Transferin.postinginreport = True And Transferindetail.Pno1 = Product.pno1 And Transferindetail.Netrate = (" & MaxSupNeti & ") And Transferindetail.mrp <= (0) And Transferindetail.mrp is not null And Transferindetail.Netrate is not null And Transferin.Pcode is not null"
        BestSupPNetNeti = "IIf((" & BSupMRPNETI & ") <> Null, (" & BSupMRPNETI & "), (" & MaxSupNeti & "))"
        FinBestSupStatei = "IIf((" & MINBSupNeti & ") <> Null, (" & MINBSupNeti & "), (" & FMinBSupneti & "))"
        ' FinalNetRate compares the purchase figure with the transfer-in figure. It returns the
        ' party name from the source with the larger figure, or from whichever source has a figure
        ' when only one does. The result is a name, which the main query returns as Spl2 and which
        ' best-supplier grouping sorts on.
        FinalNetRate = "(IIf((" & BestSupPNetNet & ") <> Null, IIf((" & BestSupPNetNeti & ") <> Null, IIf((" & BestSupPNetNet & ") > (" & BestSupPNetNeti & "), (" & FinBestSupState & "), (" & FinBestSupStatei & ")), (" & FinBestSupState & ")), (" & FinBestSupStatei & ")))"
        ' The main query is built only when at least one mode condition exists; otherwise Pdts is
        ' never assigned.
        If PurOrdWantingStr.Trim <> "" Then
            ' StrHead fixes the column names and their order for the result. Its Where clause
            ' keeps only products whose pno1 evaluates to 0, and it uses constants for Spl2,
            ' SaleQty, OrdGQty and ToutQty. Every Pdts variant below lists the same thirteen
            ' columns in the same order so that the UNION can combine them.
            StrHead = "SELECT product.pno1 As Pno1,product.pname As Product,product.Company As Cmp,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,party.pname As Company,product.minimum As MinQty,product.maximum As MaxQty,Sum(Stock.Quantity) As CurQty,'A' AS Spl2,product.PURCHASETAX As Ptax,'0' As SaleQty,'0' As OrdGQty,'0' As ToutQty FROM (product INNER JOIN party ON product.company = party.pcode) INNER JOIN Stock On Product.Pno1 = Stock.Pno1 Where Val(product.pno1) = (0) GROUP BY product.pno1,Product.Company, product.pname,product.pack1, product.pack2, party.pname,Product.Company, product.minimum, product.maximum, product.PURCHASETAX"
            ' Four variants of Pdts cover the combinations of ChkGrp1 and ChkGrp. A subquery whose
            ' mode is off is replaced by the constant '0', which keeps the column count fixed and
            ' keeps subqueries with unset date text out of the query. The LEFT JOINs keep products
            ' that have no party or no Stock rows, leaving those columns Null.
            If Val(ChkGrp1) > 0 Then
                If Val(ChkGrp) > 0 Then
                    ' Packing is built as pack1, " X ", pack2 through Str and trimming, so 10 and
                    ' 2 give "10 X 2".
                    Pdts = "SELECT product.pno1 As Pno1,product.pname As Product,product.Company As Cmp,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,party.pname As Company,product.minimum As MinQty,product.maximum As MaxQty,Sum(Stock.Quantity) As CurQty,(" & FinalNetRate & ") AS Spl2,product.PURCHASETAX As Ptax,(" & SaleInvnoWherestr & ") As SaleQty,(" & OrderGenSelStr & ") As OrdGQty,(" & TranOutInvnoWherestr & ") As ToutQty FROM (product LEFT JOIN party ON product.company = party.pcode) LEFT JOIN Stock On Product.Pno1 = Stock.Pno1 GROUP BY product.pno1,Product.Company, product.pname,product.pack1, product.pack2, party.pname, product.minimum, product.maximum, product.PURCHASETAX Having " & PurOrdWantingStr & ""
                Else
                    Pdts = "SELECT product.pno1 As Pno1,product.pname As Product,product.Company As Cmp,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,party.pname As Company,product.minimum As MinQty,product.maximum As MaxQty,Sum(Stock.Quantity) As CurQty,(" & FinalNetRate & ") AS Spl2,product.PURCHASETAX As Ptax,'0' As SaleQty,(" & OrderGenSelStr & ") As OrdGQty,'0' As ToutQty FROM (product LEFT JOIN party ON product.company = party.pcode) LEFT JOIN Stock On Product.Pno1 = Stock.Pno1 GROUP BY product.pno1,Product.Company, product.pname,product.pack1, product.pack2, party.pname, product.minimum, product.maximum, product.PURCHASETAX Having " & PurOrdWantingStr & ""
                End If
            Else
                If Val(ChkGrp) > 0 Then
                    Pdts = "SELECT product.pno1 As Pno1,product.pname As Product,product.Company As Cmp,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,party.pname As Company,product.minimum As MinQty,product.maximum As MaxQty,Sum(Stock.Quantity) As CurQty,(" & FinalNetRate & ") AS Spl2,product.PURCHASETAX As Ptax,(" & SaleInvnoWherestr & ") As SaleQty,'0' As OrdGQty,(" & TranOutInvnoWherestr & ") As ToutQty FROM (product LEFT JOIN party ON product.company = party.pcode) LEFT JOIN Stock On Product.Pno1 = Stock.Pno1 GROUP BY product.pno1,Product.Company,product.pname,product.pack1, product.pack2, party.pname, product.minimum, product.maximum, product.PURCHASETAX Having " & PurOrdWantingStr & ""

                Else
                    Pdts = "SELECT product.pno1 As Pno1,product.pname As Product,product.Company As Cmp,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,party.pname As Company,product.minimum As MinQty,product.maximum As MaxQty,Sum(Stock.Quantity) As CurQty,(" & FinalNetRate & ") AS Spl2,product.PURCHASETAX As Ptax,'0' As SaleQty,'0' As OrdGQty,'0' As ToutQty FROM (product LEFT JOIN party ON product.company = party.pcode) LEFT JOIN Stock On Product.Pno1 = Stock.Pno1 GROUP BY product.pno1,Product.Company, product.pname,product.pack1, product.pack2, party.pname,Product.Company, product.minimum, product.maximum, product.PURCHASETAX Having " & PurOrdWantingStr & ""
                End If
            End If
        End If

        ' An empty row is added first, so the report always opens with a blank line above the
        ' first group or product.
        dtRow = dtMain.NewRow
        dtMain.Rows.Add(dtRow)
        If Pdts.Trim <> "" Then
            ' An ORDER BY after the last SELECT sorts the whole UNION result. Mode 1 sorts by
            ' product name, mode 2 by the best-supplier name in Spl2 and then product, and mode 3
            ' by company name and then product. These orders let the loop find group changes by
            ' comparing each row with the one before it.
            If Val(UsedSalesDayRange) = 1 Then
                PSP2 = StrHead & " UNION " & Pdts & " Order By Product"
            End If
            If Val(UsedSalesDayRange) = 2 Then
                PSP2 = StrHead & " UNION " & Pdts & " Order By Spl2,Product"
            End If
            If Val(UsedSalesDayRange) = 3 Then
                PSP2 = StrHead & " UNION " & Pdts & " Order By Company,Product"
            End If
            da.SelectCommand = New OleDbCommand(PSP2, con)
            ' Fill uses the already open connection and loads every unioned row into dtPurOD
            ' before any report line is written.
            da.Fill(dtPurOD)
            If dtPurOD.Rows.Count > 0 Then
                ' BlnkCnt starts at 0 before the first product, and in the grouping modes it is
                ' reset again whenever a new group starts.
                BlnkCnt = 0
                For K = 0 To dtPurOD.Rows.Count - 1
                    If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                    ' ReqQty is reset for each product, and most other per-product values are
                    ' overwritten below. ChkOrdGRecQty and ChkOrdGRemrks change only when ChkGrp1
                    ' is set; otherwise they keep their starting values.
                    ReqQty = 0
                    ' Best-supplier grouping: an empty or Null Spl2 is shown as "BLANK SUPPLIER",
                    ' so products without a found supplier collect under one heading.
                    If Val(UsedSalesDayRange) = 2 Then
                        If dtPurOD.Rows(K).Item("Spl2").ToString <> "" Then
                            StockSupplier = dtPurOD.Rows(K).Item("Spl2")
                        Else
                            StockSupplier = "BLANK SUPPLIER"
                        End If

                        ' A change of supplier name starts a new group. If products were already
                        ' printed under the previous group (Itm2 > 0), a spacer row comes first,
                        ' then a heading row with the name. PrvSpl2 starts unset, so the first
                        ' product always opens a group, and Itm2 and BlnkCnt restart for each
                        ' group.
                        If StockSupplier <> PrvSpl2 Then
                            If Itm2 > 0 Then
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                            End If
                            dtRow = dtMain.NewRow
                            dtMain.Rows.Add(dtRow)
                            dtRow(0) = StockSupplier
                            BlnkCnt = 0
                            Itm2 = 0
                            Comp = ""
                            PrvComp = ""
                        End If
                        If dtPurOD.Rows(K).Item("Spl2").ToString <> "" Then
                            PrvSpl2 = dtPurOD.Rows(K).Item("Spl2").ToString
                        Else
                            PrvSpl2 = "BLANK SUPPLIER"
                        End If
                    End If
                    ' Company grouping works the same way, using "BLANK COMPANY" for a missing
                    ' company name and adding a heading row with the name at each change.
                    If Val(UsedSalesDayRange) = 3 Then
                        If dtPurOD.Rows(K).Item("Company").ToString <> "" Then
                            Comp = dtPurOD.Rows(K).Item("Company").ToString
                        Else
                            Comp = "BLANK COMPANY"
                        End If

                        If Comp <> PrvComp Then
                            If Val(Itm) = 0 And Itm2 > 0 Then
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                            End If
                            BlnkCnt = 0
                            Itm2 = 0
                            dtRow = dtMain.NewRow
                            dtMain.Rows.Add(dtRow)
                            dtRow(0) = Comp
                        End If
                        If dtPurOD.Rows(K).Item("Company") <> "" Then
                            PrvComp = dtPurOD.Rows(K).Item("Company")
                        Else
                            PrvComp = "BLANK COMPANY"
                        End If
                    End If
                    ' Blank minimum, maximum or stock values become 0. Because of the LEFT JOIN, a
                    ' product with no Stock rows has a Null CurQty and so counts as zero stock.
                    If dtPurOD.Rows(K).Item("MinQty").ToString <> "" Then
                        MINQTY = dtPurOD.Rows(K).Item("MinQty")
                    Else
                        MINQTY = 0
                    End If
                    If dtPurOD.Rows(K).Item("MaxQty").ToString <> "" Then
                        MAXQTY = dtPurOD.Rows(K).Item("MaxQty")
                    Else
                        MAXQTY = 0
                    End If
                    If dtPurOD.Rows(K).Item("CurQty").ToString <> "" Then
                        CurQty = dtPurOD.Rows(K).Item("CurQty")
                    Else
                        CurQty = 0
                    End If
                    ' Sales need per product is sale quantity plus transfer-out quantity in the
                    ' range, divided by SalesDays and multiplied by ReportQty. With 45 sold and 15
                    ' transferred over 30 days and 10 days to cover, (45 + 15) / 30 * 10 = 20. The
                    ' division runs only when there was movement, and the result is formatted to
                    ' two decimals and stored back in the Double.
                    If Val(ChkGrp) > 0 Then
                        If dtPurOD.Rows(K).Item("SaleQty").ToString <> "" Then
                            SalesQty = dtPurOD.Rows(K).Item("SaleQty")
                        Else
                            SalesQty = 0
                        End If
                        If dtPurOD.Rows(K).Item("ToutQty").ToString <> "" Then
                            ReturnQty = dtPurOD.Rows(K).Item("ToutQty")
                        Else
                            ReturnQty = 0
                        End If
                        SSalesQty = Val(SalesQty) + Val(ReturnQty)
                        If Val(SSalesQty) > 0 Then
                            SSalesQty = Val(SSalesQty) / Val(SalesDays) * Val(ReportQty)
                        End If
                        SSalesQty = Format(Val(SSalesQty), "########0.00")
                    End If
                    ' OrdGQty carries the "qty::remarks" text built by OrderGenSelStr. A missing
                    ' value, or a leading quantity of 0, clears both parts; otherwise "12::urgent"
                    ' gives 12 and "urgent". A remark of "BLANK" is shown as empty.
                    If Val(ChkGrp1) > 0 Then
                        If dtPurOD.Rows(K).Item("OrdGQty").ToString <> "" Then
                            OrderGenRecord = dtPurOD.Rows(K).Item("OrdGQty")
                        Else
                            OrderGenRecord = 0
                        End If
                        If Val(OrderGenRecord) = 0 Then
                            ChkOrdGRecQty = 0
                            ChkOrdGRemrks = ""
                        Else
                            OrdGRecord = Split(OrderGenRecord, "::")
                            ChkOrdGRecQty = OrdGRecord(0)
                            ChkOrdGRemrks = OrdGRecord(1)
                            If ChkOrdGRemrks = "BLANK" Then
                                ChkOrdGRemrks = ""
                            End If
                        End If
                    End If
                    ' The min/max need is the gap from current stock up to Maximum, or up to
                    ' Minimum when Maximum is 0 or less; Maximum 50 with stock 20 gives 30.
                    ' Without min/max mode the need is 0.
                    If Val(ChkOrdGRec) > 0 Then
                        If Val(MAXQTY) > 0 Then
                            CRSQTY = Val(MAXQTY) - Val(CurQty)
                        Else
                            CRSQTY = Val(MINQTY) - Val(CurQty)
                        End If
                    Else
                        CRSQTY = 0
                    End If
                    ' The stock-minimum need is the typed quantity minus current stock, for
                    ' example 10 - 4 = 6. It is 0 when that mode is off or its input was 0.
                    If Val(ChkQty) > 0 And Val(CMINQTY) > 0 Then
                        CurrStk = Val(CMINQTY) - Val(CurQty)
                    Else
                        CurrStk = 0
                    End If

                    ' ReqQty becomes the largest of four candidate needs: the min/max gap, the
                    ' sales need, the OrderGenTemp quantity and the stock-minimum gap. With 30,
                    ' 20, 12 and 6 the result is 30. Because ReqQty is an Integer, assigning the
                    ' sales need rounds it, so 20.4 gives 20 and 20.5 gives 20 under
                    ' round-half-to-even.
                    If Val(CRSQTY) > Val(SSalesQty) Then
                        ReqQty = Val(CRSQTY)
                    Else
                        ReqQty = Val(SSalesQty)
                    End If
                    If Val(ChkOrdGRecQty) > Val(ReqQty) Then
                        ReqQty = Val(ChkOrdGRecQty)
                    End If
                    If Val(CurrStk) > Val(ReqQty) Then
                        ReqQty = Val(CurrStk)
                    End If

                    ' ChkReportQty holds ReqQty truncated by Fix; ReqQty is raised by one only
                    ' when it is larger than that truncated value.
                    ChkReportQty = Fix(Val(ReqQty))
                    If Val(ReqQty) > Val(ChkReportQty) Then
                        ReqQty = Val(ChkReportQty) + 1
                    Else
                        ReqQty = Val(ChkReportQty)
                    End If

                    ' In min/max or short-stock mode, a need of zero or less falls back to the gap
                    ' up to Maximum, or up to Minimum when Maximum is not positive. A short-stock
                    ' product with Maximum 40 and stock 0 therefore shows 40. The fallback can
                    ' still be zero or negative when stock already meets that level.
                    If Val(ChkOrdGRec) > 0 Or Val(ChkSts) > 0 Then
                        If Val(ReqQty) <= 0 Then
                            If Val(MAXQTY) > 0 Then
                                ReqQty = Val(MAXQTY) - Val(CurQty)
                            Else
                                ReqQty = Val(MINQTY) - Val(CurQty)
                            End If
                        End If
                    End If
                    ' Pno and CmpCode are Integers taken from the row's text. They are joined into
                    ' the supplier queries below as quoted text and compared with Val of the
                    ' stored codes.
                    Pno = dtPurOD.Rows(K).Item("Pno1").ToString
                    S = ""
                    CmpCode = dtPurOD.Rows(K).Item("Cmp").ToString
                    BSlr = ""
                    S1 = ""
                    RPNmCap = ""
                    MSub = ""
                    ' Supplier lists come from purchases and from posted transfer-ins, one row per
                    ' party. Pnet is the margin percentage of that party's last line when that
                    ' margin is positive, and its last Netrate otherwise. In best-supplier
                    ' grouping, the group's own supplier is excluded through a ? marker in each
                    ' half of the UNION.
                    If Val(UsedSalesDayRange) = 2 Then
                        BSupRec = "Select Distinct Party.Pname As BSpl,iif(Last(Purchasedetail.mrp - Purchasedetail.Netrate)>0,(Last(Purchasedetail.mrp - Purchasedetail.Netrate)/Last(Purchasedetail.mrp)*100),Last(Purchasedetail.Netrate)) As Pnet From (Purchase Inner Join Purchasedetail On Purchase.Sno = Purchasedetail.Sno) Inner Join Party On Purchase.Pcode = Party.Pcode Where Val(Purchasedetail.Pno1) = '" & Pno & "' And Party.Pname <> ? And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null And Purchase.Pcode is Not null Group By Party.Pname"
                        BSupRecInter = "Select Distinct Party.Pname As BSpl,iif(Last(Transferindetail.mrp - Transferindetail.Netrate)>0,(Last(Transferindetail.mrp - Transferindetail.Netrate)/Last(Transferindetail.mrp)*100),Last(Transferindetail.Netrate)) As Pnet From (Transferin Inner Join Transferindetail On Transferin.Sno = Transferindetail.Sno) Inner Join Party On Transferin.Pcode = Party.Pcode Where Transferin.postinginreport = True And Val(Transferindetail.Pno1) = '" & Pno & "' And Party.Pname <> ? And Transferindetail.mrp is not null And Transferindetail.Netrate is not null And Transferin.Pcode is not null Group By Party.Pname"
                    Else
                        BSupRec = "Select Distinct Party.Pname As BSpl,iif(Last(Purchasedetail.mrp - Purchasedetail.Netrate)>0,(Last(Purchasedetail.mrp - Purchasedetail.Netrate)/Last(Purchasedetail.mrp)*100),Last(Purchasedetail.Netrate)) As Pnet From (Purchase Inner Join Purchasedetail On Purchase.Sno = Purchasedetail.Sno) Inner Join Party On Purchase.Pcode = Party.Pcode Where Val(Purchasedetail.Pno1) = '" & Pno & "'  And Purchasedetail.mrp is not null And Purchasedetail.Netrate is not null And Purchase.Pcode is Not null Group By Party.Pname"
                        BSupRecInter = "Select Distinct Party.Pname As BSpl,iif(Last(Transferindetail.mrp - Transferindetail.Netrate)>0,(Last(Transferindetail.mrp - Transferindetail.Netrate)/Last(Transferindetail.mrp)*100),Last(Transferindetail.Netrate)) As Pnet From (Transferin Inner Join Transferindetail On Transferin.Sno = Transferindetail.Sno) Inner Join Party On Transferin.Pcode = Party.Pcode Where Transferin.postinginreport = True And Val(Transferindetail.Pno1) = '" & Pno & "' And Transferindetail.mrp is not null And Transferindetail.Netrate is not null And Transferin.Pcode is not null Group By Party.Pname"
                    End If
                    ' Sorting on Pnet in descending order puts the highest figure first, which
                    ' fixes the order of names in the best-supplier list.
                    BSupRecstr = BSupRec & " UNION " & BSupRecInter & " Order By Pnet DESC"

                    da.SelectCommand = New OleDbCommand(BSupRecstr, con)
                    ' OleDb binds ? markers by position, not by name, so the same StockSupplier
                    ' value is added twice, once for each marker in the order they appear.
                    If Val(UsedSalesDayRange) = 2 Then
                        da.SelectCommand.Parameters.AddWithValue("?", StockSupplier)
                        da.SelectCommand.Parameters.AddWithValue("?", StockSupplier)
                    End If
                    ' Clear removes the previous product's rows before this Fill, so psp1 holds
                    ' only the current product's suppliers.
                    psp1.Clear()
                    da.Fill(psp1)
                    For a = 0 To psp1.Rows.Count - 1
                        ' FinalNetRate is reused here to hold the supplier name. The query text it
                        ' held earlier was already copied into Pdts, so reassigning it does not
                        ' change the main query.
                        FinalNetRate = psp1.Rows(a).Item("BSpl")
                        ' InStr tests for the whole name, between commas, in the list built so far,
                        ' so only exact repeats are skipped.
                        ' BlnkCnt counts the names added, and the loop stops when it reaches 5; it
                        ' is reset only at a group change, not per product.
                        If InStr("," & S & ",", "," & FinalNetRate & ",") = 0 Then
                            BlnkCnt = BlnkCnt + 1
                            If S = "" Then
                                S = psp1.Rows(a).Item("BSpl")
                            Else
                                S = S & "," & psp1.Rows(a).Item("BSpl")
                            End If
                        End If
                        If BlnkCnt = 5 Then
                            Exit For
                        End If
                    Next a
                    ' Master suppliers come from ProdSupplier, matched on either the product or
                    ' its company. Names already in the best-supplier list, by the same whole-name
                    ' test, are left out.
                    MSupRec = "Select Distinct Party.Pname As MSpl From ProdSupplier INNER JOIN Party On Prodsupplier.Pcode = Party.Pcode Where Val(Prodsupplier.Pno1) = '" & Pno & "' Or Val(Prodsupplier.Company) = '" & CmpCode & "' Order By Party.Pname"
                    da.SelectCommand = New OleDbCommand(MSupRec, con)

                    psp1.Clear()
                    da.Fill(psp1)
                    ' Master suppliers already present in S are skipped. The rest are joined with
                    ' commas into BSlr, in the name order of the query and with no limit on their
                    ' number; itm3 counts those added.
                    For a = 0 To psp1.Rows.Count - 1
                        BSN = psp1.Rows(a).Item("MSpl").ToString
                        If InStr("," & S & ",", "," & BSN & ",") = 0 Then
                            itm3 = itm3 + 1
                            If BSlr = "" Then
                                BSlr = psp1.Rows(a).Item("MSpl").ToString
                            Else
                                BSlr = BSlr & "," & psp1.Rows(a).Item("MSpl")
                            End If
                        End If
                    Next a
                    ' From here the product is written in one of four layouts chosen by NoOfItm.
                    ' Each layout adds rows to dtMain in print order, and dtRow always refers to
                    ' the row added most recently.
                    RPNm = dtPurOD.Rows(K).Item("Product").ToString
                    If Val(NoOfItm) = 4 Then
                        If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                        ' The product line is "name [company] (need)", with " (stock)" added when
                        ' IncludeAdd1 is set, for example "ITEM [CO] (30) (20)". Under company
                        ' grouping the company part is left out because the group heading already
                        ' shows it.
                        If IncludeAdd1 = 1 Then
                            If Val(UsedSalesDayRange) = 3 Then
                                S1 = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ")"
                            Else
                                S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")"
                            End If
                        Else
                            If Val(UsedSalesDayRange) = 3 Then
                                S1 = RPNm & " (" & Val(ReqQty) & ")"
                            Else
                                S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")"
                            End If
                        End If
                        If Val(IncludeAdd3) = 1 Then
                            S1 = S1 & " [" & ChkOrdGRemrks & "]"
                            ' Lines over 70 characters are wrapped. The code takes the first 70
                            ' characters, scans back for the last space or "]", emits the text up
                            ' to and including it, keeps the rest, and repeats until the remainder
                            ' fits. A 90-character line whose last space within the first 70 is at
                            ' position 64 gives a 64-character row and a 26-character row.
                            If S1.Trim.Length > 70 Then
                                l80 = S1.Trim.Length
                                Do Until S1.Length <= 70
                                    L1 = 70
                                    C20 = Left(S1, 70)
                                    l70 = C20.Length
                                    For K1 As Integer = l70 To 1 Step -1
                                        C30 = Mid(C20, K1, 1)
                                        If C30 = " " Or C30 = "]" Then
                                            Exit For
                                        End If
                                        L1 = Val(L1) - 1
                                    Next
                                    C20 = Left(S1, L1)
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = C20
                                    S1 = Strings.Right(S1, l80 - L1)
                                    l80 = S1.Trim.Length
                                Loop
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = S1
                            Else
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = S1
                            End If
                        Else
                            dtRow = dtMain.NewRow
                            dtMain.Rows.Add(dtRow)
                            dtRow(0) = S1
                            dtRow(0) = ChkOrdGRemrks
                        End If
                        ' IncludeAdd2 inserts an empty row between the product line and its
                        ' supplier rows.
                        If Val(IncludeAdd2) > 0 Then
                            dtRow = dtMain.NewRow
                            dtMain.Rows.Add(dtRow)
                        End If
                        If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                        ' Best suppliers go in brackets on rows indented by five spaces, for
                        ' example "[A,B,C]". Long lists wrap at 70 characters on "," or "]" so
                        ' that names are not split.
                        If S <> "" Then
                            S = "[" & S & "]"
                            If S.Trim.Length > 70 Then
                                l80 = S.Trim.Length
                                Do Until S.Length <= 70
                                    L1 = 70
                                    C20 = Left(S, 70)
                                    l70 = Len(C20)
                                    For K1 As Integer = l70 To 1 Step -1
                                        C30 = Mid(C20, K1, 1)
                                        If C30 = "," Or C30 = "]" Then
                                            Exit For
                                        End If
                                        L1 = Val(L1) - 1
                                    Next
                                    C20 = Left(S, L1)
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & C20
                                    S = Strings.Right(S, l80 - L1)
                                    l80 = S.Trim.Length
                                Loop
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = "     " & S
                            Else
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = "     " & S
                            End If
                        Else
                            ' With no best suppliers, " []" is appended to the row added last,
                            ' which is the product line or, when IncludeAdd2 is set, the empty
                            ' spacer row.
                            dtRow(0) = dtRow(0) & " []"
                        End If
                        ' Master suppliers follow as a second bracketed, indented list, wrapped in
                        ' the same way on "," or "]".
                        If BSlr <> "" Then
                            BSlr = "[" & BSlr & "]"
                            If BSlr.Trim.Length > 70 Then
                                l80 = BSlr.Trim.Length
                                Do Until BSlr.Length <= 70
                                    L1 = 70
                                    C20 = Left(BSlr, 70)
                                    l70 = C20.Length
                                    For K1 As Integer = l70 To 1 Step -1
                                        C30 = Mid(C20, K1, 1)
                                        If C30 = "," Or C30 = "]" Then
                                            Exit For
                                        End If
                                        L1 = Val(L1) - 1
                                    Next
                                    C20 = Left(BSlr, L1)
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & C20
                                    BSlr = Strings.Right(BSlr, l80 - L1)
                                    l80 = BSlr.Trim.Length
                                Loop
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = "     " & BSlr
                            Else
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = "     " & BSlr
                            End If
                        Else
                            dtRow(0) = dtRow(0) & " []"
                        End If
                        ' Layout 4 ends each product with an empty row, which separates products
                        ' in the printed list.
                        dtRow = dtMain.NewRow
                        dtMain.Rows.Add(dtRow)
                    Else
                        ' Layout 3 writes the same product line, optional spacer, best-supplier
                        ' rows and master-supplier rows as layout 4, but without the closing empty
                        ' row.
                        If Val(NoOfItm) = 3 Then
                            If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                            If IncludeAdd1 = 1 Then
                                If Val(UsedSalesDayRange) = 3 Then
                                    S1 = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ")"
                                Else
                                    S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")"
                                End If
                            Else
                                If Val(UsedSalesDayRange) = 3 Then
                                    S1 = RPNm & " (" & Val(ReqQty) & ")"
                                Else
                                    S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")"
                                End If
                            End If
                            ' Remarks are appended and the line is wrapped on space or "]" exactly
                            ' as in layout 4.
                            If Val(IncludeAdd3) = 1 Then
                                S1 = S1 & " [" & ChkOrdGRemrks & "]"
                                If S1.Trim.Length > 70 Then
                                    l80 = S1.Trim.Length
                                    Do Until S1.Length <= 70
                                        L1 = 70
                                        C20 = Left(S1, 70)
                                        l70 = C20.Length
                                        For K1 As Integer = l70 To 1 Step -1
                                            C30 = Mid(C20, K1, 1)
                                            If C30 = " " Or C30 = "]" Then
                                                Exit For
                                            End If
                                            L1 = Val(L1) - 1
                                        Next
                                        C20 = Left(S1, L1)
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = C20
                                        S1 = Strings.Right(S1, l80 - L1)
                                        l80 = S1.Trim.Length
                                    Loop
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = S1
                                Else
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = S1
                                End If
                            Else
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                                dtRow(0) = S1
                                dtRow(0) = ChkOrdGRemrks
                            End If
                            If Val(IncludeAdd2) > 0 Then
                                dtRow = dtMain.NewRow
                                dtMain.Rows.Add(dtRow)
                            End If
                            ' The best-supplier list is bracketed and indented as in layout 4,
                            ' with the same break characters for wrapping.
                            If S <> "" Then
                                S = "[" & S & "]"
                                If S.Trim.Length > 70 Then
                                    l80 = S.Trim.Length
                                    Do Until S.Length <= 70
                                        L1 = 70
                                        C20 = Left(S, 70)
                                        For K1 As Integer = l70 To 1 Step -1
                                            C30 = Mid(C20, K1, 1)
                                            If C30 = "," Or C30 = "]" Then
                                                Exit For
                                            End If
                                            L1 = Val(L1) - 1
                                        Next
                                        C20 = Left(S, L1)
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = "     " & C20
                                        S = Strings.Right(S, l80 - L1)
                                        l80 = S.Trim.Length
                                    Loop
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & S
                                Else
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & S
                                End If
                            Else
                                dtRow(0) = dtRow(0) & " []"
                            End If
                            If BSlr <> "" Then
                                BSlr = "[" & BSlr & "]"
                                If BSlr.Trim.Length > 70 Then
                                    l80 = BSlr.Trim.Length
                                    Do Until BSlr.Length <= 70
                                        L1 = 70
                                        C20 = Left(BSlr, 70)
                                        l70 = C20.Length
                                        For K1 As Integer = l70 To 1 Step -1
                                            C30 = Mid(C20, K1, 1)
                                            If C30 = "," Or C30 = "]" Then
                                                Exit For
                                            End If
                                            L1 = Val(L1) - 1
                                        Next
                                        C20 = Left(BSlr, L1)
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = "     " & C20
                                        BSlr = Strings.Right(BSlr, l80 - L1)
                                        l80 = BSlr.Trim.Length
                                    Loop
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & BSlr
                                Else
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & BSlr
                                End If
                            Else
                                dtRow(0) = dtRow(0) & " []"
                            End If
                        Else
                            ' Layout 2 writes the product line and then one combined "[best]
                            ' [master]" text, wrapped at 70 characters on "," or "]". Empty lists
                            ' still appear as "[]", for example "[A,B] []".
                            If Val(NoOfItm) = 2 Then
                                If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                                If IncludeAdd1 = 1 Then
                                    If Val(UsedSalesDayRange) = 3 Then
                                        S1 = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ")"
                                    Else
                                        S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")"
                                    End If
                                Else
                                    If Val(UsedSalesDayRange) = 3 Then
                                        S1 = RPNm & " (" & Val(ReqQty) & ")"
                                    Else
                                        S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")"
                                    End If
                                End If
                                If Val(IncludeAdd3) = 1 Then
                                    S1 = S1 & " [" & ChkOrdGRemrks & "]"
                                    If S1.Trim.Length > 70 Then
                                        l80 = S1.Trim.Length
                                        Do Until Len(S1) <= 70
                                            L1 = 70
                                            C20 = Left(S1, 70)
                                            l70 = C20.Length
                                            For K1 As Integer = l70 To 1 Step -1
                                                C30 = Mid(C20, K1, 1)
                                                If C30 = " " Or C30 = "]" Then
                                                    Exit For
                                                End If
                                                L1 = Val(L1) - 1
                                            Next
                                            C20 = Left(S1, L1)
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = C20
                                            S1 = Strings.Right(S1, l80 - L1)
                                            l80 = S1.Trim.Length
                                        Loop
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = S1
                                    Else
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = S1
                                    End If
                                Else
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = S1
                                    dtRow(0) = ChkOrdGRemrks
                                End If
                                If Val(IncludeAdd2) > 0 Then
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                End If
                                MSub = "[" & S & "] [" & BSlr & "]"
                                If MSub.Trim.Length > 70 Then
                                    l80 = MSub.Trim.Length
                                    Do Until MSub.Length <= 70
                                        L1 = 70
                                        C20 = Left(MSub, 70)
                                        l70 = C20.Length
                                        For K1 As Integer = l70 To 1 Step -1
                                            C30 = Mid(C20, K1, 1)
                                            If C30 = "," Or C30 = "]" Then
                                                Exit For
                                            End If
                                            L1 = Val(L1) - 1
                                        Next
                                        C20 = Left(MSub, L1)
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = "     " & C20
                                        MSub = Strings.Right(MSub, l80 - L1)
                                        l80 = MSub.Trim.Length
                                    Loop
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & MSub
                                Else
                                    dtRow = dtMain.NewRow
                                    dtMain.Rows.Add(dtRow)
                                    dtRow(0) = "     " & MSub
                                End If
                            Else
                                ' Any other NoOfItm uses the one-line layout: the product, its
                                ' need, optional stock and remarks, and both supplier lists in one
                                ' text. Under company grouping the line leaves out the company;
                                ' otherwise it includes it in brackets.
                                If Val(UsedSalesDayRange) = 3 Then
                                    If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                                    If Val(IncludeAdd3) = 1 Then
                                        If IncludeAdd1 = 1 Then
                                            S1 = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ") [" & ChkOrdGRemrks & "] [" & S & "] [" & BSlr & "]"
                                        Else
                                            S1 = RPNm & " (" & Val(ReqQty) & ") [" & ChkOrdGRemrks & "] [" & S & "] [" & BSlr & "]"
                                        End If
                                    Else
                                        If IncludeAdd1 = 1 Then
                                            S1 = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ") [" & S & "] [" & BSlr & "]"
                                        Else
                                            S1 = RPNm & " (" & Val(ReqQty) & ") [" & S & "] [" & BSlr & "]"
                                        End If
                                    End If
                                    ' A line of 80 characters or less is written as one row, with
                                    ' the remarks also in the REMARKS column. Longer lines fall
                                    ' back to the layout 2 shape: a product line, wrapped with
                                    ' remarks when IncludeAdd3 is set, then a wrapped "[best]
                                    ' [master]" row.
                                    If S1.Trim.Length > 80 Then
                                        ' RPNmCap rebuilds only the product, need and optional
                                        ' stock part, so the supplier lists can move to a row of
                                        ' their own.
                                        If IncludeAdd1 = 1 Then
                                            RPNmCap = RPNm & " (" & Val(ReqQty) & ") (" & Val(CurQty) & ")"
                                        Else
                                            RPNmCap = RPNm & " (" & Val(ReqQty) & ")"
                                        End If
                                        If Val(IncludeAdd3) = 1 Then
                                            S1 = RPNmCap & " [" & ChkOrdGRemrks & "]"
                                            If S1.Trim.Length > 70 Then
                                                l80 = S1.Trim.Length
                                                Do Until S1.Length <= 70
                                                    L1 = 70
                                                    C20 = Left(S1, 70)
                                                    l70 = C20.Length
                                                    For K1 As Integer = l70 To 1 Step -1
                                                        C30 = Mid(C20, K1, 1)
                                                        If C30 = " " Or C30 = "]" Then
                                                            Exit For
                                                        End If
                                                        L1 = Val(L1) - 1
                                                    Next
                                                    C20 = Left(S1, L1)
                                                    dtRow = dtMain.NewRow
                                                    dtMain.Rows.Add(dtRow)
                                                    dtRow(0) = C20
                                                    S1 = Strings.Right(S1, l80 - L1)
                                                    l80 = S1.Trim.Length
                                                Loop
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = S1
                                            Else
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = S1
                                            End If
                                        Else
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = RPNmCap
                                            dtRow(0) = ChkOrdGRemrks
                                        End If
                                        MSub = "[" & S & "] [" & BSlr & "]"
                                        If MSub.Trim.Length > 70 Then
                                            l80 = MSub.Trim.Length
                                            Do Until MSub.Length <= 70
                                                L1 = 70
                                                C20 = Left(MSub, 70)
                                                l70 = C20.Length
                                                For K1 As Integer = l70 To 1 Step -1
                                                    C30 = Mid(C20, K1, 1)
                                                    If C30 = "," Or C30 = "]" Then
                                                        Exit For
                                                    End If
                                                    L1 = Val(L1) - 1
                                                Next
                                                C20 = Left(MSub, L1)
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = "     " & C20
                                                MSub = Strings.Right(MSub, l80 - L1)
                                                l80 = MSub.Trim.Length
                                            Loop
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = "     " & MSub
                                        Else
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = MSub
                                        End If
                                    Else
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = S1
                                        ' dtRow(1) puts the OrderGenTemp remarks in the REMARKS
                                        ' column beside the one-line entry.
                                        dtRow(1) = ChkOrdGRemrks
                                    End If
                                    ' In the one-line layout IncludeAdd2 adds its empty row after
                                    ' the whole entry, since there are no separate supplier rows
                                    ' to separate.
                                    If Val(IncludeAdd2) > 0 Then
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                    End If
                                Else
                                    ' Without company grouping the company name sits in brackets
                                    ' after the product name, as in the other layouts; otherwise
                                    ' this branch mirrors the one above.
                                    If JK_ReSetProgressbar("Purchase Order Report", "Preparing...", 0, 0, "", True) = True Then con.Close() : Exit Sub
                                    If Val(IncludeAdd3) = 1 Then
                                        If IncludeAdd1 = 1 Then
                                            S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")" & " [" & ChkOrdGRemrks & "]" & " [" & S & "]" & " [" & BSlr & "]"
                                        Else
                                            S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " [" & ChkOrdGRemrks & "]" & " [" & S & "]" & " [" & BSlr & "]"
                                        End If
                                    Else
                                        If IncludeAdd1 = 1 Then
                                            S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")" & " [" & S & "]" & " [" & BSlr & "]"
                                        Else
                                            S1 = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " [" & S & "]" & " [" & BSlr & "]"
                                        End If
                                    End If
                                    If S1.Trim.Length > 80 Then
                                        If IncludeAdd1 = 1 Then
                                            RPNmCap = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")" & " (" & Val(CurQty) & ")"
                                        Else
                                            RPNmCap = RPNm & " [" & dtPurOD.Rows(K).Item("Company") & "]" & " (" & Val(ReqQty) & ")"
                                        End If
                                        If Val(IncludeAdd3) = 1 Then
                                            S1 = RPNmCap & " [" & ChkOrdGRemrks & "]"
                                            If S1.Trim.Length > 70 Then
                                                l80 = S1.Trim.Length
                                                Do Until S1.Length <= 70
                                                    L1 = 70
                                                    C20 = Left(S1, 70)
                                                    l70 = C20.Length
                                                    For K1 As Integer = l70 To 1 Step -1
                                                        C30 = Mid(C20, K1, 1)
                                                        If C30 = " " Or C30 = "]" Then
                                                            Exit For
                                                        End If
                                                        L1 = Val(L1) - 1
                                                    Next
                                                    C20 = Left(S1, L1)
                                                    dtRow = dtMain.NewRow
                                                    dtMain.Rows.Add(dtRow)
                                                    dtRow(0) = C20
                                                    S1 = Strings.Right(S1, l80 - L1)
                                                    l80 = S1.Trim.Length
                                                Loop
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = S1
                                            Else
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = S1
                                            End If
                                        Else
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = RPNmCap
                                            ' The short product text goes in the first column and
                                            ' the OrderGenTemp remarks in the second, as in the
                                            ' one-line case.
                                            dtRow(1) = ChkOrdGRemrks
                                        End If
                                        MSub = "[" & S & "] [" & BSlr & "]"
                                        l80 = MSub.Trim.Length
                                        If MSub.Trim.Length > 70 Then
                                            l80 = MSub.Trim.Length
                                            Do Until MSub.Length <= 70
                                                L1 = 70
                                                C20 = Left(MSub, 70)
                                                l70 = C20.Length
                                                For K1 As Integer = l70 To 1 Step -1
                                                    C30 = Mid(C20, K1, 1)
                                                    If C30 = "," Or C30 = "]" Then
                                                        Exit For
                                                    End If
                                                    L1 = Val(L1) - 1
                                                Next
                                                C20 = Left(MSub, L1)
                                                dtRow = dtMain.NewRow
                                                dtMain.Rows.Add(dtRow)
                                                dtRow(0) = "     " & C20
                                                MSub = Strings.Right(MSub, l80 - L1)
                                                l80 = MSub.Trim.Length
                                            Loop
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = "     " & MSub
                                        Else
                                            dtRow = dtMain.NewRow
                                            dtMain.Rows.Add(dtRow)
                                            dtRow(0) = "     " & MSub
                                        End If
                                    Else
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                        dtRow(0) = S1
                                        dtRow(1) = ChkOrdGRemrks
                                    End If
                                    If Val(IncludeAdd2) > 0 Then
                                        dtRow = dtMain.NewRow
                                        dtMain.Rows.Add(dtRow)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Itm2 counts the products written since the last group heading; a value above
                    ' zero makes the next heading get a spacer row first.
                    Itm2 = Itm2 + 1
                Next K
            End If
        End If
        ' On the normal path the progress bar is closed and the connection released once every
        ' product row has been written.
        JK_CloseProgressbar()
        con.Close()
        ' When remarks are included, a final empty row is added after the last product.
        If Val(IncludeAdd3) = 1 Then
            dtRow = dtMain.NewRow
            dtMain.Rows.Add(dtRow)
        End If
        ' The form is shown again through the second reference, which is then dropped; myform
        ' itself still refers to the form.
        myFormSrn.Show()
        myFormSrn = Nothing
    End Sub

End Class
