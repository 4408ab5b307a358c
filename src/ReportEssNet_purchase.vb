' Builds a purchase margin comparison grid. For each purchase or transfer-in line in a date range
' it shows the line's net amount and its margin against MRP, then lists up to two other suppliers
' who bought the same product at the same MRP, with what the same quantity would have cost from
' them. The method first fills a shared selection form with invoice types, individual invoices and
' parties, and turns the ticks into SQL filters. It then runs one detail query and one rate query
' on a single connection. It walks the detail rows, which must arrive sorted by party, date and
' bill number, and adds bill, party and grand total rows as the groups change. Styling markers
' collected during the walk are applied to the bound grid once the table is attached.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    ''' <summary>
    ''' P_Dt1 and P_Dt2 are pasted into '#...#' date literals and also parsed with CDate to widen
    ''' the rate window, so both must be date strings that the database engine and CDate read the
    ''' same way. dtMain is passed ByVal, so the New DataTable assigned inside does not reach the
    ''' caller. The result is only visible through myform.dg. myform is late-bound and must expose
    ''' lblGSTR, dg, text and show.
    ''' </summary>
    Public Sub ar_SupplierProductWisePurchase(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' With Resume Next, any failing statement is skipped and execution carries on with
        ' whatever state is left. A failed query, a missing grid row or a bad conversion therefore
        ' shows up as blank cells or missing rows rather than an exception. Code added here should
        ' check its own results.
        On Error Resume Next
        Dim wTitle, wBlank, wIntg
        ' This connection is used for the selection form's lists and for both report queries. Each
        ' early Exit Sub closes it first, and the final cleanup closes it after both fills.
        Dim cn As New OleDb.OleDbConnection
        cn.ConnectionString = constring
        cn.Open()

        ' dtAC receives the detail lines, one row per bill line. dtDRILL receives the rate rows
        ' that the per-line supplier lookup searches with DataTable.Select.
        Dim dtAC As New DataTable
        Dim dbCMD As New OleDb.OleDbDataAdapter
        Dim dtDRILL As New DataTable
        Dim xDR As DataRow
        Dim dbCmd2 As New OleDb.OleDbDataAdapter

        Dim sqlInvoice, sqlParty, invCols, invWidths, invAlign, wSno, wType, tinList, purList, partyList, sqlTinInv, partyCols, partyWidths, partyAlign As String
        Dim invType As Integer
        Dim sqlPurInv As String = ""
        Dim optList As String = ""
        Dim optTitle As String = ""
        Dim optWidth As String = ""
        Dim optAlign As String = ""
        Dim sqlEmptyPur As String
        Dim wPrevSno As String = ""
        Dim otherList, wProdNo, wSplCode, otherParty, sqlPurDet, sqlTinDet, sqlEmptyMargin, sqlPurMargin, sqlTinMargin, wFromDt, wToDt, sqlMain, sqlRates, wParty, wPrevParty As String
        Dim selMode, billItems, billCount, partyCount, colNo As Integer
        ' Totals come in three levels: bill, party and grand. Each level has its own net and
        ' margin pair, plus pairs numbered 1 to 3 for the comparison groups starting at columns
        ' 12, 15 and 18. Bill and party sets are reset at group breaks, while the grand set only
        ' accumulates.
        Dim marginPer, otherMarginPer, billNet, billMargin, billNet1, billMargin1, billNet2, billMargin2, billNet3, billMargin3, partyNet, partyMargin, partyNet1, partyMargin1, partyNet2, partyMargin2, partyNet3, partyMargin3, grandNet, mrpAmt, marginAmt, grandMargin, oMrp, oNetRate, oMrpAmt, oNetAmt, oMarginAmt, oMargin, grandNet1, grandNet2, grandNet3, grandMargin1, grandMargin2, grandMargin3 As Double
        Dim wFont As Font
        ' Each barray entry is a "row:column:flag" string. It is added right after its row is
        ' appended, so dtMain.Rows.Count - 1 is that row's final index. The styling loop at the
        ' end reads these entries back.
        Dim barray As New ArrayList
        Dim frmRef As Object = myform

        ' These are the option rows for the form's first grid. The code further down reads that
        ' grid's first two rows as the purchase tick and the transfer-in tick, in that order.
        optList = "|SL|PURCHASE,TRANSFERIN"
        optTitle = "SELECT INVOICE TYPE"
        optWidth = "2000"
        optAlign = "1"
        ' Each invoice row carries a literal 'PUR' or 'TIN' tag, which the tick loop reads back to
        ' decide which list a ticked serial belongs to. Lsno is the numeric value of the serial,
        ' so "10" sorts after "9" instead of before it.
        sqlPurInv = "Select 'PUR',Purchase.Sno,Purchase.Invno, FORMAT(PURCHASE.SDATE,'dd/MM/yyyy') as PurchaseDate, VAL(purchase.sno) as Lsno   From Purchase Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        sqlTinInv = "Select 'TIN',Transferin.Sno,Transferin.Invno , FORMAT(transferin.SDATE,'dd/MM/yyyy') as PurchaseDate, VAL(transferin.sno) as Lsno  From Transferin Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        ' UNION merges the two invoice lists and sorts them numerically, then by the text serial.
        ' Because the type tag differs, a purchase and a transfer-in with the same serial both
        ' stay in the list.
        sqlInvoice = sqlPurInv & " UNION " & sqlTinInv & " Order BY lsno, sno"
        invCols = "TYPE,SNO,INVNO,SDATE"
        invWidths = "60,70,100,100"
        invAlign = "1,1,1,1"
        ' This query gives distinct names of parties with a purchase or a transfer-in in the
        ' range. The UNION keeps a single row for a party that appears in both.
        sqlParty = "Select Distinct Party.Pname As Party From Purchase INNER JOIN Party On Purchase.Pcode = Party.Pcode Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# UNION Select Distinct Party.Pname As Party From Transferin INNER JOIN Party On Transferin.Pcode = Party.Pcode Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        partyCols = "PARTY"
        partyWidths = "200"
        partyAlign = "1"
        wTitle = "Invoice Type Selection"
        ' The three queries and their column specs go to the shared selection form. Its choices
        ' are then read through mdlCommon.SK_FrmCusparty: DataGridView1 for invoice types,
        ' DataGridView2 for invoices and DataGridView3 for parties. In each grid the tick is in
        ' cell 0.
        JK_ModCusparty.JK_LoadCusparty(optList, 1, optTitle, optWidth, optAlign, 1, cn, 0, "", "", sqlInvoice, 0, invCols, invWidths, CStr(wBlank), 1, cn, sqlParty, 0, partyCols, partyWidths, partyAlign, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", CStr(wTitle))
        ' When the form reports JK_Close, the method returns without building or showing anything.
        If mdlCommon.SK_FrmCusparty.JK_Close Then
            cn.Close()
            Exit Sub
        End If
        ' Columns 0 to 11 are fixed here, and every later write addresses them by index. Changing
        ' their order would shift amounts, totals and style markers. Supplier comparison columns
        ' are appended from index 12 as lines need them.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("SNO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MRP", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("FREE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P.RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NET RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NET AMT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MARGIN %", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MARGIN AMT", GetType(String)))
        ' An empty type grid leaves nothing to read, so the report stops here.
        If mdlCommon.SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            cn.Close()
            Exit Sub
        End If
        ' invType comes from the first two type rows. Only the first ticked gives 1, purchases
        ' only. Only the second ticked gives 2, transfer-ins only. Both ticked, or neither, gives
        ' 3, both sources.
        If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                invType = 3
            Else
                invType = 1
            End If
        Else
            If mdlCommon.SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                invType = 2
            Else
                invType = 3
            End If
        End If
        purList = ""
        tinList = ""
        Dim rowNo, colIdx As Integer
        Dim dgTemp As DataGridView
        Dim selIdx As Integer
        ' This loop builds quoted IN lists from the ticked invoices: cell 1 holds the type tag and
        ' cell 2 the serial, and single quotes are doubled for the SQL literal. For example,
        ' ticked PUR rows with serials 12 and 15 give "'12','15'". Ticked rows whose tag is
        ' neither PUR nor TIN are ignored.
        For selIdx = 0 To mdlCommon.SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(0).Value = True Then
                wType = mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(1).Value
                If wType = "PUR" Then
                    If purList = "" Then
                        purList = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(2).Value & "", "'", "''") & "'"
                    Else
                        purList = purList & ",'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(2).Value & "", "'", "''") & "'"
                    End If
                Else
                    If wType = "TIN" Then
                        If tinList = "" Then
                            tinList = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(2).Value & "", "'", "''") & "'"
                        Else
                            tinList = tinList & ",'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView2.Rows(selIdx).Cells(2).Value & "", "'", "''") & "'"
                        End If
                    End If
                End If
            End If
        Next
        partyList = ""
        ' The ticked party names are collected the same way from cell 1 of the party grid. They
        ' are later matched against Party.Pname, not against a party code.
        For partyIdx As Integer = 0 To mdlCommon.SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If mdlCommon.SK_FrmCusparty.DataGridView3.Rows(partyIdx).Cells(0).Value = True Then
                If partyList = "" Then
                    partyList = "'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView3.Rows(partyIdx).Cells(1).Value & "", "'", "''") & "'"
                Else
                    partyList = partyList & ",'" & Replace(mdlCommon.SK_FrmCusparty.DataGridView3.Rows(partyIdx).Cells(1).Value & "", "'", "''") & "'"
                End If
            End If
        Next
        ' The heading dates come from JK_ModCommonForAll.cdt1 and cdt2, formatted dd/MM/yy. The
        ' form is shown before any report query runs, and the progress bar is opened against it
        ' next.
        myform.lblGSTR.text = "Purchase Margin Comparison From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")
        myform.text = "Purchase Margin Comparison"
        myform.show()
        JK_Modprogress.JK_ShowProgressbar("Supplier Wise Margin Report", "Preparing...", myform, 0, 0, "")
        ' If JK_ReSetProgressbar returns True, the only thing that happens is closing the
        ' connection. No query runs and the grid is not bound.
        If JK_Modprogress.JK_ReSetProgressbar("Supplier Wise Margin Report", "Preparing...", 0, 0, "", -1) Then
            cn.Close()
        Else
            ' Ticked invoices take priority: the detail queries then filter on the ticked
            ' numbers, still within the date range, and selMode 5 ignores the type boxes.
            ' Otherwise ticked parties filter by name, and with neither ticked all bills in
            ' the range are listed.
            If purList.Trim() <> "" Or tinList.Trim() <> "" Then
                ' This query has the same column list and aliases as the detail queries, so it can
                ' stand on one side of a UNION. It adds only lines whose party code evaluates to
                ' 0. Its Sno takes the purchase.type value as the prefix instead of a fixed tag.
                sqlEmptyPur = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0) "
                ' The detail aliases Party, Sno, Sdate, Prodno, SplCode, Product, Packing, MRP,
                ' Qty, Free, Prate and netrate are read by name in the loop, so every unioned
                ' query must keep them. The 'PUR-' prefix keeps a purchase and a transfer-in with
                ' the same serial apart in the bill-break check. Packing reads like "10 X 15" from
                ' pack1 and pack2. The inner joins drop lines without a matching party or product.
                sqlPurDet = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sno In (" & purList & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
                ' This is the transfer-in twin of the purchase detail query, with a 'TIN-' prefix.
                ' It is limited to the ticked transfer-in serials inside the same date range.
                sqlTinDet = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Transferin.Sno In (" & tinList & ") And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
                ' The rate window runs from one month before the start to one month after the end,
                ' so a one-month report compares against about three months of rates. Dates are
                ' formatted MM/dd/yyyy for the '#' literal.
                wFromDt = Format(CDate(P_Dt1).AddMonths(-1), "MM/dd/yyyy")
                wToDt = Format(CDate(P_Dt2).AddMonths(1), "MM/dd/yyyy")
                sqlEmptyMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
                ' Every purchase line in the widened window is a candidate rate, whatever was
                ' ticked. Margin is MRP minus net rate per unit. The supplier lookup reads Pno1,
                ' Pcode, Party, MRP and Netrate by name.
                sqlPurMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                sqlTinMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                ' selMode 5 marks that invoices were ticked. The detail query is then chosen by
                ' which serial lists are non-empty rather than by invType.
                selMode = 5
            Else
                If partyList.Trim() <> "" Then
                    sqlEmptyPur = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0) "
                    ' In party mode both detail queries keep the date range and add a Party.Pname
                    ' IN filter. The rate queries are the same as in invoice mode.
                    sqlPurDet = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Party.Pname In (" & partyList & ") And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
                    sqlTinDet = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Party.Pname In (" & partyList & ") And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
                    wFromDt = Format(CDate(P_Dt1).AddMonths(-1), "MM/dd/yyyy")
                    wToDt = Format(CDate(P_Dt2).AddMonths(1), "MM/dd/yyyy")
                    sqlEmptyMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
                    sqlPurMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                    sqlTinMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                    selMode = 0
                Else
                    ' With nothing ticked, the detail queries cover every bill in the date range.
                    ' The rate queries are unchanged.
                    sqlEmptyPur = "SELECT Party.Pname As Party,purchase.type + '-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0) "
                    sqlPurDet = "SELECT Party.Pname As Party,'PUR-' + purchase.sno As Sno, purchase.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, purchasedetail.mrp As MRP, purchasedetail.qtybilled As Qty, purchasedetail.qtyfree As Free, purchasedetail.purchaserate As Prate, purchasedetail.netrate As netrate FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Purchase.Pcode is not null And Purchasedetail.Pno1 is not null"
                    sqlTinDet = "SELECT Party.Pname As Party,'TIN-' + Transferin.sno As Sno, Transferin.sdate As Sdate, product.pno1 As Prodno,Party.Pcode As SplCode, product.pname As Product, Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing, Transferindetail.mrp As MRP, Transferindetail.qtybilled As Qty, Transferindetail.qtyfree As Free, Transferindetail.Purchaserate As Prate, Transferindetail.netrate As netrate FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Transferin.Pcode is not null And Transferindetail.Pno1 is not null"
                    wFromDt = Format(CDate(P_Dt1).AddMonths(-1), "MM/dd/yyyy")
                    wToDt = Format(CDate(P_Dt2).AddMonths(1), "MM/dd/yyyy")
                    sqlEmptyMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where val(Purchase.Pcode) = (0)"
                    sqlPurMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, purchasedetail.mrp As MRP, purchasedetail.netrate As Netrate,(purchasedetail.mrp -purchasedetail.netrate) As Margin FROM ((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1 Where Purchase.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                    sqlTinMargin = "SELECT party.pname As Party,Party.Pcode As Pcode, product.pname As Product,Product.Pno1 As Pno1, Transferindetail.mrp As MRP, Transferindetail.netrate As Netrate,(Transferindetail.mrp -Transferindetail.netrate) As Margin FROM ((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1 Where Transferin.Sdate Between #" & wFromDt & "# And #" & wToDt & "#"
                    selMode = 0
                End If
            End If
            sqlMain = ""
            sqlRates = ""
            ' Ticked purchases alone pair the placeholder with the purchase lines, and ticked
            ' transfer-ins alone pair it with the transfer-in lines. Both lists together union the
            ' two real detail queries. The rate query is the same in each branch: the placeholder
            ' with the widened purchase lines, highest margin first. Its order does not matter
            ' much, because each lookup re-sorts by net rate.
            If selMode = 5 Then
                If purList.Trim() <> "" And tinList.Trim() = "" Then
                    sqlMain = sqlEmptyPur & " UNION " & sqlPurDet & " Order By Party,Sdate,Sno"
                    sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                Else
                    If purList.Trim() = "" And tinList.Trim() <> "" Then
                        sqlMain = sqlEmptyPur & " UNION " & sqlTinDet & " Order By Party,Sdate,Sno"
                        sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                    Else
                        If purList.Trim() <> "" And tinList.Trim() <> "" Then
                            sqlMain = sqlPurDet & " UNION " & sqlTinDet & " Order By Party,Sdate,Sno"
                            sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                        End If
                    End If
                End If
            Else
                ' invType 1 selects purchase lines, 2 transfer-in lines and 3 both. Ordering by
                ' Party, Sdate and Sno is what the loop's break logic depends on. Without it, one
                ' party or one bill could be split into several groups with repeated headers and
                ' totals.
                If invType = 1 Then
                    sqlMain = sqlEmptyPur & " UNION " & sqlPurDet & " Order By Party,Sdate,Sno"
                    sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                Else
                    If invType = 2 Then
                        sqlMain = sqlEmptyPur & " UNION " & sqlTinDet & " Order By Party,Sdate,Sno"
                        sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                    Else
                        If invType = 3 Then
                            sqlMain = sqlPurDet & " UNION " & sqlTinDet & " Order By Party,Sdate,Sno"
                            sqlRates = sqlEmptyMargin & " UNION " & sqlPurMargin & " Order By Margin DESC"
                        End If
                    End If
                End If
            End If
            ' If sqlMain is still empty or the query fails, Fill raises an error that Resume Next
            ' skips. dtAC then stays empty and the grid shows only the blank padding rows.
            dbCmd2.SelectCommand = New OleDb.OleDbCommand(sqlMain, cn)
            dbCmd2.Fill(dtAC)
            dbCMD.SelectCommand = New OleDb.OleDbCommand(sqlRates, cn)
            dbCMD.Fill(dtDRILL)
            ' A blank first row sits at index 0. Every barray row index and every grid row index
            ' counts it.
            xDR = dtMain.NewRow()
            dtMain.Rows.Add(xDR)
            Dim rowIdx As Integer
            Dim ratesRows() As DataRow
            Dim otherRow As DataRow
            If dtAC.Rows.Count > 0 Then
                For rowIdx = 0 To dtAC.Rows.Count - 1
                    ' A change of party name closes the previous party's open bill and party
                    ' totals, adds a spacer and writes the new party header. All of this is
                    ' decided before the current line is placed.
                    wParty = dtAC.Rows(rowIdx)("Party")
                    If wParty <> wPrevParty Then
                        ' The previous party's last bill gets a BILL TOTAL only if it had more
                        ' than one line, because a one-line bill already shows its amounts.
                        ' Columns 0, 9 and 11 are written and each is marked bold.
                        If billItems > 1 Then
                            xDR = dtMain.NewRow()
                            dtMain.Rows.Add(xDR)
                            xDR(0) = "BILL TOTAL"
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:B")
                            xDR(9) = Format(Val(billNet), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:B")
                            xDR(11) = Format(Val(billMargin), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:B")
                            ' Comparison totals are written only when positive, so comparison
                            ' slots that no supplier filled stay blank. Columns 13/14, 16/17 and
                            ' 19/20 hold the net and margin amounts of groups one to three.
                            If Val(billNet1) > 0 Then
                                xDR(13) = Format(Val(billNet1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:B")
                            End If
                            If Val(billMargin1) > 0 Then
                                xDR(14) = Format(Val(billMargin1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:B")
                            End If
                            If Val(billNet2) > 0 Then
                                xDR(16) = Format(Val(billNet2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:B")
                            End If
                            If Val(billMargin2) > 0 Then
                                xDR(17) = Format(Val(billMargin2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:B")
                            End If
                            If Val(billNet3) > 0 Then
                                xDR(19) = Format(Val(billNet3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:B")
                            End If
                            If Val(billMargin3) > 0 Then
                                xDR(20) = Format(Val(billMargin3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:B")
                            End If
                        End If
                        ' A party TOTAL row is added only when the party had more than one bill.
                        ' It uses the same column layout and the same positive-only rule as the
                        ' bill total.
                        If billCount > 1 Then
                            xDR = dtMain.NewRow()
                            dtMain.Rows.Add(xDR)
                            xDR(0) = "TOTAL"
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:B")
                            xDR(9) = Format(Val(partyNet), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:B")
                            xDR(11) = Format(Val(partyMargin), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:B")
                            If Val(partyNet1) > 0 Then
                                xDR(13) = Format(Val(partyNet1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:B")
                            End If
                            If Val(partyMargin1) > 0 Then
                                xDR(14) = Format(Val(partyMargin1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:B")
                            End If
                            If Val(partyNet2) > 0 Then
                                xDR(16) = Format(Val(partyNet2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:B")
                            End If
                            If Val(partyMargin2) > 0 Then
                                xDR(17) = Format(Val(partyMargin2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:B")
                            End If
                            If Val(partyNet3) > 0 Then
                                xDR(19) = Format(Val(partyNet3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:B")
                            End If
                            If Val(partyMargin3) > 0 Then
                                xDR(20) = Format(Val(partyMargin3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:B")
                            End If
                        End If
                        ' billCount still holds the previous party's bill count here. It is zero
                        ' before the first party, so no spacer row precedes the first header.
                        If billCount > 0 Then
                            xDR = dtMain.NewRow()
                            dtMain.Rows.Add(xDR)
                        End If
                        ' The party header row puts the name in column 0 and marks it with a
                        ' yellow background.
                        xDR = dtMain.NewRow()
                        dtMain.Rows.Add(xDR)
                        xDR(0) = dtAC.Rows(rowIdx)("Party")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:Y")
                        ' Resetting wPrevSno forces the bill check below to open a new bill.
                        ' Resetting billItems stops that check from writing the just-written bill
                        ' total a second time.
                        wSno = ""
                        wPrevSno = ""
                        billCount = 0
                        partyNet = 0
                        partyMargin = 0
                        ' partyCount only grows. The closing code uses it to decide whether a
                        ' grand total row is worth adding.
                        partyCount = partyCount + 1
                        partyMargin1 = 0
                        partyMargin2 = 0
                        partyMargin3 = 0
                        partyNet1 = 0
                        partyNet2 = 0
                        partyNet3 = 0
                        billItems = 0
                        billNet = 0
                        billMargin = 0
                        billMargin1 = 0
                        billMargin2 = 0
                        billMargin3 = 0
                        billNet1 = 0
                        billNet2 = 0
                        billNet3 = 0
                    End If
                    ' wPrevParty is updated before the bill check, so the next row compares
                    ' against this line's party.
                    wPrevParty = dtAC.Rows(rowIdx)("Party")
                    wSno = dtAC.Rows(rowIdx)("Sno")
                    ' Sno carries the type prefix, so 'PUR-12' and 'TIN-12' count as different
                    ' bills. A new bill first closes the previous bill's total under the same
                    ' more-than-one-line rule used at party breaks.
                    If wSno <> wPrevSno Then
                        If billItems > 1 Then
                            xDR = dtMain.NewRow()
                            dtMain.Rows.Add(xDR)
                            xDR(0) = "BILL TOTAL"
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:B")
                            xDR(9) = Format(Val(billNet), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:B")
                            xDR(11) = Format(Val(billMargin), "########0.00")
                            barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:B")
                            If Val(billNet1) > 0 Then
                                xDR(13) = Format(Val(billNet1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:B")
                            End If
                            If Val(billMargin1) > 0 Then
                                xDR(14) = Format(Val(billMargin1), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:B")
                            End If
                            If Val(billNet2) > 0 Then
                                xDR(16) = Format(Val(billNet2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:B")
                            End If
                            If Val(billMargin2) > 0 Then
                                xDR(17) = Format(Val(billMargin2), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:B")
                            End If
                            If Val(billNet3) > 0 Then
                                xDR(19) = Format(Val(billNet3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:B")
                            End If
                            If Val(billMargin3) > 0 Then
                                xDR(20) = Format(Val(billMargin3), "########0.00")
                                barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:B")
                            End If
                        End If
                        ' The first line of a bill shares its row with the bill number in column 0
                        ' and the date in column 1. Later lines of the same bill get a fresh row
                        ' with those two cells empty.
                        xDR = dtMain.NewRow()
                        dtMain.Rows.Add(xDR)
                        xDR(0) = dtAC.Rows(rowIdx)("Sno")
                        xDR(1) = Format(dtAC.Rows(rowIdx)("Sdate"), "dd/MM/yy")
                        billCount = billCount + 1
                        billItems = 0
                        billNet = 0
                        billMargin = 0
                        billMargin1 = 0
                        billMargin2 = 0
                        billMargin3 = 0
                        billNet1 = 0
                        billNet2 = 0
                        billNet3 = 0
                    Else
                        ' A continuation line of the current bill gets its own row. Columns 0 and
                        ' 1 stay empty and the bill counters carry on.
                        xDR = dtMain.NewRow()
                        dtMain.Rows.Add(xDR)
                    End If
                    wPrevSno = dtAC.Rows(rowIdx)("Sno")
                    ' MRP and rates show two to four decimals, and quantities one to four. Every
                    ' cell is stored as text, so all later arithmetic re-parses it with Val.
                    xDR(2) = dtAC.Rows(rowIdx)("Product")
                    xDR(3) = dtAC.Rows(rowIdx)("Packing")
                    xDR(4) = Format(dtAC.Rows(rowIdx)("MRP"), "########0.00##")
                    xDR(5) = Format(dtAC.Rows(rowIdx)("Qty"), "########0.0###")
                    xDR(6) = Format(dtAC.Rows(rowIdx)("Free"), "########0.0###")
                    xDR(7) = Format(dtAC.Rows(rowIdx)("Prate"), "########0.00##")
                    xDR(8) = Format(dtAC.Rows(rowIdx)("Netrate"), "########0.00##")
                    ' The net amount is billed quantity times net rate; the free quantity is not
                    ' charged. For example, qty 10 at net 8.25 gives "82.50". That rounded text is
                    ' what goes into the bill, party and grand sums.
                    xDR(9) = Val(xDR(5)) * Val(xDR(8))
                    xDR(9) = Format(Val(xDR(9)), "########0.00")
                    billNet = Val(billNet) + Val(xDR(9))
                    partyNet = Val(partyNet) + Val(xDR(9))
                    grandNet = Val(grandNet) + Val(xDR(9))
                    ' The MRP value is quantity times MRP rounded to two decimals, and the margin
                    ' is that minus the net amount. For example, qty 10 at MRP 10 gives 100.00,
                    ' margin 17.50 and 17.50%. The percentage stays 0 unless both the margin and
                    ' the MRP value are positive, so a loss shows its amount with 0.00%.
                    mrpAmt = Val(xDR(5)) * Val(xDR(4))
                    mrpAmt = CDbl(Format(Val(mrpAmt), "########0.00"))
                    marginAmt = Val(mrpAmt) - Val(xDR(9))
                    marginPer = 0
                    If Val(marginAmt) > 0 Then
                        If Val(mrpAmt) > 0 Then
                            marginPer = Val(marginAmt) / Val(mrpAmt) * 100
                        End If
                    End If
                    xDR(10) = Format(Val(marginPer), "########0.00")
                    xDR(11) = Format(Val(marginAmt), "########0.00")
                    ' Margin totals add the formatted cell value, so totals are sums of
                    ' already-rounded line margins.
                    billMargin = Val(billMargin) + Val(xDR(11))
                    partyMargin = Val(partyMargin) + Val(xDR(11))
                    grandMargin = Val(grandMargin) + Val(xDR(11))
                    wProdNo = dtAC.Rows(rowIdx)("Prodno")
                    wSplCode = dtAC.Rows(rowIdx)("Splcode")
                    ' Comparison groups start at column 12. Each accepted supplier fills three
                    ' cells, a label, a net amount and a margin amount, and moves colNo on by
                    ' three.
                    colNo = 12
                    otherList = ""
                    ' Candidates are rate rows for the same product from a different party code,
                    ' sorted cheapest net rate first. Because of that sort, the first row kept for
                    ' each supplier is their lowest rate.
                    ratesRows = dtDRILL.Select("Pno1 = '" & wProdNo & "' And Pcode <> '" & wSplCode & "'", "NETRATE ASC")
                    If ratesRows.Length > 0 Then
                        For Each otherRow In ratesRows
                            otherParty = otherRow("Party")
                            ' A candidate counts only if the party name differs from the current
                            ' supplier and its MRP equals this line's MRP numerically. The two
                            ' margins are then measured against the same selling price.
                            If otherParty <> wParty And Convert.ToDouble(dtAC.Rows(rowIdx)("Mrp")) = Convert.ToDouble(otherRow("Mrp")) Then
                                ' Wrapping both strings in commas makes the InStr check match
                                ' whole names in otherList. Each supplier therefore appears once
                                ' per line, with its cheapest qualifying rate.
                                If InStr("," & otherList & ",", "," & otherParty & ",") = 0 Then
                                    If otherList = "" Then
                                        otherList = otherParty
                                    Else
                                        otherList = otherList & "," & otherParty
                                    End If
                                    ' The supplier's rates are applied to this line's billed
                                    ' quantity. For example, MRP 10, other net 7.80 and qty 10
                                    ' give a net of 78.00, a margin amount of 22.00, a unit margin
                                    ' of 2.20 and 22.00%.
                                    oMrp = CDbl(Format(Convert.ToDouble(otherRow("Mrp")), "########0.00##"))
                                    oNetRate = CDbl(Format(Convert.ToDouble(otherRow("Netrate")), "########0.00##"))
                                    oMrpAmt = Val(oMrp) * Val(xDR(5))
                                    oNetAmt = Val(oNetRate) * Val(xDR(5))
                                    oMarginAmt = Val(oMrpAmt) - Val(oNetAmt)
                                    oMargin = Val(oMrp) - Val(oNetRate)
                                    otherMarginPer = 0
                                    If Val(oMargin) > 0 Then
                                        If Val(oMrp) > 0 Then
                                            otherMarginPer = Val(oMargin) / Val(oMrp) * 100
                                        End If
                                    End If
                                    ' Columns are added to the whole table only when a line first
                                    ' needs them, so earlier rows simply have empty cells there.
                                    ' Each column gets a unique name ending in a three-character
                                    ' suffix, which the header loop at the end removes.
                                    If dtMain.Columns.Count < Val(colNo + 1) Then
                                        dtMain.Columns.Add("", GetType(String))
                                        If colNo = 12 Then
                                            dtMain.Columns(12).ColumnName = "SUPPLIER1_[MRP-NET-MARGIN %]_12"
                                        End If
                                        If colNo = 15 Then
                                            dtMain.Columns(15).ColumnName = "SUPPLIER2_[MRP-NET-MARGIN%]_15"
                                        End If
                                        If colNo = 18 Then
                                            dtMain.Columns(18).ColumnName = "SUPPLIER3_[MRP-NET-MARGIN%]_18"
                                        End If
                                    End If
                                    ' The label reads name[MRP-net-margin%]. For the example above
                                    ' it is name[10-7.8-22.00], since CStr drops trailing zeros.
                                    xDR(colNo) = otherParty & "[" & CStr(oMrp) & "-" & CStr(oNetRate) & "-" & Format(Val(otherMarginPer), "########0.00") & "]"
                                    colNo = colNo + 1
                                    If dtMain.Columns.Count < Val(colNo + 1) Then
                                        dtMain.Columns.Add("", GetType(String))
                                        If colNo = 13 Then
                                            dtMain.Columns(13).ColumnName = "NET_AMT_13"
                                        End If
                                        If colNo = 16 Then
                                            dtMain.Columns(16).ColumnName = "NET_AMT_16"
                                        End If
                                        If colNo = 19 Then
                                            dtMain.Columns(19).ColumnName = "NET_AMT_19"
                                        End If
                                    End If
                                    ' The net amount goes in the group's second column. Its column
                                    ' index, 13, 16 or 19, decides which numbered bill, party and
                                    ' grand sums receive it.
                                    xDR(colNo) = Format(Val(oNetAmt), "########0.00")
                                    If colNo = 13 Then
                                        billNet1 = Val(billNet1) + Val(xDR(colNo))
                                        partyNet1 = Val(partyNet1) + Val(xDR(colNo))
                                        grandNet1 = Val(grandNet1) + Val(xDR(colNo))
                                    End If
                                    If colNo = 16 Then
                                        billNet2 = Val(billNet2) + Val(xDR(colNo))
                                        partyNet2 = Val(partyNet2) + Val(xDR(colNo))
                                        grandNet2 = Val(grandNet2) + Val(xDR(colNo))
                                    End If
                                    If colNo = 19 Then
                                        billNet3 = Val(billNet3) + Val(xDR(colNo))
                                        partyNet3 = Val(partyNet3) + Val(xDR(colNo))
                                        grandNet3 = Val(grandNet3) + Val(xDR(colNo))
                                    End If
                                    colNo = colNo + 1
                                    If dtMain.Columns.Count < Val(colNo + 1) Then
                                        dtMain.Columns.Add("", GetType(String))
                                        If colNo = 14 Then
                                            dtMain.Columns(14).ColumnName = "MARGIN_AMT_14"
                                        End If
                                        If colNo = 17 Then
                                            dtMain.Columns(17).ColumnName = "MARGIN_AMT_17"
                                        End If
                                        If colNo = 20 Then
                                            dtMain.Columns(20).ColumnName = "MARGIN_AMT_20"
                                        End If
                                    End If
                                    ' The margin amount goes in the group's third column. Its
                                    ' column index, 14, 17 or 20, decides which numbered margin
                                    ' sums receive it.
                                    xDR(colNo) = Format(Val(oMarginAmt), "########0.00")
                                    If colNo = 14 Then
                                        billMargin1 = Val(billMargin1) + Val(xDR(colNo))
                                        partyMargin1 = Val(partyMargin1) + Val(xDR(colNo))
                                        grandMargin1 = Val(grandMargin1) + Val(xDR(colNo))
                                    End If
                                    If colNo = 17 Then
                                        billMargin2 = Val(billMargin2) + Val(xDR(colNo))
                                        partyMargin2 = Val(partyMargin2) + Val(xDR(colNo))
                                        grandMargin2 = Val(grandMargin2) + Val(xDR(colNo))
                                    End If
                                    If colNo = 20 Then
                                        billMargin3 = Val(billMargin3) + Val(xDR(colNo))
                                        partyMargin3 = Val(partyMargin3) + Val(xDR(colNo))
                                        grandMargin3 = Val(grandMargin3) + Val(xDR(colNo))
                                    End If
                                    ' The loop stops once colNo reaches 18. That is after the
                                    ' second accepted supplier, so at most two groups, columns
                                    ' 12-14 and 15-17, are filled for any line.
                                    colNo = colNo + 1
                                    If colNo = 18 Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' billItems counts the lines of the current bill, and a BILL TOTAL row appears
                    ' only when it exceeds one.
                    billItems = billItems + 1
                    wIntg = wIntg + 1
                Next
                ' The loop only adds totals when the next row changes group. The last bill and
                ' last party are therefore closed here, under the same rules as inside the loop.
                If billItems > 1 Then
                    xDR = dtMain.NewRow()
                    dtMain.Rows.Add(xDR)
                    xDR(0) = "BILL TOTAL"
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:B")
                    xDR(9) = Format(Val(billNet), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:B")
                    xDR(11) = Format(Val(billMargin), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:B")
                    If Val(billNet1) > 0 Then
                        xDR(13) = Format(Val(billNet1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:B")
                    End If
                    If Val(billMargin1) > 0 Then
                        xDR(14) = Format(Val(billMargin1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:B")
                    End If
                    If Val(billNet2) > 0 Then
                        xDR(16) = Format(Val(billNet2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:B")
                    End If
                    If Val(billMargin2) > 0 Then
                        xDR(17) = Format(Val(billMargin2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:B")
                    End If
                    If Val(billNet3) > 0 Then
                        xDR(19) = Format(Val(billNet3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:B")
                    End If
                    If Val(billMargin3) > 0 Then
                        xDR(20) = Format(Val(billMargin3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:B")
                    End If
                End If
                If billCount > 1 Then
                    xDR = dtMain.NewRow()
                    dtMain.Rows.Add(xDR)
                    xDR(0) = "TOTAL"
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:B")
                    xDR(9) = Format(Val(partyNet), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:B")
                    xDR(11) = Format(Val(partyMargin), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:B")
                    If Val(partyNet1) > 0 Then
                        xDR(13) = Format(Val(partyNet1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:B")
                    End If
                    If Val(partyMargin1) > 0 Then
                        xDR(14) = Format(Val(partyMargin1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:B")
                    End If
                    If Val(partyNet2) > 0 Then
                        xDR(16) = Format(Val(partyNet2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:B")
                    End If
                    If Val(partyMargin2) > 0 Then
                        xDR(17) = Format(Val(partyMargin2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:B")
                    End If
                    If Val(partyNet3) > 0 Then
                        xDR(19) = Format(Val(partyNet3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:B")
                    End If
                    If Val(partyMargin3) > 0 Then
                        xDR(20) = Format(Val(partyMargin3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:B")
                    End If
                End If
                ' With more than one party, a spacer row and a G TOTAL row follow. The G TOTAL
                ' row's label and amounts are marked yellow rather than bold.
                If partyCount > 1 Then
                    xDR = dtMain.NewRow()
                    dtMain.Rows.Add(xDR)
                    xDR = dtMain.NewRow()
                    dtMain.Rows.Add(xDR)
                    xDR(0) = "G TOTAL : "
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":0:Y")
                    xDR(9) = Format(Val(grandNet), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":9:Y")
                    xDR(11) = Format(Val(grandMargin), "########0.00")
                    barray.Add((dtMain.Rows.Count - 1).ToString() & ":11:Y")
                    If Val(grandNet1) > 0 Then
                        xDR(13) = Format(Val(grandNet1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":13:Y")
                    End If
                    If Val(grandMargin1) > 0 Then
                        xDR(14) = Format(Val(grandMargin1), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":14:Y")
                    End If
                    If Val(grandNet2) > 0 Then
                        xDR(16) = Format(Val(grandNet2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":16:Y")
                    End If
                    If Val(grandMargin2) > 0 Then
                        xDR(17) = Format(Val(grandMargin2), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":17:Y")
                    End If
                    If Val(grandNet3) > 0 Then
                        xDR(19) = Format(Val(grandNet3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":19:Y")
                    End If
                    If Val(grandMargin3) > 0 Then
                        xDR(20) = Format(Val(grandMargin3), "########0.00")
                        barray.Add((dtMain.Rows.Count - 1).ToString() & ":20:Y")
                    End If
                End If
            End If
            ' A blank last row pads the table after all totals.
            xDR = dtMain.NewRow()
            dtMain.Rows.Add(xDR)
            ' The earlier binding is cleared before the new table is attached, so the grid builds
            ' its columns from this table.
            myform.dg.DataSource = Nothing
            myform.dg.DataSource = dtMain
            ' Columns 12 to 14 are sized only when comparison columns exist. A group's three
            ' columns are added together in the same pass, so more than twelve columns means index
            ' 14 exists too.
            myform.dg.Columns(0).Width = 200
            myform.dg.Columns(1).Width = 100
            myform.dg.Columns(2).Width = 200
            myform.dg.Columns(3).Width = 100
            myform.dg.Columns(4).Width = 100
            myform.dg.Columns(5).Width = 100
            myform.dg.Columns(6).Width = 100
            myform.dg.Columns(7).Width = 100
            myform.dg.Columns(8).Width = 100
            myform.dg.Columns(9).Width = 100
            myform.dg.Columns(10).Width = 100
            myform.dg.Columns(11).Width = 100
            If myform.dg.columns.count > 12 Then
                myform.dg.Columns(12).Width = 280
                myform.dg.Columns(13).Width = 100
                myform.dg.Columns(14).Width = 100
            End If
            ' Text columns 0 to 3 are left-aligned. Numeric columns 4 to 11 and their headers are
            ' right-aligned.
            myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim styleIdx As Integer
            Dim parts() As String
            ' Markers are applied by row index. This relies on grid row i being table row i, which
            ' holds only while the grid is not sorted or filtered. The flags recorded in this
            ' method are B for bold and Y for a yellow background.
            For styleIdx = 0 To barray.Count - 1
                parts = barray(styleIdx).ToString().Split(":"c)
                rowNo = CInt(Val(parts(0)))
                colIdx = CInt(Val(parts(1)))
                If parts(2) = "BY" Then
                    wFont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(rowNo).Cells(colIdx).Style.font = wFont
                    myform.dg.Rows(rowNo).Cells(colIdx).Style.backcolor = Color.Yellow
                Else
                    If parts(2) = "B" Then
                        wFont = New Font("Tahoma", 8, FontStyle.Bold)
                        myform.dg.Rows(rowNo).Cells(colIdx).Style.font = wFont
                    Else
                        If parts(2) = "Y" Then
                            myform.dg.Rows(rowNo).Cells(colIdx).Style.backcolor = Color.Yellow
                        Else
                            If parts(2) = "I" Then
                                wFont = New Font("Tahoma", 8, FontStyle.Italic)
                                myform.dg.Rows(rowNo).Cells(colIdx).Style.font = wFont
                            End If
                        End If
                    End If
                End If
            Next
            dgTemp = New DataGridView
            ' Comparison headers swap underscores for spaces and cut the last three characters.
            ' For example, "NET_AMT_13" becomes "NET AMT". The cut length can use the raw name's
            ' length because each replacement swaps one character for one.
            For colHead As Integer = 12 To myform.dg.Columns.Count - 1
                myform.dg.Columns(colHead).HeaderText = myform.dg.Columns(colHead).Name.Replace("_", " ").Substring(0, myform.dg.Columns(colHead).Name.Length - 3)
            Next
            ' Cleanup releases both query tables, closes the connection, closes the shared
            ' selection form and then closes the progress bar.
            dtAC.Dispose()
            dtDRILL.Dispose()
            cn.Close()
            mdlCommon.SK_FrmCusparty.Close()
            frmRef = Nothing
            JK_Modprogress.JK_CloseProgressbar()
        End If
    End Sub

End Class
