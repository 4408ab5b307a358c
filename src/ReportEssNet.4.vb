Imports EssPmsClassLibrary.clsReportSource
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports PmsCommonModule.mdlCommon
Partial Public Class ReportEssNet


    ''' <summary>
    ''' Fills myform.dg with a product-by-product stock ledger. Twenty-three selects, one per kind
    ''' of stock movement, run in four UNION ALL batches. The results are merged and sorted by
    ''' product, date, inward-before-outward and serial. One walk over them then writes a running
    ''' BALANCE on each line, inserts a header row per product and a Total row after each product
    ''' with two or more lines, and adds a closing GTotal row. P_TPROD1, P_TPROD2 and BATCH_NO are
    ''' pasted into IN (...) lists exactly as given.
    ''' </summary>
    Public Sub StockLedgerProduct(ByVal myform As Object, ByVal constring As String, ByVal p_Dt1 As String, ByVal p_Dt2 As String, ByRef cdt1 As Date, ByVal cdt2 As Date, ByRef P_TPROD1 As Object, ByVal P_TPROD2 As String, ByVal BATCH_NO As Object, ByVal compselec As Object, ByVal showop_In_tot As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' From here on every run-time error is skipped and execution resumes at the next
        ' statement. A query that fails leaves its table without rows, a failed cast leaves its
        ' target unchanged, and a missing member on the late-bound myform is ignored. Nothing is
        ' reported to the caller, so a grid with fewer rows than expected is the only visible sign
        ' that a step failed.
        On Error Resume Next
        Dim I, J As Object
        Dim batchstrfrmtprno As Object
        Dim obj_clsPmsErrorLog As New clsPmsErrorLog
        ' pmsOpenConnection is handed only the new, empty n_cn, so the caller's connection string
        ' has to be placed in the shared pmsConnectionString first; keep this assignment ahead of
        ' the open call.
        pmsConnectionString = constring
        Dim n_cn As New OleDb.OleDbConnection
        Call pmsOpenConnection(n_cn)
        ' Automatic column sizing is turned off so that the fixed widths assigned after binding
        ' are not recalculated by the grid.
        myform.dg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Dim GTotal As Double = 0
        ' vcntr is the shared counter for every pass over the per-column total arrays and over the
        ' dt_KMP_OPNG matches.
        Dim vcntr As Integer = 0
        ' optotal holds per-product sums of columns 4 to 14 (IN QTY through AMT) in slots 0 to 10
        ' and is cleared after each Total row. optotal2 sums the same columns over every detail
        ' line for the GTotal row. Only slots 0 to 7, the quantity columns 4 to 11, are ever
        ' written back to the grid.
        Dim optotal(11) As Double
        Dim optotal2(11) As Double
        ' prodchk is raised on the first line of each product and lowered once that line has been
        ' added into optotal, one step later. lastprodchk records that the walk reached the final
        ' detail line.
        Dim prodchk As Boolean = False
        Dim lastprodchk As Boolean = False
        Dim da_Main As New OleDbDataAdapter
        ' dt_Main takes the first UNION batch and absorbs the other three. After sorting and row
        ' insertion it is the table bound to the grid.
        Dim dt_Main As New DataTable
        ' dt_MainChk first receives the second UNION batch. Later it is reused as an untouched
        ' sorted copy of the detail lines, used to count a product's lines.
        Dim dt_MainChk As New DataTable
        ' dt_KMP_OPNG, dt_outward and Dt_Totstock are filled by MR_ReturnOpeningStock and
        ' afterwards only searched by pno1 for opening figures.
        Dim dt_KMP_OPNG As New DataTable
        Dim dt_outward As New DataTable
        Dim dt_openingstock As New DataTable
        Dim dt_prodlist As New DataTable
        Dim dt_opngstock1 As New DataTable
        Dim Dt_Totstock As New DataTable
        Dim dt_opngstock11 As New DataTable
        ' Dt_Totstock1 receives the fourth UNION batch; despite the name it holds ledger lines,
        ' not stock totals.
        Dim Dt_Totstock1 As New DataTable
        Dim dt_comp As New DataTable
        Dim dt_NodeSetup As New DataTable
        Dim Dt_PNO1 As New DataTable
        ' dt1 receives the third UNION batch; dt2 is used only for the parameter2 scan.
        Dim dt1 As New DataTable
        Dim dt2 As New DataTable
        ' With letterformat 0 the grid is visible; any other value hides it, but it is still
        ' filled and formatted below.
        If letterformat = 0 Then
            myform.dg.Show()
        Else
            myform.dg.Hide()
        End If
        ' The title is built from cdt1 and cdt2 in dd/MM/yy, while every query filters on the
        ' p_Dt1 and p_Dt2 strings. The caller has to pass the same range both ways for the title
        ' to describe the rows shown.
        myform.lblGSTR.Text = "Stock Ledger Stock Report From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
        myform.Text = "STOCK LEDGER PRODUCT"
        ' myform is typed Object, so dg, lblGSTR, Text and show are all late-bound. A form lacking
        ' any of them does not stop the method, since the failing statement is simply skipped.
        myform.show()
        Dim fldcon1, flidcon2 As String
        fldcon1 = ""
        flidcon2 = ""
        ' Reads the words used to prefix processing document numbers. filedvalue2 of the
        ' ConvInReportWord row becomes fldcon1, used by the processing-in select. filedvalue2 of
        ' the ConvOutReportWord row becomes flidcon2, used by the processing-out select. Both are
        ' spliced into the SQL inside single quotes.
        Dim sql_strpcnt As String = "SELECT fieldname1, fieldvalue1, filedvalue2 FROM parameter2 WHERE fieldname1 in('ConvInReportWord','ConvOutReportWord')"
        dt_NodeSetup = Nothing
        dt_NodeSetup = New DataTable
        da_Main.SelectCommand = New OleDbCommand(sql_strpcnt, n_cn)
        da_Main.Fill(dt_NodeSetup)
        If dt_NodeSetup.Rows.Count > 0 Then
            ' Each matching row overwrites its variable, so if a name occurs more than once the
            ' last row returned wins.
            For I = 0 To dt_NodeSetup.Rows.Count - 1
                If dt_NodeSetup.Rows(I).Item("fieldname1").ToString = "ConvInReportWord" Then
                    ' A DBNull value cannot be converted to String; the failed assignment is
                    ' skipped and fldcon1 stays empty, so the default below applies.
                    fldcon1 = dt_NodeSetup.Rows(I).Item("filedvalue2")
                End If
                If dt_NodeSetup.Rows(I).Item("fieldname1").ToString = "ConvOutReportWord" Then
                    flidcon2 = dt_NodeSetup.Rows(I).Item("filedvalue2")
                End If
            Next
        End If
        ' The defaults end in a space because the word is joined straight onto
        ' STR(processingname), which itself puts a leading blank before a positive number. With no
        ' setting, processing 7 shows in INV NO as 'ConIn ' followed by ' 7'.
        If fldcon1 = "" Then
            fldcon1 = "ConIn "
        End If
        If flidcon2 = "" Then
            flidcon2 = "ConOut "
        End If
        If Not IsNothing(dt_NodeSetup) Then
            dt_NodeSetup.Dispose()
        End If
        Dim dtr As DataRow
        Dim drOut, drKmp, dr, drProd As DataRow()
        Dim restrictins(3) As String
        restrictins(2) = "PROCESSING"
        Dim processtables As New DataTable
        processtables = n_cn.GetSchema("Tables", restrictins)
        If processtables.Rows.Count = 0 Then
            J = False
        Else
            J = True
        End If
        Dim recount As Integer = 0
        Dim batchstrfrmt As String

        sql_strpcnt = "select * from parameter"
        dt_prodlist = Nothing
        dt_prodlist = New DataTable
        da_Main = Nothing
        da_Main = New OleDbDataAdapter
        da_Main.SelectCommand = New OleDbCommand(sql_strpcnt, n_cn)
        da_Main.Fill(dt_prodlist)
        If dt_prodlist.Rows.Count > 0 Then
            If dt_prodlist.Rows(0).Item("multidiscount") = True Then
                sql_strpcnt = "select * from parameter2 ORDER BY fieldname1"
                dt2 = Nothing
                dt2 = New DataTable
                da_Main = Nothing
                da_Main = New OleDbDataAdapter
                da_Main.SelectCommand = New OleDbCommand(sql_strpcnt, n_cn)
                da_Main.Fill(dt2)
                For I = 0 To dt2.Rows.Count - 1
                    If UCase(dt2.Rows(I).Item("fieldname1")) = "BATCHTOPRINTMDISC" And dt2.Rows(I).Item("FIELDVALUE1") = 1 Then
                        recount = 1
                        If Not IsDBNull(dt_prodlist.Rows(0).Item("BATCHTOPRINT")) Then
                            batchstrfrmt = dt_prodlist.Rows(0).Item("BATCHTOPRINT")
                        Else
                            batchstrfrmt = "BATCH TO PRINT"
                        End If
                        Exit For
                    End If
                Next
                If Not IsNothing(dt2) Then
                    dt2.Dispose()
                End If
            End If
        End If
        Dim tprodcnt As Integer = 0
        Dim tprodpicc As Integer = 0
        tprodcnt += 1
        tprodpicc += 1

        Dim ptestcnt As Integer = 0
        Dim strprodtobtch, strprodtobtch2, strprodtobtch3 As String
        ' BATCH_NO goes into IN (...) unchanged, so it must already be a valid SQL list such as
        ' 'B1','B2' with its own quotes. An empty value drops the batch condition from every
        ' select. Being an Object, it is compared with the empty string through late binding, and
        ' it is also passed on to MR_ReturnOpeningStock below.
        If BATCH_NO <> "" Then
            strprodtobtch = " AND BATCHNO IN (" & BATCH_NO & ") "
            ' The two processing selects get filters that name processingindetail or
            ' processingoutdetail explicitly; each of them joins its detail table to PROCESSING,
            ' product and a company party.
            strprodtobtch2 = " AND processingindetail.BATCHNO IN (" & BATCH_NO & ") "
            strprodtobtch3 = " AND processingoutdetail.BATCHNO IN (" & BATCH_NO & ") "
            ' batchstrfrmtprno carries the same text as strprodtobtch and is the filter the
            ' twenty-one non-processing selects splice in.
            batchstrfrmtprno = " AND BATCHNO IN (" & BATCH_NO & ") "
        Else
            strprodtobtch = ""
            strprodtobtch3 = ""
            strprodtobtch2 = ""
            batchstrfrmtprno = ""
        End If
        ' Opens the progress display on the grid. JK_ReSetProgressbar is polled three times below;
        ' whenever it returns True, the method closes the progress display and the connection and
        ' leaves before touching the grid's data.
        JK_ShowProgressbar("Stock Ledger", "Preparing...", myform.dg, 0, 0, "")
        ' strshowop stays empty, so appending it to the selects of the no-party branch leaves them
        ' unchanged.
        Dim strshowop As String = ""
        ptestcnt = 1
        Dim obprodno As Int64 = 0
        ' MR_ReturnOpeningStock is called for product 0 with cdt1 and BATCH_NO and must fill
        ' dt_outward, dt_KMP_OPNG and Dt_Totstock. Dt_Totstock.temp2 starts each product's running
        ' balance. dt_outward.Temp2 plus signed dt_KMP_OPNG.temp2 gives the opening printed on the
        ' product's header. If those tables come back empty, every opening is 0. The returned
        ' value lands in total but is replaced at the first detail line whenever that line's pno1
        ' is nonzero.
        Dim total As Double = MR_ReturnOpeningStock(obprodno, cdt1, constring, dt_outward, dt_KMP_OPNG, Dt_Totstock, "", BATCH_NO)
        ' The eleven inward selects (ttype '1') put quantities in IN QTY, IN FREE, IN RPL and IN
        ' TOTAL with zeros in the OUT columns. Processing-out lines count as inward here and take
        ' flidcon2 as their INV NO prefix.
        Dim strPurchase, strCredit, strTransferIn, strSurplus, strChallan, strSaleReturn, strToutReturn, strReplaceIn, strRelease, strPackReturn, strProcessOut As String
        ' The twelve outward selects (ttype '2') mirror that, and processing-in lines count as
        ' outward with fldcon1 as prefix. All twenty-three selects must keep the same twenty-four
        ' columns in the same order. UNION ALL pairs them by position, the walk reads IN TOTAL and
        ' OUT TOTAL as Item(7) and Item(11) and the sums as Item(4) to Item(14), and the grid
        ' headers are assigned by index.
        Dim strSale, strSample, strTransferOut, strDebit, strBreakage, strShortage, strPack, strHold, strPurReturn, strTinReturn, strReplaceOut, strProcessIn As String
        ' An empty P_TPROD2 builds every select without a party condition. Otherwise the
        ' twenty-one non-processing selects add PCODE IN (P_TPROD2): on party.PCODE for most, but
        ' on the document's own PCODE for pack return, breakage, shortage and hold. A party.PCODE
        ' condition drops lines whose left-joined party is missing, while a document PCODE
        ' condition can keep them with an empty PARTY NAME. Likewise, product.pno1 IN (P_TPROD1)
        ' in every select makes the product left join behave as an inner one. The two processing
        ' selects have no party join and are never filtered by party.
        If P_TPROD2 = "" Then
            'purchase
            strPurchase = "select purchase.sdate as [DATEE],('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO) as [NOY],party.pname as [PARTY NAME],purchasedetail.batchno as BATCHNAME,val(sum(purchasedetail.qtybilled)) as [IN QTY],val(sum(purchasedetail.qtyfree)) as [IN FREE],val(sum(purchasedetail.qtyrepl)) as [IN RPL],val(sum(purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((purchasedetail.purchaserate + purchasedetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(purchasedetail.qtybilled*(purchasedetail.purchaserate+purchasedetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,purchasedetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'1' as ttype " _
                & " from  ( (((purchasedetail inner join purchase on purchasedetail.sno = purchase.sno)left join party on party.pcode=purchase.pcode)left join product on product.pno1=purchasedetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where purchase.sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by purchase.sdate,('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO),party.pname ,purchasedetail.batchno, (purchasedetail.purchaserate+ purchasedetail.excise),purchase.remarks,purchasedetail.godownname,PRODDETAIL,product.pname,compp.pname ,Product.pno1,purchase.autoinc  "

            'credit
            strCredit = "Select credit.creditdate As [DATEE],('CDT-'+ credit.creditno) as [NOY],party.pname as [PARTY NAME],creditdetail.batchno as BATCHNAME,val(sum(creditdetail.quantity)) as [IN QTY],val(sum(creditdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(creditdetail.quantity+creditdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((creditdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(creditdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,creditdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(credit.csno is null,0,credit.csno)) as csno,'1' as ttype " _
                & " from  ( (((creditdetail inner join credit on creditdetail.creditno = credit.creditno)left join party on party.pcode=credit.pcode)left join product on product.pno1=creditdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where credit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & "  and (creditdetail.status='F' ) " & strshowop _
                & "    group by credit.creditdate ,('CDT-'+ credit.creditno) ,party.pname ,creditdetail.batchno , creditdetail.rate1 ,credit.remarks ,creditdetail.godownname ,product.pname ,compp.pname ,Product.pno1,credit.csno  "

            'transferin
            strTransferIn = "select transferin.sdate as [DATEE],('TIN-'+ transferin.sno+'/'+transferin.INVNO) as [NOY],party.pname as [PARTY NAME],transferindetail.batchno as BATCHNAME,val(sum(transferindetail.qtybilled)) as [IN QTY],val(sum(transferindetail.qtyfree)) as [IN FREE],val(sum(transferindetail.qtyrepl)) as [IN RPL],val(sum(transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((transferindetail.purchaserate + transferindetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(transferindetail.qtybilled*(transferindetail.purchaserate+transferindetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,transferindetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'1' as ttype " _
                & " from  ( (((transferindetail inner join transferin on transferindetail.sno = transferin.sno)left join party on party.pcode=transferin.pcode)left join product on product.pno1=transferindetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by transferin.sdate,('TIN-'+ transferin.sno+'/'+transferin.INVNO) ,party.pname ,transferindetail.batchno , (transferindetail.purchaserate + transferindetail.excise) ,transferin.remarks ,transferindetail.godownname ,PRODDETAIL,product.pname,compp.pname ,Product.pno1,transferin.autoinc   "

            'surplus
            strSurplus = "select SURPLUS.invdate as [DATEE],'SURPLUS-' + STR(SURPLUS.invno) as [NOY],party.pname as [PARTY NAME],SURPLUSdetail.batchno as BATCHNAME,val(sum(SURPLUSdetail.quantity)) as [IN QTY],val(sum(SURPLUSdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((SURPLUSdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SURPLUSdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,surplusdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype " _
                & " from  ( (((SURPLUSdetail inner join SURPLUS on SURPLUSdetail.invno = SURPLUS.invno)left join party on party.pcode=SURPLUS.pcode)left join product on product.pno1=SURPLUSdetail.pno1)left join party as compp on product.company=compp.pcode  )" _
                & "  Where SURPLUS.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by SURPLUS.invdate ,('SURPLUS-' + STR(SURPLUS.invno)) ,party.pname ,SURPLUSdetail.batchno , (SURPLUSdetail.rate) ,SURPLUS.remarks ,surplusdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'challan
            strChallan = "select CHALLAN.INVDATE as [DATEE],'CH-' + STR(CHALLAN.SNO) as [NOY],party.pname as [PARTY NAME],CHALLANdetail.batchno as BATCHNAME,val(sum(CHALLANdetail.qtybilled)) as [IN QTY],val(sum(CHALLANdetail.qtyfree)) as [IN FREE],val(sum(challandetail.qtyrepl)) as [IN RPL],val(sum((CHALLANdetail.qtybilled+CHALLANdetail.qtyfree+challandetail.qtyrepl)-challandetail.convqty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((challandetail.actualrate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(CHALLANdetail.total),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,challandetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(CHALLAN.autoinc is null,0,CHALLAN.autoinc)) as csno,'1' as ttype " _
                & " from  ( (((CHALLANdetail inner join CHALLAN on CHALLANdetail.SNO = CHALLAN.SNO)left join party on party.pcode=CHALLAN.pcode)left join product on product.pno1=CHALLANdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and convert=false  " & strshowop _
                & "    group by CHALLAN.INVDATE ,('CH-' + STR(CHALLAN.SNO)) ,party.pname ,CHALLANdetail.batchno  , challandetail.actualrate  ,CHALLAN.remarks  ,challandetail.godownname  ,product.pname  ,compp.pname ,Product.pno1,CHALLAN.autoinc   "

            'sale return
            strSaleReturn = "select SALE.INVDATE as [DATEE],'SALE R-' + SALE.INVNO as [NOY],party.pname as [PARTY NAME],salesreturndetail.batchno as BATCHNAME,val(sum(salesreturndetail.quantity)) as [IN QTY],val(sum(salesreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((salesreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(salesreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,salesreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1 ,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'1' as ttype" _
                & " from  ( (((salesreturndetail inner join SALE on salesreturndetail.creditno = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=salesreturndetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select sale.invno from sale  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (salesreturndetail.status='F' )) " & strshowop _
                & "    group by SALE.INVDATE ,('SALE R-' + SALE.INVNO) ,party.pname ,salesreturndetail.batchno , salesreturndetail.rate1  ,SALE.remarks  ,salesreturndetail.godownname   ,product.pname  ,compp.pname ,Product.pno1,SALE.csno  "

            'transferout return
            strToutReturn = "select Transferout.INVDATE as [DATEE],'TOUT R-' + STR(TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],toutreturndetail.batchno as BATCHNAME,val(sum(toutreturndetail.quantity)) as [IN QTY],val(sum(toutreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((toutreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(toutreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TOUTreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(Transferout.csno is null,0,Transferout.csno)) as csno,'1' as ttype " _
                & " from  ( (((toutreturndetail inner join TRANSFEROUT on toutreturndetail.creditno = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=toutreturndetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select TRANSFEROUT.invno from TRANSFEROUT where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (toutreturndetail.status='F' )) " & strshowop _
                & "    group by Transferout.INVDATE ,('TOUT R-' + STR(TRANSFEROUT.INVNO)) ,party.pname ,toutreturndetail.batchno , toutreturndetail.rate1  ,TRANSFEROUT.remarks  ,TOUTreturndetail.godownname  ,product.pname ,compp.pname ,Product.pno1,Transferout.csno  "

            'replacein
            strReplaceIn = "select  REPLACEIN.creditdate as [DATEE],'REPL IN-' + STR(REPLACEIN.creditno) as [NOY],party.pname as [PARTY NAME],REPLACEINdetail.batchno as BATCHNAME,val(sum(REPLACEINdetail.quantity)) as [IN QTY],val(sum(REPLACEINdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((REPLACEINdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEINdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceindetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype " _
                & " from  ( (((REPLACEINdetail inner join REPLACEIN on REPLACEINdetail.creditno = REPLACEIN.CREDITNO)left join party on party.pcode=REPLACEIN.pcode)left join product on product.pno1=REPLACEINdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & "  and (REPLACEINdetail.status='F' ) " & strshowop _
                & "    group by REPLACEIN.creditdate ,('REPL IN-' + STR(REPLACEIN.creditno)) ,party.pname ,REPLACEINdetail.batchno, REPLACEINdetail.rate1 ,REPLACEIN.remarks,replaceindetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'release
            strRelease = "select  RELEASE.INVDATE as [DATEE],'REL IN-' + STR(RELEASE.INVNO) as [NOY],party.pname as [PARTY NAME],RELEASEdetail.batchno as BATCHNAME,val(sum(RELEASEdetail.quantity)) as [IN QTY],val(sum(RELEASEdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((RELEASEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(RELEASEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,RELEASEdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype " _
                & " from  ( (((RELEASEdetail inner join RELEASE on RELEASEdetail.INVNO = RELEASE.INVNO)left join party on party.pcode=RELEASE.pcode)left join product on product.pno1=RELEASEdetail.pno1)left join party as compp on product.company=compp.pcode  )" _
                & "  Where RELEASE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by RELEASE.INVDATE ,('REL IN-' + STR(RELEASE.INVNO)) ,party.pname ,RELEASEdetail.batchno , RELEASEdetail.rate ,RELEASE.remarks ,RELEASEdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'pack return
            strPackReturn = "select PACK.INVDATE as [DATEE],'PACK RT-' + STR(PACK.INVNO) as [NOY],party.pname as [PARTY NAME],PACKreturndetail.batchno as BATCHNAME,val(sum(PACKreturndetail.quantity)) as [IN QTY],val(sum(PACKreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((PACKreturndETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PACKreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PackReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'1' as ttype " _
                & " from  ( (((PACKreturndetail inner join PACK on PACKreturndetail.creditno = PACK.INVNO)left join party on party.pcode=PACK.pcode)left join product on product.pno1=PACKreturndetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select PACK.invno from PACK where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# AND convert=false ) and (PACKreturndetail.status='F' )) " & strshowop _
                & "    group by PACK.INVDATE ,('PACK RT-' + STR(PACK.INVNO)) ,party.pname ,PACKreturndetail.batchno , PACKreturndETAIL.rate1 ,pack.remarks ,PackReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc  "

            'processing out
            strProcessOut = "select  Processing.dateofprocessing as [DATEE],'" & flidcon2 & "'+ STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingoutdetail.batchno as BATCHNAME,val(sum(processingoutdetail.outpno1qty)) as [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(sum(processingoutdetail.outpno1qty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((processingoutdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingoutdetail.outpno1qty*processingoutdetail.rate),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,processingoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype " _
                & " from  ( ((processingoutdetail inner join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingoutdetail.outpno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & strshowop & " " & strprodtobtch3 _
                & " group by Processing.dateofprocessing ,('" & flidcon2 & "'+ STR(processing.processingname)) ,processingoutdetail.batchno , processingoutdetail.rate ,PROCESSING.remarks ,processingoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'sale
            strSale = "select SALE.INVDATE as [DATEE],('SALE-'+ SALE.INVNO) as [NOY],party.pname as [PARTY NAME],SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','') as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SALEdetail.quantity)) as [OUT QTY],val(sum(SALEdetail.freequantity)) as [OUT FREE],val(sum(SALEdetail.repqty)) as [OUT RPL],val(sum(SALEdetail.quantity+SALEdetail.freequantity+SALEdetail.repqty)) AS [OUT TOTAL], Format((SALEdetail.rate + SALEdetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SALEdetail.quantity*(SALEdetail.RATE+SALEdetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,saledetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'2' as ttype " _
                & " from  ( (((SALEdetail inner join SALE on SALEdetail.INVNO = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=SALEdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where sale.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by SALE.INVDATE ,('SALE-'+ SALE.INVNO) ,party.pname ,(SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','')) , (SALEdetail.rate + SALEdetail.excise) ,SALE.remarks ,saledetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,SALE.csno  "

            'sample
            strSample = "select SAMPLE.INVDATE as [DATEE],'SAMPLE-' & SAMPLE.INVNO as [NOY],party.pname as [PARTY NAME],SAMPLEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SAMPLEdetail.quantity)) as [OUT QTY],val(sum(SAMPLEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity)) AS [OUT TOTAL], Format((SAMPLEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SAMPLEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,sampledetail.godownname AS GODOWN,'' as batchtoprint,'' as PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SAMPLE.csno is null,0,SAMPLE.csno)) as csno,'2' as ttype " _
                & " from  ( (((SAMPLEdetail inner join SAMPLE on SAMPLEdetail.INVNO = SAMPLE.INVNO)left join party on party.pcode=SAMPLE.pcode)left join product on product.pno1=SAMPLEdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (SAMPLE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# )  " & strshowop _
                & "    group by SAMPLE.INVDATE ,('SAMPLE-' & SAMPLE.INVNO) ,party.pname ,SAMPLEdetail.batchno , SAMPLEdetail.rate ,SAMPLE.remarks ,sampledetail.godownname ,product.pname ,compp.pname ,Product.pno1,SAMPLE.csno  "

            'transferout
            strTransferOut = "select TRANSFEROUT.INVDATE as [DATEE],('TOUT-'+ TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],TRANSFEROUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TRANSFEROUTdetail.quantity)) as [OUT QTY],val(sum(TRANSFEROUTdetail.Freequantity)) as [OUT FREE],val(sum(TRANSFEROUTdetail.repqty)) as [OUT RPL],val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)) AS [OUT TOTAL], Format((TRANSFEROUTdetail.RATE),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TRANSFEROUTdetail.quantity*(TRANSFEROUTdetail.RATE)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TRANSFEROUTdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFEROUT.csno is null,0,TRANSFEROUT.csno)) as csno,'2' as ttype " _
                & " from  ( (((TRANSFEROUTdetail inner join TRANSFEROUT on TRANSFEROUTdetail.INVNO = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=TRANSFEROUTdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by TRANSFEROUT.INVDATE ,('TOUT-'+ TRANSFEROUT.INVNO) ,party.pname ,TRANSFEROUTdetail.batchno , TRANSFEROUTdetail.RATE ,TRANSFEROUT.remarks ,TRANSFEROUTdetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,TRANSFEROUT.csno  "

            'debit
            strDebit = "select DEBIT.creditdate as [DATEE],('DBT-'+ DEBIT.creditno) as [NOY],party.pname as [PARTY NAME],DEBITdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(DEBITdetail.quantity)) as [OUT QTY],val(sum(DEBITdetail.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree)) AS [OUT TOTAL], Format((DEBITdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(DEBITdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,debitdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(DEBIT.csno is null,0,DEBIT.csno)) as csno,'2' as ttype " _
                & " from  ( (((DEBITdetail inner join DEBIT on debitdetail.creditno = DEBIT.creditno)left join party on party.pcode=DEBIT.pcode)left join product on product.pno1=DEBITdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where debit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & "  and (debitdetail.status='F' ) " & strshowop _
                & "    group by DEBIT.creditdate ,('DBT-'+ DEBIT.creditno),party.pname ,DEBITdetail.batchno , DEBITdetail.rate1 ,DEBIT.remarks ,debitdetail.godownname ,product.pname ,compp.pname ,Product.pno1,DEBIT.csno  "

            'breakage
            strBreakage = "select BREAKAGE.invdate as [DATEE],'BREAKAGE-' + STR(BREAKAGE.invno) as [NOY],party.pname as [PARTY NAME],BREAKAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(BREAKAGEdetail.quantity)) as [OUT QTY],val(sum(BREAKAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity)) AS [OUT TOTAL], Format((BREAKAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(BREAKAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,breakagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype " _
                & " from  ( (((BREAKAGEdetail inner join BREAKAGE on BREAKAGEdetail.invno = BREAKAGE.invno)left join party on party.pcode=BREAKAGE.pcode)left join product on product.pno1=BREAKAGEdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where BREAKAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by BREAKAGE.invdate ,('BREAKAGE-' + STR(BREAKAGE.invno)) ,party.pname ,BREAKAGEdetail.batchno , BREAKAGEdetail.rate ,BREAKAGE.remarks ,breakagedetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'shortage
            strShortage = "select SHORTAGE.invdate as [DATEE],'SHORTAGE-' + STR(SHORTAGE.invno) as [NOY],party.pname as [PARTY NAME],SHORTAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SHORTAGEdetail.quantity)) as [OUT QTY],val(sum(SHORTAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity)) AS [OUT TOTAL], Format((SHORTAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SHORTAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,shortagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype " _
                & " from  ( (((SHORTAGEdetail inner join SHORTAGE on SHORTAGEdetail.invno = SHORTAGE.invno)left join party on party.pcode=SHORTAGE.pcode)left join product on product.pno1=SHORTAGEdetail.pno1)left join party as compp on product.company=compp.pcode  )" _
                & "  Where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and ((SHORTAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) ) " & strshowop _
                & "    group by SHORTAGE.invdate ,('SHORTAGE-' + STR(SHORTAGE.invno)) ,party.pname ,SHORTAGEdetail.batchno , SHORTAGEdetail.rate ,SHORTAGE.remarks ,shortagedetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'pack
            strPack = "select  PACK.INVDATE as [DATEE],'SCHA-' + STR(pack.INVNO) as [NOY],party.pname as [PARTY NAME],packdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(packdetail.quantity)) as [OUT QTY],val(sum(packdetail.freequantity)) as [OUT FREE],val(sum(packdetail.repqty)) as [OUT RPL],val(sum((packdetail.quantity+packdetail.freequantity+packdetail.repqty)-packdetail.convqty)) AS [OUT TOTAL],Format((packdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(packdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,packdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'2' as ttype" _
                & " from  ( (((packdetail inner join pack on packdetail.INVNO = pack.INVNO)left join party on party.pcode=pack.pcode)left join product on product.pno1=packdetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where PACK.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and convert=false and Convert_Tout=false  " & strshowop _
                & "    group by PACK.INVDATE ,('SCHA-' + STR(pack.INVNO)) ,party.pname ,packdetail.batchno , packdetail.rate ,pack.remarks ,packdetail.godownname ,batchtoprint2 ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc  "

            'hold
            strHold = "select hold.invdate as [DATEE],'HOLD-' + STR(hold.invno) as [NOY],party.pname as [PARTY NAME],holddetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(holddetail.quantity)) as [OUT QTY],val(sum(holddetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(holddetail.quantity+holddetail.freequantity)) AS [OUT TOTAL], Format((holddetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(holddetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,holddetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype " _
                & " from  ( (((holddetail inner join hold on holddetail.invno = hold.invno)left join party on party.pcode=hold.pcode)left join product on product.pno1=holddetail.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where hold.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by hold.invdate ,('HOLD-' + STR(hold.invno)) ,party.pname ,holddetail.batchno , holddetail.rate ,hold.remarks ,holddetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'purchase return
            strPurReturn = "select PURCHASE.INVDATE as [DATEE],'PUR R-' + STR(PURCHASE.sno) as [NOY],party.pname as [PARTY NAME],PURRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(PURRETURNDETAIL.quantity)) as [OUT QTY],val(sum(PURRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((PURRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PURRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PurReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PURCHASE.autoinc is null,0,PURCHASE.autoinc)) as csno,'2' as ttype  " _
                & " from  ( (((PURRETURNDETAIL inner join PURCHASE on PURRETURNDETAIL.creditno = PURCHASE.sno)left join party on party.pcode=PURCHASE.pcode)left join product on product.pno1=PURRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (PURRETURNDETAIL.status='F' ) " & strshowop _
                & "    group by PURCHASE.INVDATE ,'PUR R-' + STR(PURCHASE.sno) ,party.pname ,PURRETURNDETAIL.batchno , PURRETURNDETAIL.rate1 ,PURCHASE.remarks ,PurReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PURCHASE.autoinc  "

            'transferin return
            strTinReturn = "select TRANSFERIN.INVDATE as [DATEE],'TIN R-' + STR(TRANSFERIN.sno) as [NOY],party.pname as [PARTY NAME],TINRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TINRETURNDETAIL.quantity)) as [OUT QTY],val(sum(TINRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((TINRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TINRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TINReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFERIN.autoinc is null,0,TRANSFERIN.autoinc)) as csno,'2' as ttype " _
                & " from  ( (((TINRETURNDETAIL inner join TRANSFERIN on TINRETURNDETAIL.creditno = TRANSFERIN.sno)left join party on party.pcode=TRANSFERIN.pcode)left join product on product.pno1=TINRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & "  and (TINRETURNDETAIL.status='F' ) " & strshowop _
                & "    group by TRANSFERIN.INVDATE,('TIN R-' + STR(TRANSFERIN.sno)) ,party.pname ,TINRETURNDETAIL.batchno , TINRETURNDETAIL.rate1 ,TRANSFERIN.remarks ,TINReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,TRANSFERIN.autoinc  "

            'replaceout
            strReplaceOut = "select REPLACEOUT.INVDATE as [DATEE],'REPL OUT-' + STR(REPLACEOUT.INVNO) as [NOY],party.pname as [PARTY NAME],REPLACEOUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(REPLACEOUTdetail.quantity)) as [OUT QTY],val(sum(REPLACEOUTdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(REPLACEOUTdetail.quantity+REPLACEOUTdetail.freequantity)) AS [OUT TOTAL], Format((REPLACEOUTdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEOUTdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype " _
                & " from  ( (((REPLACEOUTdetail inner join REPLACEOUT on REPLACEOUTdetail.INVNO = REPLACEOUT.INVNO)left join party on party.pcode=REPLACEOUT.pcode)left join product on product.pno1=REPLACEOUTdetail.pno1)left join party as compp on product.company=compp.pcode  )" _
                & "  Where REPLACEOUT.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & strshowop _
                & "    group by REPLACEOUT.INVDATE ,('REPL OUT-' + STR(REPLACEOUT.INVNO)) ,party.pname ,REPLACEOUTdetail.batchno , REPLACEOUTdetail.rate ,REPLACEOUT.remarks ,replaceoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "

            'processing in
            strProcessIn = "select Processing.dateofprocessing as [DATEE],'" & fldcon1 & "' + STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingINdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(processingINdetail.INpno1qty)) as [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(sum(processingINdetail.INpno1qty)) AS [OUT TOTAL], Format((processingINdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingINdetail.INpno1qty*processingINdetail.rate),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,processingINdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype " _
                & " from  ( ((processingINdetail inner join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingINdetail.INpno1)left join party as compp on product.company=compp.pcode )" _
                & "  Where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & strshowop & " " & strprodtobtch2 _
                & " group by Processing.dateofprocessing ,('" & fldcon1 & "' + STR(processing.processingname)) ,processingINdetail.batchno , processingINdetail.rate ,PROCESSING.remarks ,processingINdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
        Else
            'purchase
            strPurchase = "select  purchase.sdate as [DATEE],('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO) as [NOY],party.pname as [PARTY NAME],purchasedetail.batchno as BATCHNAME,val(sum(purchasedetail.qtybilled)) as [IN QTY],val(sum(purchasedetail.qtyfree)) as [IN FREE],val(sum(purchasedetail.qtyrepl)) as [IN RPL],val(sum(purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((purchasedetail.purchaserate + purchasedetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(purchasedetail.qtybilled*(purchasedetail.purchaserate+purchasedetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,purchasedetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'1' as ttype" _
                & " from  ( (((purchasedetail inner join purchase on purchasedetail.sno = purchase.sno)left join party on party.pcode=purchase.pcode)left join product on product.pno1=purchasedetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where purchase.sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "   group by purchase.sdate,('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO),party.pname ,purchasedetail.batchno, (purchasedetail.purchaserate+ purchasedetail.excise),purchase.remarks,purchasedetail.godownname,PRODDETAIL,product.pname,compp.pname ,Product.pno1,purchase.autoinc  "

            'credit
            strCredit = "select  credit.creditdate as [DATEE],('CDT-'+ credit.creditno) as [NOY],party.pname as [PARTY NAME],creditdetail.batchno as BATCHNAME,val(sum(creditdetail.quantity)) as [IN QTY],val(sum(creditdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(creditdetail.quantity+creditdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((creditdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(creditdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,creditdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(credit.csno is null,0,credit.csno)) as csno,'1' as ttype" _
                & " from  ( (((creditdetail inner join credit on creditdetail.creditno = credit.creditno)left join party on party.pcode=credit.pcode)left join product on product.pno1=creditdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where credit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by credit.creditdate ,('CDT-'+ credit.creditno) ,party.pname ,creditdetail.batchno , creditdetail.rate1 ,credit.remarks ,creditdetail.godownname ,product.pname ,compp.pname ,Product.pno1,credit.csno "

            'transferin
            strTransferIn = "select  transferin.sdate as [DATEE],('TIN-'+ transferin.sno+'/'+transferin.INVNO) as [NOY],party.pname as [PARTY NAME],transferindetail.batchno as BATCHNAME,val(sum(transferindetail.qtybilled)) as [IN QTY],val(sum(transferindetail.qtyfree)) as [IN FREE],val(sum(transferindetail.qtyrepl)) as [IN RPL],val(sum(transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((transferindetail.purchaserate + transferindetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(transferindetail.qtybilled*(transferindetail.purchaserate+transferindetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,transferindetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'1' as ttype" _
                & " from  ( (((transferindetail inner join transferin on transferindetail.sno = transferin.sno)left join party on party.pcode=transferin.pcode)left join product on product.pno1=transferindetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by transferin.sdate,('TIN-'+ transferin.sno+'/'+transferin.INVNO) ,party.pname ,transferindetail.batchno , (transferindetail.purchaserate + transferindetail.excise) ,transferin.remarks ,transferindetail.godownname ,PRODDETAIL,product.pname,compp.pname ,Product.pno1,transferin.autoinc  "

            'surplus
            strSurplus = "select  SURPLUS.invdate as [DATEE],'SURPLUS-' + STR(SURPLUS.invno) as [NOY],party.pname as [PARTY NAME],SURPLUSdetail.batchno as BATCHNAME,val(sum(SURPLUSdetail.quantity)) as [IN QTY],val(sum(SURPLUSdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((SURPLUSdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SURPLUSdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,surplusdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype" _
                & " from  ( (((SURPLUSdetail inner join SURPLUS on SURPLUSdetail.invno = SURPLUS.invno)left join party on party.pcode=SURPLUS.pcode)left join product on product.pno1=SURPLUSdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & "  where SURPLUS.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by SURPLUS.invdate ,('SURPLUS-' + STR(SURPLUS.invno)) ,party.pname ,SURPLUSdetail.batchno , (SURPLUSdetail.rate) ,SURPLUS.remarks ,surplusdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'challan
            strChallan = "select  CHALLAN.INVDATE as [DATEE],'CH-' + STR(CHALLAN.SNO) as [NOY],party.pname as [PARTY NAME],CHALLANdetail.batchno as BATCHNAME,val(sum(CHALLANdetail.qtybilled)) as [IN QTY],val(sum(CHALLANdetail.qtyfree)) as [IN FREE],val(sum(challandetail.qtyrepl)) as [IN RPL],val(sum((CHALLANdetail.qtybilled+CHALLANdetail.qtyfree+challandetail.qtyrepl)-challandetail.convqty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((challandetail.actualrate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(CHALLANdetail.total),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,challandetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(CHALLAN.autoinc is null,0,CHALLAN.autoinc)) as csno,'1' as ttype" _
                & " from  ( (((CHALLANdetail inner join CHALLAN on CHALLANdetail.SNO = CHALLAN.SNO)left join party on party.pcode=CHALLAN.pcode)left join product on product.pno1=CHALLANdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and convert=false AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by CHALLAN.INVDATE ,('CH-' + STR(CHALLAN.SNO)) ,party.pname ,CHALLANdetail.batchno  , challandetail.actualrate  ,CHALLAN.remarks  ,challandetail.godownname  ,product.pname  ,compp.pname ,Product.pno1,CHALLAN.autoinc "

            'sale return
            strSaleReturn = "select  SALE.INVDATE as [DATEE],'SALE R-' + SALE.INVNO as [NOY],party.pname as [PARTY NAME],salesreturndetail.batchno as BATCHNAME,val(sum(salesreturndetail.quantity)) as [IN QTY],val(sum(salesreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((salesreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(salesreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,salesreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'1' as ttype" _
                & " from  (( ((salesreturndetail inner join SALE on salesreturndetail.creditno = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=salesreturndetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select sale.invno from  sale where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (salesreturndetail.status='F' ))" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by SALE.INVDATE ,('SALE R-' + SALE.INVNO) ,party.pname ,salesreturndetail.batchno , salesreturndetail.rate1  ,SALE.remarks  ,salesreturndetail.godownname   ,product.pname  ,compp.pname ,Product.pno1,SALE.csno "

            'transferout return
            strToutReturn = "select  Transferout.INVDATE as [DATEE],'TOUT R-' + STR(TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],toutreturndetail.batchno as BATCHNAME,val(sum(toutreturndetail.quantity)) as [IN QTY],val(sum(toutreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((toutreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(toutreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TOUTreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(Transferout.csno is null,0,Transferout.csno)) as csno,'1' as ttype" _
                & " from  (( ((toutreturndetail inner join TRANSFEROUT on toutreturndetail.creditno = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=toutreturndetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select TRANSFEROUT.invno from TRANSFEROUT where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (toutreturndetail.status='F' ))" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by Transferout.INVDATE ,('TOUT R-' + STR(TRANSFEROUT.INVNO)) ,party.pname ,toutreturndetail.batchno , toutreturndetail.rate1  ,TRANSFEROUT.remarks  ,TOUTreturndetail.godownname  ,product.pname ,compp.pname ,Product.pno1,Transferout.csno "

            'replacein
            strReplaceIn = "select  REPLACEIN.creditdate as [DATEE],'REPL IN-' + STR(REPLACEIN.creditno) as [NOY],party.pname as [PARTY NAME],REPLACEINdetail.batchno as BATCHNAME,val(sum(REPLACEINdetail.quantity)) as [IN QTY],val(sum(REPLACEINdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((REPLACEINdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEINdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceindetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype" _
                & " from  ( (((REPLACEINdetail inner join REPLACEIN on REPLACEINdetail.creditno = REPLACEIN.CREDITNO)left join party on party.pcode=REPLACEIN.pcode)left join product on product.pno1=REPLACEINdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (REPLACEINdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by REPLACEIN.creditdate ,('REPL IN-' + STR(REPLACEIN.creditno)) ,party.pname ,REPLACEINdetail.batchno, REPLACEINdetail.rate1 ,REPLACEIN.remarks,replaceindetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'release
            strRelease = "select  RELEASE.INVDATE as [DATEE],'REL IN-' + STR(RELEASE.INVNO) as [NOY],party.pname as [PARTY NAME],RELEASEdetail.batchno as BATCHNAME,val(sum(RELEASEdetail.quantity)) as [IN QTY],val(sum(RELEASEdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((RELEASEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(RELEASEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,RELEASEdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype" _
                & " from  (( ((RELEASEdetail inner join RELEASE on RELEASEdetail.INVNO = RELEASE.INVNO)left join party on party.pcode=RELEASE.pcode)left join product on product.pno1=RELEASEdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & "  where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by RELEASE.INVDATE ,('REL IN-' + STR(RELEASE.INVNO)) ,party.pname ,RELEASEdetail.batchno , RELEASEdetail.rate ,RELEASE.remarks ,RELEASEdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'pack return
            strPackReturn = "select  PACK.INVDATE as [DATEE],'PACK RT-' + STR(PACK.INVNO) as [NOY],party.pname as [PARTY NAME],PACKreturndetail.batchno as BATCHNAME,val(sum(PACKreturndetail.quantity)) as [IN QTY],val(sum(PACKreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((PACKreturndETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PACKreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PackReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'1' as ttype" _
                & " from  (( ((PACKreturndetail inner join PACK on PACKreturndetail.creditno = PACK.INVNO)left join party on party.pcode=PACK.pcode)left join product on product.pno1=PACKreturndetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (creditno in (select PACK.invno from PACK where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# AND convert=false ) and (PACKreturndetail.status='F' ))" & " AND PACK.PCODE IN (" & P_TPROD2 & ")" _
                & "   group by PACK.INVDATE ,('PACK RT-' + STR(PACK.INVNO)) ,party.pname ,PACKreturndetail.batchno , PACKreturndETAIL.rate1 ,pack.remarks ,PackReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc "

            'processing out
            strProcessOut = "select  Processing.dateofprocessing as [DATEE],'" & flidcon2 & "'+ STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingoutdetail.batchno as BATCHNAME,val(sum(processingoutdetail.outpno1qty)) as [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(sum(processingoutdetail.outpno1qty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((processingoutdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingoutdetail.outpno1qty*processingoutdetail.rate),'########0.00') as AMT,iif(instr(PROCESSING.remarks,chr(13))>0,LEFT(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13))- 1) + '' + mid(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13)) + 1),PROCESSING.remarks) as REMARKS2,processingoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'1' as ttype" _
                & " from  ( ((processingoutdetail inner join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingoutdetail.outpno1)left join party as compp on product.company=compp.pcode)" _
                & " where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & strprodtobtch3 _
                & " group by Processing.dateofprocessing ,('" & flidcon2 & "'+ STR(processing.processingname)) ,processingoutdetail.batchno , processingoutdetail.rate ,PROCESSING.remarks ,processingoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'sale
            strSale = "select SALE.INVDATE as [DATEE],('SALE-'+ SALE.INVNO) as [NOY],party.pname as [PARTY NAME],SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','') as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SALEdetail.quantity)) as [OUT QTY],val(sum(SALEdetail.freequantity)) as [OUT FREE],val(sum(SALEdetail.repqty)) as [OUT RPL],val(sum(SALEdetail.quantity+SALEdetail.freequantity+SALEdetail.repqty)) AS [OUT TOTAL], Format((SALEdetail.rate + SALEdetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SALEdetail.quantity*(SALEdetail.RATE+SALEdetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,saledetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'2' as ttype" _
                & " from  (( ((SALEdetail inner join SALE on SALEdetail.INVNO = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=SALEdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where sale.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by SALE.INVDATE ,('SALE-'+ SALE.INVNO) ,party.pname ,(SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','')) , (SALEdetail.rate + SALEdetail.excise) ,SALE.remarks ,saledetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,SALE.csno "

            'sample
            strSample = "select SAMPLE.INVDATE as [DATEE],'SAMPLE-' & SAMPLE.INVNO as [NOY],party.pname as [PARTY NAME],SAMPLEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SAMPLEdetail.quantity)) as [OUT QTY],val(sum(SAMPLEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity)) AS [OUT TOTAL], Format((SAMPLEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SAMPLEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,sampledetail.godownname AS GODOWN,'' as batchtoprint,'' as PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SAmpLE.csno is null,0,SAmpLE.csno)) as csno,'2' as ttype" _
                & " from  ( (((SAMPLEdetail inner join SAMPLE on SAMPLEdetail.INVNO = SAMPLE.INVNO)left join party on party.pcode=SAMPLE.pcode)left join product on product.pno1=SAMPLEdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where (invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#   ) and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by SAMPLE.INVDATE ,('SAMPLE-' & SAMPLE.INVNO) ,party.pname ,SAMPLEdetail.batchno , SAMPLEdetail.rate ,SAMPLE.remarks ,sampledetail.godownname ,product.pname ,compp.pname ,Product.pno1,SAmpLE.csno "

            'transferout
            strTransferOut = "select TRANSFEROUT.INVDATE as [DATEE],('TOUT-'+ TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],TRANSFEROUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TRANSFEROUTdetail.quantity)) as [OUT QTY],val(sum(TRANSFEROUTdetail.Freequantity)) as [OUT FREE],val(sum(TRANSFEROUTdetail.repqty)) as [OUT RPL],val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)) AS [OUT TOTAL], Format((TRANSFEROUTdetail.RATE),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TRANSFEROUTdetail.quantity*(TRANSFEROUTdetail.RATE)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TRANSFEROUTdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFEROUT.csno is null,0,TRANSFEROUT.csno)) as csno,'2' as ttype" _
                & " from  (( ((TRANSFEROUTdetail inner join TRANSFEROUT on TRANSFEROUTdetail.INVNO = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=TRANSFEROUTdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by TRANSFEROUT.INVDATE ,('TOUT-'+ TRANSFEROUT.INVNO) ,party.pname ,TRANSFEROUTdetail.batchno , TRANSFEROUTdetail.RATE ,TRANSFEROUT.remarks ,TRANSFEROUTdetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,TRANSFEROUT.csno "

            'debit
            strDebit = "select DEBIT.creditdate as [DATEE],('DBT-'+ DEBIT.creditno) as [NOY],party.pname as [PARTY NAME],DEBITdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(DEBITdetail.quantity)) as [OUT QTY],val(sum(DEBITdetail.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree)) AS [OUT TOTAL], Format((DEBITdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(DEBITdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,debitdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(DEBIT.csno is null,0,DEBIT.csno)) as csno,'2' as ttype" _
                & " from  ( (((DEBITdetail inner join DEBIT on debitdetail.creditno = DEBIT.creditno)left join party on party.pcode=DEBIT.pcode)left join product on product.pno1=DEBITdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where debit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (debitdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by DEBIT.creditdate ,('DBT-'+ DEBIT.creditno),party.pname ,DEBITdetail.batchno , DEBITdetail.rate1 ,DEBIT.remarks ,debitdetail.godownname ,product.pname ,compp.pname ,Product.pno1,DEBIT.csno "

            'breakage
            strBreakage = "select BREAKAGE.invdate as [DATEE],'BREAKAGE-' + STR(BREAKAGE.invno) as [NOY],party.pname as [PARTY NAME],BREAKAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(BREAKAGEdetail.quantity)) as [OUT QTY],val(sum(BREAKAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity)) AS [OUT TOTAL], Format((BREAKAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(BREAKAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,breakagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype" _
                & " from  (( ((BREAKAGEdetail inner join BREAKAGE on BREAKAGEdetail.invno = BREAKAGE.invno)left join party on party.pcode=BREAKAGE.pcode)left join product on product.pno1=BREAKAGEdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where BREAKAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND BREAKAGE.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by BREAKAGE.invdate ,('BREAKAGE-' + STR(BREAKAGE.invno)) ,party.pname ,BREAKAGEdetail.batchno , BREAKAGEdetail.rate ,BREAKAGE.remarks ,breakagedetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'shortage
            strShortage = "select SHORTAGE.invdate as [DATEE],'SHORTAGE-' + STR(SHORTAGE.invno) as [NOY],party.pname as [PARTY NAME],SHORTAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SHORTAGEdetail.quantity)) as [OUT QTY],val(sum(SHORTAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity)) AS [OUT TOTAL], Format((SHORTAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SHORTAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,shortagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype" _
                & " from  (( ((SHORTAGEdetail inner join SHORTAGE on SHORTAGEdetail.invno = SHORTAGE.invno)left join party on party.pcode=SHORTAGE.pcode)left join product on product.pno1=SHORTAGEdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & "  where product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and ((SHORTAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) )" & " AND SHORTAGE.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by SHORTAGE.invdate ,('SHORTAGE-' + STR(SHORTAGE.invno)) ,party.pname ,SHORTAGEdetail.batchno , SHORTAGEdetail.rate ,SHORTAGE.remarks ,shortagedetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'pack
            strPack = "select PACK.INVDATE as [DATEE],'SCHA-' + STR(pack.INVNO) as [NOY],party.pname as [PARTY NAME],packdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(packdetail.quantity)) as [OUT QTY],val(sum(packdetail.freequantity)) as [OUT FREE],val(sum(packdetail.repqty)) as [OUT RPL],val(sum((packdetail.quantity+packdetail.freequantity+packdetail.repqty)-packdetail.convqty)) AS [OUT TOTAL],Format((packdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(packdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,packdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'2' as ttype" _
                & " from  ( (((packdetail inner join pack on packdetail.INVNO = pack.INVNO)left join party on party.pcode=pack.pcode)left join product on product.pno1=packdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and convert=false and Convert_Tout=false AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by PACK.INVDATE ,('SCHA-' + STR(pack.INVNO)) ,party.pname ,packdetail.batchno , packdetail.rate ,pack.remarks ,packdetail.godownname ,batchtoprint2 ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc "

            'hold
            strHold = "select hold.invdate as [DATEE],'HOLD-' + STR(hold.invno) as [NOY],party.pname as [PARTY NAME],holddetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(holddetail.quantity)) as [OUT QTY],val(sum(holddetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(holddetail.quantity+holddetail.freequantity)) AS [OUT TOTAL], Format((holddetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(holddetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,holddetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype" _
                & " from  ( (((holddetail inner join hold on holddetail.invno = hold.invno)left join party on party.pcode=hold.pcode)left join product on product.pno1=holddetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND HOLD.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by hold.invdate ,('HOLD-' + STR(hold.invno)) ,party.pname ,holddetail.batchno , holddetail.rate ,hold.remarks ,holddetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'purchase return
            strPurReturn = "select PURCHASE.INVDATE as [DATEE],'PUR R-' + STR(PURCHASE.sno) as [NOY],party.pname as [PARTY NAME],PURRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(PURRETURNDETAIL.quantity)) as [OUT QTY],val(sum(PURRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((PURRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PURRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PurReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'2' as ttype" _
                & " from  ( (((PURRETURNDETAIL inner join PURCHASE on PURRETURNDETAIL.creditno = PURCHASE.sno)left join party on party.pcode=PURCHASE.pcode)left join product on product.pno1=PURRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (PURRETURNDETAIL.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by PURCHASE.INVDATE ,'PUR R-' + STR(PURCHASE.sno) ,party.pname ,PURRETURNDETAIL.batchno , PURRETURNDETAIL.rate1 ,PURCHASE.remarks ,PurReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,purchase.autoinc  "

            'transferin return
            strTinReturn = "select TRANSFERIN.INVDATE as [DATEE],'TIN R-' + STR(TRANSFERIN.sno) as [NOY],party.pname as [PARTY NAME],TINRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TINRETURNDETAIL.quantity)) as [OUT QTY],val(sum(TINRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((TINRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TINRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TINReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'2' as ttype" _
                & " from  ( (((TINRETURNDETAIL inner join TRANSFERIN on TINRETURNDETAIL.creditno = TRANSFERIN.sno)left join party on party.pcode=TRANSFERIN.pcode)left join product on product.pno1=TINRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode)" _
                & " where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " and (TINRETURNDETAIL.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by TRANSFERIN.INVDATE,('TIN R-' + STR(TRANSFERIN.sno)) ,party.pname ,TINRETURNDETAIL.batchno , TINRETURNDETAIL.rate1 ,TRANSFERIN.remarks ,TINReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,transferin.autoinc "

            'replaceout
            strReplaceOut = "select REPLACEOUT.INVDATE as [DATEE],'REPL OUT-' + STR(REPLACEOUT.INVNO) as [NOY],party.pname as [PARTY NAME],REPLACEOUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(REPLACEOUTdetail.quantity)) as [OUT QTY],val(sum(REPLACEOUTdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(REPLACEOUTdetail.quantity+REPLACEOUTdetail.freequantity)) AS [OUT TOTAL], Format((REPLACEOUTdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEOUTdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype" _
                & " from  ( (((REPLACEOUTdetail inner join REPLACEOUT on REPLACEOUTdetail.INVNO = REPLACEOUT.INVNO)left join party on party.pcode=REPLACEOUT.pcode)left join product on product.pno1=REPLACEOUTdetail.pno1)left join party as compp on product.company=compp.pcode)" _
                & "  where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchstrfrmtprno & " AND PARTY.PCODE IN (" & P_TPROD2 & ")" _
                & "  group by REPLACEOUT.INVDATE ,('REPL OUT-' + STR(REPLACEOUT.INVNO)) ,party.pname ,REPLACEOUTdetail.batchno , REPLACEOUTdetail.rate ,REPLACEOUT.remarks ,replaceoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "

            'processing in
            strProcessIn = "select Processing.dateofprocessing as [DATEE],'" & fldcon1 & "' + STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingINdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(processingINdetail.INpno1qty)) as [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(sum(processingINdetail.INpno1qty)) AS [OUT TOTAL], Format((processingINdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingINdetail.INpno1qty*processingINdetail.rate),'########0.00') as AMT,iif(instr(PROCESSING.remarks,chr(13))>0,LEFT(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13))- 1) + '' + mid(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13)) + 1),PROCESSING.remarks) as REMARKS2,processingINdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(0) as csno,'2' as ttype" _
                & " from (((processingINdetail inner join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingINdetail.INpno1)left join party as compp on product.company=compp.pcode)" _
                & " where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & strprodtobtch2 _
                & " group by Processing.dateofprocessing ,('" & fldcon1 & "' + STR(processing.processingname)) ,processingINdetail.batchno , processingINdetail.rate ,PROCESSING.remarks ,processingINdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
        End If

        ' The twenty-three selects run as four UNION ALL statements, each filling its own table,
        ' and the tables are merged afterwards. Inside each select, GROUP BY on date, document,
        ' party, batch, rate, remarks, godown and product folds detail lines that agree on all of
        ' these into one ledger line with summed quantities. For example, two sale lines of 5 and
        ' 3 units of one batch at one rate become OUT QTY 8. RATEE and AMT come back as text with
        ' two decimals, and BALANCE is a '0.00' placeholder the walk overwrites.
        Dim strUnion1, strUnion2, strUnion3, strUnion4 As Object
        ' First batch: purchase, credit, transfer-in, surplus, challan, sale return and
        ' transfer-out return. Dates are spliced between # signs as date literals, so p_Dt1 and
        ' p_Dt2 must be in a form the database reads as intended. Sale and transfer-out returns
        ' are picked by the date of the invoice they belong to, through creditno IN a subselect on
        ' that invoice's date, and are shown under that invoice's INVDATE. Credit, debit,
        ' replace-in and every return select keep only detail lines with status 'F'.
        strUnion1 = strPurchase & vbCr & " Union ALL " & vbCr & strCredit & vbCr & " Union ALL " & vbCr & strTransferIn & vbCr & " Union ALL " & vbCr & strSurplus & vbCr & " Union ALL " & vbCr & strChallan & vbCr & " Union ALL " & vbCr & strSaleReturn & vbCr & " Union ALL " & vbCr & strToutReturn & vbCr
        dt_Main = Nothing
        dt_Main = New DataTable
        da_Main = Nothing
        da_Main = New OleDbDataAdapter
        da_Main.SelectCommand = New OleDbCommand(strUnion1, n_cn)
        da_Main.Fill(dt_Main)

        ' Second batch: replace-in, release, pack return and processing out. Pack returns count
        ' only against packs whose convert flag is false. Processing-out lines have no party and a
        ' csno of 0, and IN QTY equals IN TOTAL, both the summed outpno1qty. AMT is outpno1qty
        ' times rate, so 4 units at 12.5 give '50.00'.
        strUnion2 = strReplaceIn & vbCr & " Union ALL " & vbCr & strRelease & vbCr & " Union ALL " & vbCr & strPackReturn & vbCr & " Union ALL " & vbCr & strProcessOut
        dt_MainChk = Nothing
        dt_MainChk = New DataTable
        da_Main = Nothing
        da_Main = New OleDbDataAdapter
        da_Main.SelectCommand = New OleDbCommand(strUnion2, n_cn)
        da_Main.Fill(dt_MainChk)
        ' First of three polls: a True result abandons the report after the second batch, before
        ' anything is merged or bound.
        If JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) = True Then
            JK_CloseProgressbar()
            n_cn.Close()
            Exit Sub
        End If

        ' Third batch: sale, sample, transfer-out, debit, breakage, shortage and pack. Sale
        ' BATCHNAME appends a non-blank batchtoprint in brackets, so batch A12 with batchtoprint X
        ' shows 'A12 [X]', while the batch filter still tests plain BATCHNO. Challan and pack
        ' lines skip converted documents (pack also skips Convert_Tout) and subtract convqty from
        ' the total only. Billed 10, free 2, replacement 0 and convqty 3 give a total of 9 beside
        ' parts of 10, 2 and 0.
        strUnion3 = strSale & vbCr & " Union ALL " & vbCr & strSample & vbCr & " Union ALL " & vbCr & strTransferOut & vbCr & " Union ALL " & vbCr & strDebit & vbCr & " Union ALL " & vbCr & strBreakage & vbCr & " Union ALL " & vbCr & strShortage & vbCr & " Union ALL " & vbCr & strPack
        dt1 = Nothing
        dt1 = New DataTable
        da_Main = Nothing
        da_Main = New OleDbDataAdapter
        da_Main.SelectCommand = New OleDbCommand(strUnion3, n_cn)
        da_Main.Fill(dt1)

        ' Fourth batch: hold, purchase return, transfer-in return, replace-out and processing in.
        ' Purchase and transfer-in returns are filtered on the parent document's sdate but shown
        ' under its INVDATE. In the party branch, both processing selects keep a multi-line remark
        ' by cutting out only the first carriage return, so 'ab', CR, LF, 'cd' becomes 'ab', LF,
        ' 'cd'. Every other select blanks REMARKS2 when the remark holds a carriage return.
        strUnion4 = strHold & vbCr & " Union ALL " & vbCr & strPurReturn & vbCr & " Union ALL " & vbCr & strTinReturn & vbCr & " Union ALL " & vbCr & strReplaceOut & vbCr & " Union ALL " & vbCr & strProcessIn
        Dt_Totstock1 = Nothing
        Dt_Totstock1 = New DataTable
        da_Main = Nothing
        da_Main = New OleDbDataAdapter
        da_Main.SelectCommand = New OleDbCommand(strUnion4, n_cn)
        da_Main.Fill(Dt_Totstock1)
        ' Second poll, taken once all four batches have been read and before any merging.
        If JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) = True Then
            JK_CloseProgressbar()
            n_cn.Close()
            Exit Sub
        End If

        ' Merge on tables without a primary key appends the incoming rows, so these three chains
        ' stack all four batches into dt_Main, matching columns by their shared aliases. If
        ' dt_Main has no rows, it is replaced by a copy of the other table. If the other table is
        ' empty, dt_Main is left as it is. If both are empty, nothing changes.
        If dt_Main.Rows.Count > 0 And dt_MainChk.Rows.Count > 0 Then
            dt_Main.Merge(dt_MainChk)
        ElseIf dt_Main.Rows.Count > 0 And dt_MainChk.Rows.Count <= 0 Then
        ElseIf dt_Main.Rows.Count <= 0 And dt_MainChk.Rows.Count > 0 Then
            dt_Main = dt_MainChk.Copy()
        End If
        If dt_Main.Rows.Count > 0 And dt1.Rows.Count > 0 Then
            dt_Main.Merge(dt1)
        ElseIf dt_Main.Rows.Count > 0 And dt1.Rows.Count <= 0 Then
        ElseIf dt_Main.Rows.Count <= 0 And dt1.Rows.Count > 0 Then
            dt_Main = dt1.Copy()
        End If
        If dt_Main.Rows.Count > 0 And Dt_Totstock1.Rows.Count > 0 Then
            dt_Main.Merge(Dt_Totstock1)
        ElseIf dt_Main.Rows.Count > 0 And Dt_Totstock1.Rows.Count <= 0 Then
        ElseIf dt_Main.Rows.Count <= 0 And Dt_Totstock1.Rows.Count > 0 Then
            dt_Main = Dt_Totstock1.Copy()
        End If
        ' Last poll, after merging and before the grid is cleared.
        If JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) = True Then
            JK_CloseProgressbar()
            n_cn.Close()
            Exit Sub
        End If
        ' The grid is unbound before Rows.Clear, because a bound DataGridView refuses Rows.Clear.
        myform.dg.DataSource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        ' Sorting by product, then date, then ttype places each day's inward lines ('1') before
        ' its outward lines ('2'), so receipts raise the balance before that day's issues lower
        ' it. CSNO orders lines within a type; it is built with val() from autoinc or csno, with 0
        ' where a source has none. ToTable materialises the view, so from here on row indexes
        ' follow this order.
        dt_Main.DefaultView.Sort = "product ASC, DATEE ASC,ttype ASC, CSNO ASC"
        dt_Main = dt_Main.DefaultView.ToTable

        ' dtMain, a table held outside this method, collects one entry per row to highlight. rwno
        ' is the dt_Main index, a positive pno1 marks a Total or GTotal row, and an empty pno1
        ' marks a product header. The value 15000 written as pno1 further down is only ever tested
        ' for being greater than 0.
        dtMain.Columns.Add(New DataColumn("PNO1", GetType(Object)))
        dtMain.Columns.Add(New DataColumn("OPNG", GetType(Object)))
        dtMain.Columns.Add(New DataColumn("rwno", GetType(Object)))
        dt_MainChk = Nothing
        dt_MainChk = New DataTable
        ' The copy is taken before any header or Total row exists, so Select on it returns only a
        ' product's real lines, however many rows the walk inserts into dt_Main.
        dt_MainChk = dt_Main.Copy
        Dim vcnt1, vcnt2, vcnt3 As Object
        Dim pr, priod As Object
        Dim vto As Object
        Dim zrw As Object
        Dim vcnt4 As Object
        Dim vcntprodnm As Object
        Dim prodchkop As Object
        Dim colmn As Object
        Dim rcrd_no As Object
        Dim rec_no As Integer
        Dim tcost_head As Int64
        Dim rchk As Int64
        Dim temppno As Int64
        Dim tempprodopng As Double
        Dim prodopng As Double
        ' vcnt4 is the walk position and starts at 1 because a blank row is put at index 0. vto is
        ' raised as rows are inserted, so the loop bound grows with the table. colmn is where the
        ' next Total or header row goes, and tcost_head is the index of the latest header. zrw is
        ' the next dtMain entry, rchk the pno1 of the previous detail line, and prodchkop and pr
        ' that line's product.
        vcnt1 = 0
        vcnt2 = 0
        zrw = 0
        vcnt4 = 1
        vcntprodnm = ""
        prodchkop = ""
        colmn = 1
        vcnt3 = 0
        tcost_head = 0
        vto = dt_Main.Rows.Count
        If vto > 0 Then
            ' pr starts as the product of Rows(1), read before the blank row goes in at index 0.
            ' When the first two lines share a product, the first line's lagged optotal add reads
            ' row vcnt4-1, which is this blank row, and so adds zeros.
            pr = dt_Main.Rows(vcnt4).Item("Product")
            priod = dt_Main.Rows(vcnt4).Item("Product")
            dtr = dt_Main.NewRow
            dt_Main.Rows.InsertAt(dtr, 0)
        End If
        ' vto now equals the row count including the blank row, so the loop covers indexes 1 to
        ' the last one.
        vto += 1
        ' Each detail line is visited once. On a product change the walk may insert a Total row
        ' for the previous product and then a header for the new one just above the current line;
        ' vcnt4 is advanced past those inserts so the line is not visited twice. With products A
        ' (a1, a2) and B (b1, b2) the table ends as: blank, header A, a1, a2, Total A, header B,
        ' b1, b2, Total B. With no lines the loop does not run.
        While vcnt4 <= vto - 1
            vcntprodnm = dt_Main.Rows(vcnt4).Item("Product")
            ' A product change is detected by name against the previous line's product; the empty
            ' initial prodchkop makes the first line count as a change.
            If vcntprodnm <> prodchkop Then
                prodchk = True
            End If
            ' Dt_Totstock.temp2 for this pno1 is the opening for the running balance, taken from
            ' the first match only; with no match it is 0.
            temppno = Val(dt_Main.Rows(vcnt4).Item("Pno1"))
            dr = Dt_Totstock.Select("pno1=" & temppno)

            tempprodopng = 0
            If dr.Length > 0 Then
                tempprodopng = dr(0).Item("temp2")
            End If

            ' The balance restarts whenever pno1 differs from the previous detail line's pno1, and
            ' otherwise continues. Example: opening 100 and a first line with IN TOTAL 20 give
            ' 120; a following line with OUT TOTAL 30 gives 90. The restart keys on pno1, while
            ' headers and Totals key on the product name.
            If temppno <> rchk Then
                total = Val(tempprodopng) + Val(dt_Main.Rows(vcnt4).Item(7).ToString) - Val(dt_Main.Rows(vcnt4).Item(11).ToString)
                vcnt1 = vcnt4
            Else
                total = Val(total) + Val(dt_Main.Rows(vcnt4).Item(7).ToString) - Val(dt_Main.Rows(vcnt4).Item(11).ToString)
                vcnt1 = vcnt4
            End If
            rchk = Val(dt_Main.Rows(vcnt4).Item("Pno1"))
            ' BALANCE is stored as text with format ########0.0#, so 90 becomes 90.0 and 12.345
            ' becomes 12.35. The value lives on the DataRow, so it moves with the line when rows
            ' are later inserted above it.
            dt_Main.Rows(vcnt4).Item("BALANCE") = Format(Val(total), "########0.0#")

            ' optotal2 takes columns 4 to 14 of every detail line; RATEE, BALANCE and AMT arrive
            ' as text, so Val reads them back as numbers. Inserted header and Total rows are never
            ' visited and add nothing.
            For vcntr = 0 To 10
                optotal2(vcntr) = optotal2(vcntr) + Val(dt_Main.Rows(vcnt4).Item(vcntr + 4).ToString)
            Next

            ' Lines are added into optotal only while their product equals pr, the previous line's
            ' product. On the first line of a product pr still holds the old product, so that line
            ' is skipped here. It is picked up one step later, when the prodchk branch adds row
            ' vcnt4-1. In the A/B example, b1 is added into optotal while b2 is being processed.
            If vcntprodnm <> pr Then
            Else
                If prodchk = True Then
                    For vcntr = 0 To 10
                        optotal(vcntr) = optotal(vcntr) + Val(dt_Main.Rows(vcnt4 - 1).Item(vcntr + 4).ToString)
                    Next
                    prodchk = False
                End If

                For vcntr = 0 To 10
                    optotal(vcntr) = optotal(vcntr) + Val(dt_Main.Rows(vcnt4).Item(vcntr + 4).ToString)
                Next
            End If

            ' Runs on the first line of each product. For every product after the first, colmn
            ' moves to the current line, so the previous product's Total row and the new header
            ' are inserted directly above it. The Select only confirms that the previous product
            ' has lines in the snapshot.
            If vcntprodnm <> prodchkop Then
                If prodchkop <> "" Then
                    ' Apostrophes in the name are doubled to keep the Select filter valid, and
                    ' appending an empty string turns a null product into empty text.
                    drProd = dt_MainChk.Select("Product='" & Replace(pr & "", "'", "''") & "'")
                    If drProd.Length > 0 Then
                        colmn = vcnt4
                    End If
                End If
                ' The opening shown on the new product's header is dt_outward's Temp2 (a null adds
                ' nothing), plus dt_KMP_OPNG temp2 of type1 '1', minus those of type1 '2'; other
                ' type1 values are ignored. Example: Temp2 50 with KMP rows of 10 (type '1') and 4
                ' (type '2') gives 56. Only the first dt_outward match counts, but every KMP match
                ' is summed.
                prodopng = 0
                If dt_outward.Rows.Count > 0 Then
                    ' At this point the row at colmn is the new product's first line, so its pno1
                    ' selects the opening rows.
                    drOut = dt_outward.Select("pno1=" & dt_Main.Rows(colmn).Item("Pno1"))
                    If drOut.Length > 0 Then
                        If IsDBNull(drOut(0).Item("Temp2")) Then

                        Else
                            prodopng += drOut(0).Item("Temp2")
                        End If
                    End If
                End If

                If dt_KMP_OPNG.Rows.Count > 0 Then
                    drKmp = dt_KMP_OPNG.Select("pno1=" & dt_Main.Rows(colmn).Item("Pno1"))
                    If drKmp.Length > 0 Then
                        For vcntr = 0 To drKmp.Length - 1
                            If Not IsDBNull(drKmp(vcntr).Item("temp2")) Then
                                If drKmp(vcntr).Item("type1") = "1" Then
                                    prodopng += drKmp(vcntr).Item("temp2")
                                ElseIf drKmp(vcntr).Item("type1") = "2" Then
                                    prodopng -= drKmp(vcntr).Item("temp2")
                                End If
                            End If
                        Next
                    End If
                End If

                ' A Total row is inserted only when more than two rows lie between the previous
                ' header and this position, that is, when the previous product had two or more
                ' lines. A header at 5 followed by one line puts the next product at 7: 7 - 5 = 2,
                ' so no Total. For the first product tcost_head is 0 and colmn is 1, so no Total
                ' is tried.
                If Val(colmn) - tcost_head > 2 Then
                    ' The entry that points at the Total row takes the new product's pno1. A Total
                    ' row is listed for full highlighting only when that pno1 is positive; the
                    ' stored opening is not used by the highlight pass.
                    If Val(dt_Main.Rows(colmn).Item("Pno1").ToString) > 0 Then
                        dtr = dtMain.NewRow
                        dtMain.Rows.Add(dtr)
                        dtMain.Rows(zrw).Item("pno1") = dt_Main.Rows(colmn).Item("Pno1")
                        dtMain.Rows(zrw).Item("opng") = prodopng
                        dtMain.Rows(zrw).Item("rwno") = colmn
                        zrw += 1
                    End If

                    dtr = dt_Main.NewRow
                    ' Inserting at colmn pushes the new product's first line down by one.
                    dt_Main.Rows.InsertAt(dtr, colmn)
                    dt_Main.Rows(colmn).Item("PARTY NAME") = "Total:"

                    ' Columns 4 to 11 (IN QTY to OUT TOTAL) get the product sums, and column 13
                    ' copies the BALANCE of the product's last line, which sits directly above.
                    ' RATE and AMT stay empty on Total rows.
                    For vcntr = 0 To 9
                        If vcntr < 8 Then
                            dt_Main.Rows(colmn).Item(vcntr + 4) = Format(optotal(vcntr), "########0.0#")
                        End If
                        If vcntr = 9 Then
                            dt_Main.Rows(colmn).Item(vcntr + 4) = Format(Val(dt_Main.Rows(colmn - 1).Item(vcntr + 4).ToString()), "########0.0#")
                            GTotal += Val(dt_Main.Rows(colmn - 1).Item(vcntr + 4).ToString())
                        End If
                    Next
                    ' colmn, vto and vcnt4 move by one for the inserted row. Clearing optotal is
                    ' safe here because the current line, the first of the new product, has not
                    ' been added yet.
                    colmn += 1
                    vto += 1
                    vcnt4 += 1
                    For vcntr = 0 To 10
                        optotal(vcntr) = 0
                    Next
                    If colmn = 8507 Then
                        sql_strpcnt = ""
                    End If
                Else
                    For vcntr = 0 To 9
                        If vcntr = 9 Then
                            GTotal += Val(dt_Main.Rows(colmn - 1).Item(vcntr + 4).ToString())
                        End If
                    Next
                End If

                ' Every product gets a dtMain entry with no pno1 pointing at its header row; the
                ' highlight pass colours only the name and batch cells of such rows.
                dtr = dtMain.NewRow
                dtMain.Rows.Add(dtr)
                dtMain.Rows(zrw).Item("opng") = prodopng
                dtMain.Rows(zrw).Item("rwno") = colmn
                zrw += 1

                ' The header goes in at colmn, directly above the product's first line, and
                ' tcost_head keeps its index for the next Total test. PARTY NAME shows the product
                ' name and BATCHNAME the opening. vcnt4 moves past the header, and the step at the
                ' end of the loop then moves past the line just processed.
                tcost_head = colmn
                dtr = dt_Main.NewRow
                dt_Main.Rows.InsertAt(dtr, colmn)
                dt_Main.Rows(colmn).Item("PARTY NAME") = vcntprodnm
                dt_Main.Rows(colmn).Item("BATCHNAME") = prodopng
                vto += 1
                vcnt4 += 1
                vcnt1 = vcnt4
            End If
            ' After any insertions vcnt4 again points at the processed line, so its product
            ' becomes the previous-line product for the next step.
            prodchkop = dt_Main.Rows(vcnt4).Item("Product")
            pr = dt_Main.Rows(vcnt4).Item("Product")
            priod = dt_Main.Rows(vcnt4).Item("Product")
            ' The final detail line also has to close the last product, since no later product
            ' change will do it.
            If vcnt4 = vto - 1 Then
                lastprodchk = True
                temppno = Val(dt_Main.Rows(vcnt4).Item("Pno1"))
                dr = Dt_Totstock.Select("pno1=" & temppno)
                tempprodopng = 0
                If dr.Length > 0 Then
                    tempprodopng = dr(0).Item("temp2")
                End If

                If temppno <> rchk And vcnt1 <> vcnt4 Then
                    total = Val(tempprodopng) + Val(dt_Main.Rows(vcnt4).Item(7).ToString) - Val(dt_Main.Rows(vcnt4).Item(11).ToString)
                ElseIf vcnt1 <> vcnt4 Then
                    total = Val(total) + Val(dt_Main.Rows(vcnt4).Item(7).ToString) - Val(dt_Main.Rows(vcnt4).Item(11).ToString)
                End If
                rchk = Val(dt_Main.Rows(vcnt4).Item("Pno1"))
                dt_Main.Rows(vcnt4).Item("BALANCE") = Format(Val(total), "########0.0#")
                ' The last product's line count comes from the snapshot. With two or more lines, a
                ' row is appended at the end and colmn becomes count + header index + 1, which is
                ' the appended row's index: a header at 5 with two lines gives 2 + 5 + 1 = 8. A
                ' one-line last product gets no Total row and no entry here.
                drProd = dt_MainChk.Select("Product='" & Replace(pr & "", "'", "''") & "'")
                If drProd.Length > 1 Then
                    colmn = Val(drProd.Length) + colmn + 1
                    dtr = dt_Main.NewRow
                    dt_Main.Rows.Add(dtr)
                    rcrd_no = dt_Main.Rows.Count - 1
                    zrw = dtMain.Rows.Count

                    dtr = dtMain.NewRow
                    dtMain.Rows.Add(dtr)
                    ' This entry is added for any multi-line last product, and its positive pno1
                    ' gives the appended row the full highlight.
                    dtMain.Rows(zrw).Item("pno1") = 15000
                    dtMain.Rows(zrw).Item("rwno") = rcrd_no
                    zrw += 1

                    ' The same rule as the mid-walk Totals applies: 8 - 5 = 3 passes. The values
                    ' are written through colmn, which here equals the appended row's index, and
                    ' BALANCE copies the row above.
                    If Val(rcrd_no) - tcost_head > 2 Then
                        dt_Main.Rows(rcrd_no).Item("PARTY NAME") = "Total:"

                        For vcntr = 0 To 10
                            If vcntr < 8 Then
                                dt_Main.Rows(colmn).Item(vcntr + 4) = Format(optotal(vcntr), "########0.0#")
                            End If
                            If vcntr = 9 Then
                                dt_Main.Rows(colmn).Item(vcntr + 4) = Format(Val(dt_Main.Rows(colmn - 1).Item(vcntr + 4).ToString()), "########0.0#")
                                GTotal += Val(dt_Main.Rows(colmn - 1).Item(vcntr + 4).ToString())
                            End If
                        Next
                        ' The counters move past the appended row, which ends the walk; optotal is
                        ' cleared as after mid-walk Totals.
                        rec_no = colmn
                        rcrd_no += 1
                        colmn += 1
                        vto += 1
                        vcnt4 += 1
                        For vcntr = 0 To 10
                            optotal(vcntr) = 0
                        Next
                    End If
                End If
            End If

            ' Together with the increments made after inserts, this step lands on the next
            ' unprocessed detail line.
            vcnt4 = vcnt4 + 1
        End While

        If lastprodchk = True Then
            rec_no = dt_Main.Rows.Count - 1
            For vcntr = 0 To 9
                If vcntr = 9 Then
                    GTotal += Val(dt_Main.Rows(rec_no).Item(vcntr + 4).ToString())
                End If
            Next
        End If

        ' Three blank rows are added at the end and the middle one becomes the GTotal row. With C
        ' rows beforehand, blanks go to C and C+1; the GTotal row is then inserted at C+1, pushing
        ' the second blank to C+2.
        rcrd_no = dt_Main.Rows.Count
        dtr = dt_Main.NewRow
        dt_Main.Rows.InsertAt(dtr, rcrd_no)
        rcrd_no = dt_Main.Rows.Count
        dtr = dt_Main.NewRow
        dt_Main.Rows.InsertAt(dtr, rcrd_no)
        colmn = rcrd_no
        dtr = dt_Main.NewRow
        dt_Main.Rows.InsertAt(dtr, colmn)
        ' Item(zrw) addresses the entry just added only because zrw has been advanced for every
        ' earlier entry; this one marks the GTotal row for highlighting.
        dtr = dtMain.NewRow
        dtMain.Rows.Add(dtr)
        dtMain.Rows(zrw).Item("pno1") = 15000
        dtMain.Rows(zrw).Item("rwno") = colmn
        dt_Main.Rows(colmn).Item("PARTY NAME") = "GTotal:"
        ' The GTotal row receives optotal2 for columns 4 to 11 only; RATE, BALANCE and AMT stay
        ' empty.
        For vcntr = 0 To 10
            If vcntr < 8 Then
                dt_Main.Rows(colmn).Item(vcntr + 4) = Format(optotal2(vcntr), "########0.0#")
            End If
        Next

        ' Binding happens after every row is in place, so grid row i is dt_Main row i; the
        ' highlight pass relies on that index match.
        myform.dg.DataSource = dt_Main
        ' Headers are set by position in select-list order. Columns 19 to 23 (product, Company,
        ' pno1, csno, ttype) are still bound here because the walk needed them; they are removed
        ' at the end.
        myform.dg.Columns(0).HeaderText = "DATE"
        myform.dg.Columns(1).HeaderText = "INV NO"
        myform.dg.Columns(2).HeaderText = "PARTY / PRODUCT"
        myform.dg.Columns(3).HeaderText = "BATCH NAME"
        myform.dg.Columns(4).HeaderText = "IN QTY"
        myform.dg.Columns(5).HeaderText = "IN FREE"
        myform.dg.Columns(6).HeaderText = "IN RPL"
        myform.dg.Columns(7).HeaderText = "IN TOTAL"
        myform.dg.Columns(8).HeaderText = "OUT QTY"
        myform.dg.Columns(9).HeaderText = "OUT FREE"
        myform.dg.Columns(10).HeaderText = "OUT RPL"
        myform.dg.Columns(11).HeaderText = "OUT TOTAL"
        myform.dg.Columns(12).HeaderText = "RATE"
        myform.dg.Columns(13).HeaderText = "BALANCE"
        myform.dg.Columns(14).HeaderText = "AMT"
        myform.dg.Columns(15).HeaderText = "REMARKS"
        myform.dg.Columns(16).HeaderText = "GODOWN"
        myform.dg.Columns(17).HeaderText = "B_T_PRINT"
        myform.dg.Columns(18).HeaderText = "PROD DETAIL"
        myform.dg.Columns(19).HeaderText = "PRODUCT NAME"
        myform.dg.Columns(20).HeaderText = "Company"

        ' Widths, and the alignments below, cover columns 0 to 18, exactly the columns left after
        ' the removals at the end.
        myform.dg.Columns(0).Width = 95
        myform.dg.Columns(1).Width = 120
        myform.dg.Columns(2).Width = 200
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 85
        myform.dg.Columns(5).Width = 85
        myform.dg.Columns(6).Width = 85
        myform.dg.Columns(7).Width = 85
        myform.dg.Columns(8).Width = 85
        myform.dg.Columns(9).Width = 85
        myform.dg.Columns(10).Width = 85
        myform.dg.Columns(11).Width = 85
        myform.dg.Columns(12).Width = 85
        myform.dg.Columns(13).Width = 85
        myform.dg.Columns(14).Width = 85
        myform.dg.Columns(15).Width = 110
        myform.dg.Columns(16).Width = 110
        myform.dg.Columns(17).Width = 110
        myform.dg.Columns(18).Width = 110
        ' Text columns are left-aligned and the numeric ones, 4 to 14, right-aligned; header cells
        ' follow the same split.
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
        myform.dg.Columns(12).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(16).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(17).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(18).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(12).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(13).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(14).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(15).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(16).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(17).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(18).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

        Dim vcntt As Integer
        Dim vcol As Integer
        ' Each dtMain entry names a grid row. A positive pno1 (Total and GTotal rows) colours
        ' PARTY / PRODUCT, BATCH NAME and IN QTY to OUT TOTAL, and also BALANCE except on the last
        ' entry. Other entries, the product headers, colour only the two name cells.
        If dtMain.Rows.Count > 0 Then

            zrw = 0
            vcntt = 0
            While zrw <= dtMain.Rows.Count - 1
                If Val(dtMain.Rows(zrw).Item("pno1").ToString) > 0 Then
                    vcntt = dtMain.Rows(zrw).Item("rwno")
                    myform.dg.Rows(vcntt).Cells(2).Style.BackColor = Color.Yellow
                    myform.dg.Rows(vcntt).Cells(3).Style.BackColor = Color.Yellow
                    ' vcol runs 0 to 9, but only 0 to 7 (cells 4 to 11) and 9 (cell 13, BALANCE)
                    ' are coloured; RATE in cell 12 never is.
                    For vcol = 0 To 9
                        If vcol < 8 Then
                            myform.dg.Rows(vcntt).Cells(vcol + 4).Style.BackColor = Color.Yellow
                        End If

                        ' The last dtMain entry is the GTotal row, whose balance is empty, so its
                        ' BALANCE cell is left uncoloured.
                        If zrw < dtMain.Rows.Count - 1 Then
                            If vcol = 9 Then
                                myform.dg.Rows(vcntt).Cells(vcol + 4).Style.BackColor = Color.Yellow
                            End If
                        End If
                    Next
                Else
                    ' Entries without a positive pno1 point at product headers, where only the
                    ' name and opening cells hold data.
                    vcntt = dtMain.Rows(zrw).Item("rwno")
                    myform.dg.Rows(vcntt).Cells(2).Style.BackColor = Color.Yellow
                    myform.dg.Rows(vcntt).Cells(3).Style.BackColor = Color.Yellow
                End If

                zrw = zrw + 1
            End While

        End If

        ' Columns are removed from the highest index down so each RemoveAt still finds its column
        ' in place. This drops ttype, csno, pno1, Company and product, which the walk needed but
        ' the report does not show.
        myform.dg.Columns.RemoveAt(23)
        myform.dg.Columns.RemoveAt(22)
        myform.dg.Columns.RemoveAt(21)
        myform.dg.Columns.RemoveAt(20)
        myform.dg.Columns.RemoveAt(19)

        ' The progress display and the connection are closed here or at one of the three early
        ' exits; these are the only ways out of the method.
        JK_CloseProgressbar()
        n_cn.Close()
        dt_Main = Nothing
        dt_outward = Nothing
        dt_KMP_OPNG = Nothing
        dt_prodlist = Nothing
        dt2 = Nothing
        dt_MainChk = Nothing
        dt_opngstock1 = Nothing
        ' A full collection is forced once the local references are dropped; the bound dt_Main
        ' stays alive through the grid's DataSource.
        System.GC.Collect()

    End Sub

End Class
