Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows.Forms
Partial Public Class ReportEssNet

    Public Sub StockLedgerProduct_old(ByVal myform As Object, ByVal constring As String, ByVal p_Dt1 As String, ByVal p_Dt2 As String, ByRef cdt1 As Date, ByVal cdt2 As Date, ByRef P_TPROD1 As Object, ByVal P_TPROD2 As String, ByVal BATCH_NO As Object _
                                          , ByVal compselec As Object, ByVal showop_In_tot As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        Dim i, processingexist, batchcond_in, sqlstr_in1, sqlstr_in2, sqlstr_out1, sqlstr_out2 As Object
        Dim rowcntr, mainrow, curproduct, prevproduct, grprow, blankrow, totrows, grpproduct, nextproduct, lastproduct, totrow As Object

        Dim partyt As New clsPmsErrorLog
        mdlCommon.pmsConnectionString = constring
        Dim PmsCommonConnection As New OleDbConnection()
        mdlCommon.pmsOpenConnection(PmsCommonConnection)
        myform.dg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Dim convin_word, convout_word, sqlstr_credit, sqlstr_tin, sqlstr_hold, sqlstr_surplus, sqlstr_sale, sqlstr_sample, sqlstr_tout, sqlstr_debit As String
        Dim sqlstr_purret, sqlstr_tinret, sqlstr_breakage, sqlstr_shortage, sqlstr_replin, sqlstr_replout, sqlstr_release, sql, batchtoprint_nm As String
        Dim batchcond_procin, batchcond_procout, batchcond, sqlstr_scha, sqlstr_challan, sqlstr_saleret, sqlstr_toutret, sqlstr_packret As String
        Dim sqlstr_procout, sqlstr_procin, sqlstr_pur, extra_cond As String
        Dim opstk_pno, opng, runbalance As Double
        Dim batchprnt, lnoprt, lno, lnochk, lnoin As Integer
        Dim openstk_code, cur_code, prev_code As Long
        Dim gr_tot_sto_val As Double = 0
        Dim gr_tot_C1 As Integer = 0
        Dim gr_tot_ttl(11), gr_tot_ttlbb(11) As Double
        Dim dont_prnt As Boolean = False
        Dim rsmain As New OleDbDataAdapter
        Dim rstemp As New DataTable
        Dim dt As New DataTable
        Dim dt1pmode As New DataTable
        Dim dtBill As New DataTable
        Dim dtBillTo As New DataTable
        Dim dt1batch As New DataTable
        Dim dt1batchtemp1 As New DataTable
        Dim dt1temp As New DataTable
        Dim dt1param As New DataTable
        Dim dt1party As New DataTable
        Dim dt1Clone As New DataTable
        Dim dt1vat, dtstk As New DataTable
        Dim dtYearmstbks1 As New DataTable
        Dim dtparty As New DataTable

        If letterformat = 0 Then
            myform.dg.Show()
        Else
            myform.dg.Hide()
        End If
        myform.lblGSTR.Text = "Stock Ledger Stock Report From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
        myform.Text = "STOCK LEDGER PRODUCT"

        convin_word = ""
        convout_word = ""
        sql = "SELECT fieldname1, fieldvalue1, filedvalue2 FROM parameter2 WHERE fieldname1 in('ConvInReportWord','ConvOutReportWord')"
        dt = Nothing
        dt = New DataTable
        rsmain.SelectCommand = New OleDbCommand(sql, PmsCommonConnection)
        rsmain.Fill(dt)
        If dt.Rows.Count > 0 Then
            i = 0
            While i <= dt.Rows.Count - 1
                If dt.Rows(i)("fieldname1").ToString() = "ConvInReportWord" Then
                    convin_word = dt.Rows(i)("filedvalue2")
                End If
                If dt.Rows(i)("fieldname1").ToString() = "ConvOutReportWord" Then
                    convout_word = dt.Rows(i)("filedvalue2")
                End If
                i = i + 1
            End While
        End If
        If convin_word = "" Then
            convin_word = "ConIn "
        End If
        If convout_word = "" Then
            convout_word = "ConOut "
        End If
        If Not IsNothing(dt) Then
            dt.Dispose()
        End If

        Dim drrprt As DataRow
        Dim dr(), dr2n(), dr3n(), drprod() As DataRow
        Dim tblrestr(3) As String
        tblrestr(2) = "PROCESSING"
        Dim dtschema As New DataTable
        dtschema = PmsCommonConnection.GetSchema("Tables", tblrestr)
        If dtschema.Rows.Count = 0 Then
            processingexist = False
        Else
            processingexist = True
        End If

        batchprnt = 0
        sql = "select * from parameter"
        dt1param = Nothing
        dt1param = New DataTable
        rsmain = Nothing
        rsmain = New OleDbDataAdapter
        rsmain.SelectCommand = New OleDbCommand(sql, PmsCommonConnection)
        rsmain.Fill(dt1param)
        If dt1param.Rows.Count > 0 Then
            If dt1param.Rows(0)("multidiscount") = True Then
                sql = "select * from parameter2 ORDER BY fieldname1"
                dtstk = Nothing
                dtstk = New DataTable
                rsmain = Nothing
                rsmain = New OleDbDataAdapter
                rsmain.SelectCommand = New OleDbCommand(sql, PmsCommonConnection)
                rsmain.Fill(dtstk)
                i = 0
                While i <= dtstk.Rows.Count - 1
                    If UCase(dtstk.Rows(i)("fieldname1")) = "BATCHTOPRINTMDISC" And dtstk.Rows(i)("FIELDVALUE1") = 1 Then
                        batchprnt = 1
                        If Not IsDBNull(dt1param.Rows(0)("BATCHTOPRINT")) Then
                            batchtoprint_nm = dt1param.Rows(0)("BATCHTOPRINT")
                        Else
                            batchtoprint_nm = "BATCH TO PRINT"
                        End If
                        Exit While
                    End If
                    i = i + 1
                End While
                If Not IsNothing(dtstk) Then
                    dtstk.Dispose()
                End If
            End If
        End If

        lno = 0
        lnoprt = 0
        lno = lno + 1
        lnoprt = lnoprt + 1
        lnoin = 0
        If BATCH_NO <> "" Then
            batchcond = " AND BATCHNO IN (" & BATCH_NO & ") "
            batchcond_procin = " AND processingindetail.BATCHNO IN (" & BATCH_NO & ") "
            batchcond_procout = " AND processingoutdetail.BATCHNO IN (" & BATCH_NO & ") "
            batchcond_in = " AND BATCHNO IN (" & BATCH_NO & ") "
        Else
            batchcond = ""
            batchcond_procout = ""
            batchcond_procin = ""
            batchcond_in = ""
        End If

        JK_Modprogress.JK_ShowProgressbar("Stock Ledger", "Preparing...", myform.dg, 0, 0, "")
        extra_cond = ""
        lnochk = 1
        runbalance = MR_ReturnOpeningStock(openstk_code, cdt1, constring, dt1batch, dt1batchtemp1, dt1temp, "", BATCH_NO)

        If P_TPROD2 = "" Then
            sqlstr_pur = "select purchase.sdate as [DATEE],('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO) as [NOY],party.pname as [PARTY NAME],purchasedetail.batchno as BATCHNAME,val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled)))) as [IN QTY],val(sum(iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree)))) as [IN FREE],val(sum(iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl)))) as [IN RPL],val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled))+iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree))+iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl)))) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((purchasedetail.purchaserate + purchasedetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(purchasedetail.qtybilled*(purchasedetail.purchaserate+purchasedetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,purchasedetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'1' as ttype  from  ( (((purchasedetail inner join purchase on purchasedetail.sno = purchase.sno)left join party on party.pcode=purchase.pcode)left join product on product.pno1=purchasedetail.pno1)left join party as compp on product.company=compp.pcode) where purchase.sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by purchase.sdate,('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO),party.pname ,purchasedetail.batchno, (purchasedetail.purchaserate+ purchasedetail.excise),purchase.remarks,purchasedetail.godownname,PRODDETAIL,product.pname,compp.pname ,Product.pno1,purchase.autoinc  "
            sqlstr_credit = "select credit.creditdate as [DATEE],('CDT-'+ credit.creditno) as [NOY],party.pname as [PARTY NAME],creditdetail.batchno as BATCHNAME,val(sum(creditdetail.quantity)) as [IN QTY],val(sum(creditdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(creditdetail.quantity+creditdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((creditdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(creditdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,creditdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(credit.csno is null,0,credit.csno)) as csno,'1' as ttype  from  ( (((creditdetail inner join credit on creditdetail.creditno = credit.creditno)left join party on party.pcode=credit.pcode)left join product on product.pno1=creditdetail.pno1)left join party as compp on product.company=compp.pcode )  Where credit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & "  and (creditdetail.status='F' ) " & extra_cond & "    group by credit.creditdate ,('CDT-'+ credit.creditno) ,party.pname ,creditdetail.batchno , creditdetail.rate1 ,credit.remarks ,creditdetail.godownname ,product.pname ,compp.pname ,Product.pno1,credit.csno  "
            sqlstr_tin = "select transferin.sdate as [DATEE],('TIN-'+ transferin.sno+'/'+transferin.INVNO) as [NOY],party.pname as [PARTY NAME],transferindetail.batchno as BATCHNAME,val(sum(transferindetail.qtybilled)) as [IN QTY],val(sum(transferindetail.qtyfree)) as [IN FREE],val(sum(transferindetail.qtyrepl)) as [IN RPL],val(sum(qtybilled+qtyfree+qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((transferindetail.purchaserate + transferindetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(transferindetail.qtybilled*(transferindetail.purchaserate+transferindetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,transferindetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'1' as ttype  from  ( (((transferindetail inner join transferin on transferindetail.sno = transferin.sno)left join party on party.pcode=transferin.pcode)left join product on product.pno1=transferindetail.pno1)left join party as compp on product.company=compp.pcode )  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by transferin.sdate,('TIN-'+ transferin.sno+'/'+transferin.INVNO) ,party.pname ,transferindetail.batchno , (transferindetail.purchaserate + transferindetail.excise) ,transferin.remarks ,transferindetail.godownname ,PRODDETAIL,product.pname,compp.pname ,Product.pno1,transferin.autoinc   "
            sqlstr_surplus = "select SURPLUS.invdate as [DATEE],'SURPLUS-' + STR(SURPLUS.invno) as [NOY],party.pname as [PARTY NAME],SURPLUSdetail.batchno as BATCHNAME,val(sum(SURPLUSdetail.quantity)) as [IN QTY],val(sum(SURPLUSdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((SURPLUSdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SURPLUSdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,surplusdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype  from  ( (((SURPLUSdetail inner join SURPLUS on SURPLUSdetail.invno = SURPLUS.invno)left join party on party.pcode=SURPLUS.pcode)left join product on product.pno1=SURPLUSdetail.pno1)left join party as compp on product.company=compp.pcode  )  Where SURPLUS.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by SURPLUS.invdate ,('SURPLUS-' + STR(SURPLUS.invno)) ,party.pname ,SURPLUSdetail.batchno , (SURPLUSdetail.rate) ,SURPLUS.remarks ,surplusdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_challan = "select CHALLAN.INVDATE as [DATEE],'CH-' + STR(CHALLAN.SNO) as [NOY],party.pname as [PARTY NAME],CHALLANdetail.batchno as BATCHNAME,val(sum(CHALLANdetail.qtybilled)) as [IN QTY],val(sum(CHALLANdetail.qtyfree)) as [IN FREE],val(sum(challandetail.qtyrepl)) as [IN RPL],val(sum(qtybilled+qtyfree+qtyrepl-convqty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((challandetail.actualrate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(CHALLANdetail.total),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,challandetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(CHALLAN.autoinc is null,0,CHALLAN.autoinc)) as csno,'1' as ttype  from  ( (((CHALLANdetail inner join CHALLAN on CHALLANdetail.SNO = CHALLAN.SNO)left join party on party.pcode=CHALLAN.pcode)left join product on product.pno1=CHALLANdetail.pno1)left join party as compp on product.company=compp.pcode )  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and convert=false  " & extra_cond & "    group by CHALLAN.INVDATE ,('CH-' + STR(CHALLAN.SNO)) ,party.pname ,CHALLANdetail.batchno  , challandetail.actualrate  ,CHALLAN.remarks  ,challandetail.godownname  ,product.pname  ,compp.pname ,Product.pno1,CHALLAN.autoinc   "
            sqlstr_saleret = "select SALE.INVDATE as [DATEE],'SALE R-' + SALE.INVNO as [NOY],party.pname as [PARTY NAME],salesreturndetail.batchno as BATCHNAME,val(sum(salesreturndetail.quantity)) as [IN QTY],val(sum(salesreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((salesreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(salesreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,salesreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1 ,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'1' as ttype from  ( (((salesreturndetail inner join SALE on salesreturndetail.creditno = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=salesreturndetail.pno1)left join party as compp on product.company=compp.pcode )  Where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select sale.invno from sale  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (salesreturndetail.status='F' )) " & extra_cond & "    group by SALE.INVDATE ,('SALE R-' + SALE.INVNO) ,party.pname ,salesreturndetail.batchno , salesreturndetail.rate1  ,SALE.remarks  ,salesreturndetail.godownname   ,product.pname  ,compp.pname ,Product.pno1,SALE.csno  "
            sqlstr_toutret = "select Transferout.INVDATE as [DATEE],'TOUT R-' + STR(TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],toutreturndetail.batchno as BATCHNAME,val(sum(toutreturndetail.quantity)) as [IN QTY],val(sum(toutreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((toutreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(toutreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TOUTreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(Transferout.csno is null,0,Transferout.csno)) as csno,'1' as ttype  from  ( (((toutreturndetail inner join TRANSFEROUT on toutreturndetail.creditno = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=toutreturndetail.pno1)left join party as compp on product.company=compp.pcode )  Where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select TRANSFEROUT.invno from TRANSFEROUT where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (toutreturndetail.status='F' )) " & extra_cond & "    group by Transferout.INVDATE ,('TOUT R-' + STR(TRANSFEROUT.INVNO)) ,party.pname ,toutreturndetail.batchno , toutreturndetail.rate1  ,TRANSFEROUT.remarks  ,TOUTreturndetail.godownname  ,product.pname ,compp.pname ,Product.pno1,Transferout.csno  "
            sqlstr_replin = "select  REPLACEIN.creditdate as [DATEE],'REPL IN-' + STR(REPLACEIN.creditno) as [NOY],party.pname as [PARTY NAME],REPLACEINdetail.batchno as BATCHNAME,val(sum(REPLACEINdetail.quantity)) as [IN QTY],val(sum(REPLACEINdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((REPLACEINdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEINdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceindetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype  from  ( (((REPLACEINdetail inner join REPLACEIN on REPLACEINdetail.creditno = REPLACEIN.CREDITNO)left join party on party.pcode=REPLACEIN.pcode)left join product on product.pno1=REPLACEINdetail.pno1)left join party as compp on product.company=compp.pcode )  Where creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & "  and (REPLACEINdetail.status='F' ) " & extra_cond & "    group by REPLACEIN.creditdate ,('REPL IN-' + STR(REPLACEIN.creditno)) ,party.pname ,REPLACEINdetail.batchno, REPLACEINdetail.rate1 ,REPLACEIN.remarks,replaceindetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_release = "select  RELEASE.INVDATE as [DATEE],'REL IN-' + STR(RELEASE.INVNO) as [NOY],party.pname as [PARTY NAME],RELEASEdetail.batchno as BATCHNAME,val(sum(RELEASEdetail.quantity)) as [IN QTY],val(sum(RELEASEdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((RELEASEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(RELEASEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,RELEASEdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype  from  ( (((RELEASEdetail inner join RELEASE on RELEASEdetail.INVNO = RELEASE.INVNO)left join party on party.pcode=RELEASE.pcode)left join product on product.pno1=RELEASEdetail.pno1)left join party as compp on product.company=compp.pcode  )  Where RELEASE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by RELEASE.INVDATE ,('REL IN-' + STR(RELEASE.INVNO)) ,party.pname ,RELEASEdetail.batchno , RELEASEdetail.rate ,RELEASE.remarks ,RELEASEdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_packret = "select PACK.INVDATE as [DATEE],'PACK RT-' + STR(PACK.INVNO) as [NOY],party.pname as [PARTY NAME],PACKreturndetail.batchno as BATCHNAME,val(sum(PACKreturndetail.quantity)) as [IN QTY],val(sum(PACKreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((PACKreturndETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PACKreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PackReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'1' as ttype  from  ( (((PACKreturndetail inner join PACK on PACKreturndetail.creditno = PACK.INVNO)left join party on party.pcode=PACK.pcode)left join product on product.pno1=PACKreturndetail.pno1)left join party as compp on product.company=compp.pcode )  Where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select PACK.invno from PACK where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# AND convert=false ) and (PACKreturndetail.status='F' )) " & extra_cond & "    group by PACK.INVDATE ,('PACK RT-' + STR(PACK.INVNO)) ,party.pname ,PACKreturndetail.batchno , PACKreturndETAIL.rate1 ,pack.remarks ,PackReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc  "
            sqlstr_procout = "select  Processing.dateofprocessing as [DATEE],'" & convout_word & "'+ STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingoutdetail.batchno as BATCHNAME,val(sum(processingoutdetail.outpno1qty)) as [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(sum(processingoutdetail.outpno1qty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((processingoutdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingoutdetail.outpno1qty*processingoutdetail.rate),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,processingoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype  from  ( ((processingoutdetail inner join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingoutdetail.outpno1)left join party as compp on product.company=compp.pcode )  Where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & extra_cond & " " & batchcond_procout & " group by Processing.dateofprocessing ,('" & convout_word & "'+ STR(processing.processingname)) ,processingoutdetail.batchno , processingoutdetail.rate ,PROCESSING.remarks ,processingoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_sale = "select SALE.INVDATE as [DATEE],('SALE-'+ SALE.INVNO) as [NOY],party.pname as [PARTY NAME],SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','') as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SALEdetail.quantity)) as [OUT QTY],val(sum(SALEdetail.freequantity)) as [OUT FREE],val(sum(SALEdetail.repqty)) as [OUT RPL],val(sum(saledetail.quantity+SALEDETAIL.freequantity+saledetail.repqty)) AS [OUT TOTAL], Format((SALEdetail.rate + SALEdetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SALEdetail.quantity*(SALEdetail.RATE+SALEdetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,saledetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'2' as ttype  from  ( (((SALEdetail inner join SALE on SALEdetail.INVNO = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=SALEdetail.pno1)left join party as compp on product.company=compp.pcode )  Where sale.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by SALE.INVDATE ,('SALE-'+ SALE.INVNO) ,party.pname ,(SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','')) , (SALEdetail.rate + SALEdetail.excise) ,SALE.remarks ,saledetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,SALE.csno  "
            sqlstr_sample = "select SAMPLE.INVDATE as [DATEE],'SAMPLE-' & SAMPLE.INVNO as [NOY],party.pname as [PARTY NAME],SAMPLEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SAMPLEdetail.quantity)) as [OUT QTY],val(sum(SAMPLEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity)) AS [OUT TOTAL], Format((SAMPLEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SAMPLEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,sampledetail.godownname AS GODOWN,'' as batchtoprint,'' as PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SAMPLE.csno is null,0,SAMPLE.csno)) as csno,'2' as ttype  from  ( (((SAMPLEdetail inner join SAMPLE on SAMPLEdetail.INVNO = SAMPLE.INVNO)left join party on party.pcode=SAMPLE.pcode)left join product on product.pno1=SAMPLEdetail.pno1)left join party as compp on product.company=compp.pcode )  Where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (SAMPLE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# )  " & extra_cond & "    group by SAMPLE.INVDATE ,('SAMPLE-' & SAMPLE.INVNO) ,party.pname ,SAMPLEdetail.batchno , SAMPLEdetail.rate ,SAMPLE.remarks ,sampledetail.godownname ,product.pname ,compp.pname ,Product.pno1,SAMPLE.csno  "
            sqlstr_tout = "select TRANSFEROUT.INVDATE as [DATEE],('TOUT-'+ TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],TRANSFEROUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TRANSFEROUTdetail.quantity)) as [OUT QTY],val(sum(TRANSFEROUTdetail.freequantity)) as [OUT FREE],val(sum(TRANSFEROUTdetail.repqty)) as [OUT RPL],val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTDETAIL.freequantity+TRANSFEROUTdetail.repqty)) AS [OUT TOTAL], Format((TRANSFEROUTdetail.RATE),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TRANSFEROUTdetail.quantity*(TRANSFEROUTdetail.RATE)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TRANSFEROUTdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFEROUT.csno is null,0,TRANSFEROUT.csno)) as csno,'2' as ttype  from  ( (((TRANSFEROUTdetail inner join TRANSFEROUT on TRANSFEROUTdetail.INVNO = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=TRANSFEROUTdetail.pno1)left join party as compp on product.company=compp.pcode )  Where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by TRANSFEROUT.INVDATE ,('TOUT-'+ TRANSFEROUT.INVNO) ,party.pname ,TRANSFEROUTdetail.batchno , TRANSFEROUTdetail.RATE ,TRANSFEROUT.remarks ,TRANSFEROUTdetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,TRANSFEROUT.csno  "
            sqlstr_debit = "select DEBIT.creditdate as [DATEE],('DBT-'+ DEBIT.creditno) as [NOY],party.pname as [PARTY NAME],DEBITdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(DEBITdetail.quantity)) as [OUT QTY],val(sum(DEBITdetail.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree)) AS [OUT TOTAL], Format((DEBITdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(DEBITdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,debitdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(DEBIT.csno is null,0,DEBIT.csno)) as csno,'2' as ttype  from  ( (((DEBITdetail inner join DEBIT on debitdetail.creditno = DEBIT.creditno)left join party on party.pcode=DEBIT.pcode)left join product on product.pno1=DEBITdetail.pno1)left join party as compp on product.company=compp.pcode )  Where debit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & "  and (debitdetail.status='F' ) " & extra_cond & "    group by DEBIT.creditdate ,('DBT-'+ DEBIT.creditno),party.pname ,DEBITdetail.batchno , DEBITdetail.rate1 ,DEBIT.remarks ,debitdetail.godownname ,product.pname ,compp.pname ,Product.pno1,DEBIT.csno  "
            sqlstr_breakage = "select BREAKAGE.invdate as [DATEE],'BREAKAGE-' + STR(BREAKAGE.invno) as [NOY],party.pname as [PARTY NAME],BREAKAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(BREAKAGEdetail.quantity)) as [OUT QTY],val(sum(BREAKAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity)) AS [OUT TOTAL], Format((BREAKAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(BREAKAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,breakagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype  from  ( (((BREAKAGEdetail inner join BREAKAGE on BREAKAGEdetail.invno = BREAKAGE.invno)left join party on party.pcode=BREAKAGE.pcode)left join product on product.pno1=BREAKAGEdetail.pno1)left join party as compp on product.company=compp.pcode )  Where BREAKAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by BREAKAGE.invdate ,('BREAKAGE-' + STR(BREAKAGE.invno)) ,party.pname ,BREAKAGEdetail.batchno , BREAKAGEdetail.rate ,BREAKAGE.remarks ,breakagedetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_shortage = "select SHORTAGE.invdate as [DATEE],'SHORTAGE-' + STR(SHORTAGE.invno) as [NOY],party.pname as [PARTY NAME],SHORTAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SHORTAGEdetail.quantity)) as [OUT QTY],val(sum(SHORTAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity)) AS [OUT TOTAL], Format((SHORTAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SHORTAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,shortagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype  from  ( (((SHORTAGEdetail inner join SHORTAGE on SHORTAGEdetail.invno = SHORTAGE.invno)left join party on party.pcode=SHORTAGE.pcode)left join product on product.pno1=SHORTAGEdetail.pno1)left join party as compp on product.company=compp.pcode  )  Where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and ((SHORTAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) ) " & extra_cond & "    group by SHORTAGE.invdate ,('SHORTAGE-' + STR(SHORTAGE.invno)) ,party.pname ,SHORTAGEdetail.batchno , SHORTAGEdetail.rate ,SHORTAGE.remarks ,shortagedetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_scha = "select  PACK.INVDATE as [DATEE],'SCHA-' + STR(pack.INVNO) as [NOY],party.pname as [PARTY NAME],packdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(packdetail.quantity)) as [OUT QTY],val(sum(packdetail.freequantity)) as [OUT FREE],val(sum(repqty)) as [OUT RPL],val(sum(quantity+freequantity+repqty-convqty)) AS [OUT TOTAL],Format((packdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(packdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,packdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'2' as ttype from  ( (((packdetail inner join pack on packdetail.INVNO = pack.INVNO)left join party on party.pcode=pack.pcode)left join product on product.pno1=packdetail.pno1)left join party as compp on product.company=compp.pcode )  Where PACK.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and convert=false and Convert_Tout=false  " & extra_cond & "    group by PACK.INVDATE ,('SCHA-' + STR(pack.INVNO)) ,party.pname ,packdetail.batchno , packdetail.rate ,pack.remarks ,packdetail.godownname ,batchtoprint2 ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc  "
            sqlstr_hold = "select hold.invdate as [DATEE],'HOLD-' + STR(hold.invno) as [NOY],party.pname as [PARTY NAME],holddetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(holddetail.quantity)) as [OUT QTY],val(sum(holddetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(holddetail.quantity+holddetail.freequantity)) AS [OUT TOTAL], Format((holddetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(holddetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,holddetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype  from  ( (((holddetail inner join hold on holddetail.invno = hold.invno)left join party on party.pcode=hold.pcode)left join product on product.pno1=holddetail.pno1)left join party as compp on product.company=compp.pcode )  Where hold.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by hold.invdate ,('HOLD-' + STR(hold.invno)) ,party.pname ,holddetail.batchno , holddetail.rate ,hold.remarks ,holddetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_purret = "select PURCHASE.INVDATE as [DATEE],'PUR R-' + STR(PURCHASE.sno) as [NOY],party.pname as [PARTY NAME],PURRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(PURRETURNDETAIL.quantity)) as [OUT QTY],val(sum(PURRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((PURRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PURRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PurReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PURCHASE.autoinc is null,0,PURCHASE.autoinc)) as csno,'2' as ttype   from  ( (((PURRETURNDETAIL inner join PURCHASE on PURRETURNDETAIL.creditno = PURCHASE.sno)left join party on party.pcode=PURCHASE.pcode)left join product on product.pno1=PURRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode )  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (PURRETURNDETAIL.status='F' ) " & extra_cond & "    group by PURCHASE.INVDATE ,'PUR R-' + STR(PURCHASE.sno) ,party.pname ,PURRETURNDETAIL.batchno , PURRETURNDETAIL.rate1 ,PURCHASE.remarks ,PurReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PURCHASE.autoinc  "
            sqlstr_tinret = "select TRANSFERIN.INVDATE as [DATEE],'TIN R-' + STR(TRANSFERIN.sno) as [NOY],party.pname as [PARTY NAME],TINRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TINRETURNDETAIL.quantity)) as [OUT QTY],val(sum(TINRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((TINRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TINRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TINReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFERIN.autoinc is null,0,TRANSFERIN.autoinc)) as csno,'2' as ttype  from  ( (((TINRETURNDETAIL inner join TRANSFERIN on TINRETURNDETAIL.creditno = TRANSFERIN.sno)left join party on party.pcode=TRANSFERIN.pcode)left join product on product.pno1=TINRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode )  Where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & "  and (TINRETURNDETAIL.status='F' ) " & extra_cond & "    group by TRANSFERIN.INVDATE,('TIN R-' + STR(TRANSFERIN.sno)) ,party.pname ,TINRETURNDETAIL.batchno , TINRETURNDETAIL.rate1 ,TRANSFERIN.remarks ,TINReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,TRANSFERIN.autoinc  "
            sqlstr_replout = "select REPLACEOUT.INVDATE as [DATEE],'REPL OUT-' + STR(REPLACEOUT.INVNO) as [NOY],party.pname as [PARTY NAME],REPLACEOUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(REPLACEOUTdetail.quantity)) as [OUT QTY],val(sum(REPLACEOUTdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(REPLACEOUTdetail.quantity+replaceoutdetail.freequantity)) AS [OUT TOTAL], Format((REPLACEOUTdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEOUTdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype  from  ( (((REPLACEOUTdetail inner join REPLACEOUT on REPLACEOUTdetail.INVNO = REPLACEOUT.INVNO)left join party on party.pcode=REPLACEOUT.pcode)left join product on product.pno1=REPLACEOUTdetail.pno1)left join party as compp on product.company=compp.pcode  )  Where REPLACEOUT.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & extra_cond & "    group by REPLACEOUT.INVDATE ,('REPL OUT-' + STR(REPLACEOUT.INVNO)) ,party.pname ,REPLACEOUTdetail.batchno , REPLACEOUTdetail.rate ,REPLACEOUT.remarks ,replaceoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
            sqlstr_procin = "select Processing.dateofprocessing as [DATEE],'" & convin_word & "' + STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingINdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(processingINdetail.INpno1qty)) as [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(sum(processingINdetail.INpno1qty)) AS [OUT TOTAL], Format((processingINdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingINdetail.INpno1qty*processingINdetail.rate),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,processingINdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype  from  ( ((processingINdetail inner join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingINdetail.INpno1)left join party as compp on product.company=compp.pcode )  Where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & extra_cond & " " & batchcond_procin & " group by Processing.dateofprocessing ,('" & convin_word & "' + STR(processing.processingname)) ,processingINdetail.batchno , processingINdetail.rate ,PROCESSING.remarks ,processingINdetail.godownname ,product.pname ,compp.pname ,Product.pno1  "
        Else
            sqlstr_pur = "select  purchase.sdate as [DATEE],('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO) as [NOY],party.pname as [PARTY NAME],purchasedetail.batchno as BATCHNAME,val(sum(purchasedetail.qtybilled)) as [IN QTY],val(sum(purchasedetail.qtyfree)) as [IN FREE],val(sum(purchasedetail.qtyrepl)) as [IN RPL],val(sum(qtybilled+qtyfree+qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((purchasedetail.purchaserate + purchasedetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(purchasedetail.qtybilled*(purchasedetail.purchaserate+purchasedetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,purchasedetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'1' as ttype from  ( (((purchasedetail inner join purchase on purchasedetail.sno = purchase.sno)left join party on party.pcode=purchase.pcode)left join product on product.pno1=purchasedetail.pno1)left join party as compp on product.company=compp.pcode) where purchase.sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")   group by purchase.sdate,('PUR-'+ purchase.sno+'/'+PURCHASE.INVNO),party.pname ,purchasedetail.batchno, (purchasedetail.purchaserate+ purchasedetail.excise),purchase.remarks,purchasedetail.godownname,PRODDETAIL,product.pname,compp.pname ,Product.pno1,purchase.autoinc  "
            sqlstr_credit = "select  credit.creditdate as [DATEE],('CDT-'+ credit.creditno) as [NOY],party.pname as [PARTY NAME],creditdetail.batchno as BATCHNAME,val(sum(creditdetail.quantity)) as [IN QTY],val(sum(creditdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(creditdetail.quantity+creditdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((creditdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(creditdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,creditdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(credit.csno is null,0,credit.csno)) as csno,'1' as ttype from  ( (((creditdetail inner join credit on creditdetail.creditno = credit.creditno)left join party on party.pcode=credit.pcode)left join product on product.pno1=creditdetail.pno1)left join party as compp on product.company=compp.pcode) where credit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by credit.creditdate ,('CDT-'+ credit.creditno) ,party.pname ,creditdetail.batchno , creditdetail.rate1 ,credit.remarks ,creditdetail.godownname ,product.pname ,compp.pname ,Product.pno1,credit.csno "
            sqlstr_tin = "select  transferin.sdate as [DATEE],('TIN-'+ transferin.sno+'/'+transferin.INVNO) as [NOY],party.pname as [PARTY NAME],transferindetail.batchno as BATCHNAME,val(sum(transferindetail.qtybilled)) as [IN QTY],val(sum(transferindetail.qtyfree)) as [IN FREE],val(sum(transferindetail.qtyrepl)) as [IN RPL],val(sum(qtybilled+qtyfree+qtyrepl)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((transferindetail.purchaserate + transferindetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(transferindetail.qtybilled*(transferindetail.purchaserate+transferindetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,transferindetail.godownname AS GODOWN,'' as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'1' as ttype from  ( (((transferindetail inner join transferin on transferindetail.sno = transferin.sno)left join party on party.pcode=transferin.pcode)left join product on product.pno1=transferindetail.pno1)left join party as compp on product.company=compp.pcode) where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by transferin.sdate,('TIN-'+ transferin.sno+'/'+transferin.INVNO) ,party.pname ,transferindetail.batchno , (transferindetail.purchaserate + transferindetail.excise) ,transferin.remarks ,transferindetail.godownname ,PRODDETAIL,product.pname,compp.pname ,Product.pno1,transferin.autoinc  "
            sqlstr_surplus = "select  SURPLUS.invdate as [DATEE],'SURPLUS-' + STR(SURPLUS.invno) as [NOY],party.pname as [PARTY NAME],SURPLUSdetail.batchno as BATCHNAME,val(sum(SURPLUSdetail.quantity)) as [IN QTY],val(sum(SURPLUSdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((SURPLUSdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SURPLUSdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,surplusdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype from  ( (((SURPLUSdetail inner join SURPLUS on SURPLUSdetail.invno = SURPLUS.invno)left join party on party.pcode=SURPLUS.pcode)left join product on product.pno1=SURPLUSdetail.pno1)left join party as compp on product.company=compp.pcode)  where SURPLUS.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by SURPLUS.invdate ,('SURPLUS-' + STR(SURPLUS.invno)) ,party.pname ,SURPLUSdetail.batchno , (SURPLUSdetail.rate) ,SURPLUS.remarks ,surplusdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_challan = "select  CHALLAN.INVDATE as [DATEE],'CH-' + STR(CHALLAN.SNO) as [NOY],party.pname as [PARTY NAME],CHALLANdetail.batchno as BATCHNAME,val(sum(CHALLANdetail.qtybilled)) as [IN QTY],val(sum(CHALLANdetail.qtyfree)) as [IN FREE],val(sum(challandetail.qtyrepl)) as [IN RPL],val(sum(qtybilled+qtyfree+qtyrepl-convqty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((challandetail.actualrate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(CHALLANdetail.total),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,challandetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(CHALLAN.autoinc is null,0,CHALLAN.autoinc)) as csno,'1' as ttype from  ( (((CHALLANdetail inner join CHALLAN on CHALLANdetail.SNO = CHALLAN.SNO)left join party on party.pcode=CHALLAN.pcode)left join product on product.pno1=CHALLANdetail.pno1)left join party as compp on product.company=compp.pcode) where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and convert=false AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by CHALLAN.INVDATE ,('CH-' + STR(CHALLAN.SNO)) ,party.pname ,CHALLANdetail.batchno  , challandetail.actualrate  ,CHALLAN.remarks  ,challandetail.godownname  ,product.pname  ,compp.pname ,Product.pno1,CHALLAN.autoinc "
            sqlstr_saleret = "select  SALE.INVDATE as [DATEE],'SALE R-' + SALE.INVNO as [NOY],party.pname as [PARTY NAME],salesreturndetail.batchno as BATCHNAME,val(sum(salesreturndetail.quantity)) as [IN QTY],val(sum(salesreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((salesreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(salesreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,salesreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'1' as ttype from  (( ((salesreturndetail inner join SALE on salesreturndetail.creditno = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=salesreturndetail.pno1)left join party as compp on product.company=compp.pcode) where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select sale.invno from  sale where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (salesreturndetail.status='F' ))" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by SALE.INVDATE ,('SALE R-' + SALE.INVNO) ,party.pname ,salesreturndetail.batchno , salesreturndetail.rate1  ,SALE.remarks  ,salesreturndetail.godownname   ,product.pname  ,compp.pname ,Product.pno1,SALE.csno "
            sqlstr_toutret = "select  Transferout.INVDATE as [DATEE],'TOUT R-' + STR(TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],toutreturndetail.batchno as BATCHNAME,val(sum(toutreturndetail.quantity)) as [IN QTY],val(sum(toutreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((toutreturndetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(toutreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TOUTreturndetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(Transferout.csno is null,0,Transferout.csno)) as csno,'1' as ttype from  (( ((toutreturndetail inner join TRANSFEROUT on toutreturndetail.creditno = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=toutreturndetail.pno1)left join party as compp on product.company=compp.pcode) where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select TRANSFEROUT.invno from TRANSFEROUT where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (toutreturndetail.status='F' ))" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by Transferout.INVDATE ,('TOUT R-' + STR(TRANSFEROUT.INVNO)) ,party.pname ,toutreturndetail.batchno , toutreturndetail.rate1  ,TRANSFEROUT.remarks  ,TOUTreturndetail.godownname  ,product.pname ,compp.pname ,Product.pno1,Transferout.csno "
            sqlstr_replin = "select  REPLACEIN.creditdate as [DATEE],'REPL IN-' + STR(REPLACEIN.creditno) as [NOY],party.pname as [PARTY NAME],REPLACEINdetail.batchno as BATCHNAME,val(sum(REPLACEINdetail.quantity)) as [IN QTY],val(sum(REPLACEINdetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((REPLACEINdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEINdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceindetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype from  ( (((REPLACEINdetail inner join REPLACEIN on REPLACEINdetail.creditno = REPLACEIN.CREDITNO)left join party on party.pcode=REPLACEIN.pcode)left join product on product.pno1=REPLACEINdetail.pno1)left join party as compp on product.company=compp.pcode) where creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (REPLACEINdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by REPLACEIN.creditdate ,('REPL IN-' + STR(REPLACEIN.creditno)) ,party.pname ,REPLACEINdetail.batchno, REPLACEINdetail.rate1 ,REPLACEIN.remarks,replaceindetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_release = "select  RELEASE.INVDATE as [DATEE],'REL IN-' + STR(RELEASE.INVNO) as [NOY],party.pname as [PARTY NAME],RELEASEdetail.batchno as BATCHNAME,val(sum(RELEASEdetail.quantity)) as [IN QTY],val(sum(RELEASEdetail.freequantity)) as [IN FREE],val(0) as  [IN RPL],val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((RELEASEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(RELEASEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,RELEASEdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype from  (( ((RELEASEdetail inner join RELEASE on RELEASEdetail.INVNO = RELEASE.INVNO)left join party on party.pcode=RELEASE.pcode)left join product on product.pno1=RELEASEdetail.pno1)left join party as compp on product.company=compp.pcode)  where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by RELEASE.INVDATE ,('REL IN-' + STR(RELEASE.INVNO)) ,party.pname ,RELEASEdetail.batchno , RELEASEdetail.rate ,RELEASE.remarks ,RELEASEdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_packret = "select  PACK.INVDATE as [DATEE],'PACK RT-' + STR(PACK.INVNO) as [NOY],party.pname as [PARTY NAME],PACKreturndetail.batchno as BATCHNAME,val(sum(PACKreturndetail.quantity)) as [IN QTY],val(sum(PACKreturndetail.quantityfree)) as [IN FREE],val(0) as  [IN RPL],val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((PACKreturndETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PACKreturndetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PackReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'1' as ttype from  (( ((PACKreturndetail inner join PACK on PACKreturndetail.creditno = PACK.INVNO)left join party on party.pcode=PACK.pcode)left join product on product.pno1=PACKreturndetail.pno1)left join party as compp on product.company=compp.pcode) where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (creditno in (select PACK.invno from PACK where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) and (PACKreturndetail.status='F' ))" & " AND PACK.PCODE IN (" & P_TPROD2 & ")   group by PACK.INVDATE ,('PACK RT-' + STR(PACK.INVNO)) ,party.pname ,PACKreturndetail.batchno , PACKreturndETAIL.rate1 ,pack.remarks ,PackReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc "
            sqlstr_procout = "select  Processing.dateofprocessing as [DATEE],'" & convout_word & "'+ STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingoutdetail.batchno as BATCHNAME,val(sum(processingoutdetail.outpno1qty)) as [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(sum(processingoutdetail.outpno1qty)) AS [IN TOTAL],val(0) as  [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(0) as  [OUT TOTAL], Format((processingoutdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingoutdetail.outpno1qty*processingoutdetail.rate),'########0.00') as AMT,iif(instr(PROCESSING.remarks,chr(13))>0,LEFT(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13))- 1) + '' + mid(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13)) + 1),PROCESSING.remarks) as REMARKS2,processingoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'1' as ttype from  ( ((processingoutdetail inner join PROCESSING on processingoutdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingoutdetail.outpno1)left join party as compp on product.company=compp.pcode) where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_procout & " group by Processing.dateofprocessing ,('" & convout_word & "'+ STR(processing.processingname)) ,processingoutdetail.batchno , processingoutdetail.rate ,PROCESSING.remarks ,processingoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_sale = "select SALE.INVDATE as [DATEE],('SALE-'+ SALE.INVNO) as [NOY],party.pname as [PARTY NAME],SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','') as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SALEdetail.quantity)) as [OUT QTY],val(sum(SALEdetail.freequantity)) as [OUT FREE],val(sum(SALEdetail.repqty)) as [OUT RPL],val(sum(saledetail.quantity+SALEDETAIL.freequantity+saledetail.repqty)) AS [OUT TOTAL], Format((SALEdetail.rate + SALEdetail.excise),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SALEdetail.quantity*(SALEdetail.RATE+SALEdetail.Excise)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,saledetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SALE.csno is null,0,SALE.csno)) as csno,'2' as ttype from  (( ((SALEdetail inner join SALE on SALEdetail.INVNO = SALE.INVNO)left join party on party.pcode=SALE.pcode)left join product on product.pno1=SALEdetail.pno1)left join party as compp on product.company=compp.pcode) where sale.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by SALE.INVDATE ,('SALE-'+ SALE.INVNO) ,party.pname ,(SALEdetail.batchno +iif(len(rtrim(ltrim(saledetail.batchtoprint)))>0,' ['+ saledetail.batchtoprint +']','')) , (SALEdetail.rate + SALEdetail.excise) ,SALE.remarks ,saledetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,SALE.csno "
            sqlstr_sample = "select SAMPLE.INVDATE as [DATEE],'SAMPLE-' & SAMPLE.INVNO as [NOY],party.pname as [PARTY NAME],SAMPLEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SAMPLEdetail.quantity)) as [OUT QTY],val(sum(SAMPLEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity)) AS [OUT TOTAL], Format((SAMPLEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SAMPLEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,sampledetail.godownname AS GODOWN,'' as batchtoprint,'' as PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(SAmpLE.csno is null,0,SAmpLE.csno)) as csno,'2' as ttype from  ( (((SAMPLEdetail inner join SAMPLE on SAMPLEdetail.INVNO = SAMPLE.INVNO)left join party on party.pcode=SAMPLE.pcode)left join product on product.pno1=SAMPLEdetail.pno1)left join party as compp on product.company=compp.pcode) where (invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#   ) and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by SAMPLE.INVDATE ,('SAMPLE-' & SAMPLE.INVNO) ,party.pname ,SAMPLEdetail.batchno , SAMPLEdetail.rate ,SAMPLE.remarks ,sampledetail.godownname ,product.pname ,compp.pname ,Product.pno1,SAmpLE.csno "
            sqlstr_tout = "select TRANSFEROUT.INVDATE as [DATEE],('TOUT-'+ TRANSFEROUT.INVNO) as [NOY],party.pname as [PARTY NAME],TRANSFEROUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TRANSFEROUTdetail.quantity)) as [OUT QTY],val(sum(TRANSFEROUTdetail.freequantity)) as [OUT FREE],val(sum(TRANSFEROUTdetail.repqty)) as [OUT RPL],val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTDETAIL.freequantity+TRANSFEROUTdetail.repqty)) AS [OUT TOTAL], Format((TRANSFEROUTdetail.RATE),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TRANSFEROUTdetail.quantity*(TRANSFEROUTdetail.RATE)),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TRANSFEROUTdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(TRANSFEROUT.csno is null,0,TRANSFEROUT.csno)) as csno,'2' as ttype from  (( ((TRANSFEROUTdetail inner join TRANSFEROUT on TRANSFEROUTdetail.INVNO = TRANSFEROUT.INVNO)left join party on party.pcode=TRANSFEROUT.pcode)left join product on product.pno1=TRANSFEROUTdetail.pno1)left join party as compp on product.company=compp.pcode) where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by TRANSFEROUT.INVDATE ,('TOUT-'+ TRANSFEROUT.INVNO) ,party.pname ,TRANSFEROUTdetail.batchno , TRANSFEROUTdetail.RATE ,TRANSFEROUT.remarks ,TRANSFEROUTdetail.godownname ,batchtoprint2 ,PRODDETAIL,product.pname ,compp.pname ,Product.pno1,TRANSFEROUT.csno "
            sqlstr_debit = "select DEBIT.creditdate as [DATEE],('DBT-'+ DEBIT.creditno) as [NOY],party.pname as [PARTY NAME],DEBITdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(DEBITdetail.quantity)) as [OUT QTY],val(sum(DEBITdetail.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree)) AS [OUT TOTAL], Format((DEBITdetail.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(DEBITdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,debitdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(DEBIT.csno is null,0,DEBIT.csno)) as csno,'2' as ttype from  ( (((DEBITdetail inner join DEBIT on debitdetail.creditno = DEBIT.creditno)left join party on party.pcode=DEBIT.pcode)left join product on product.pno1=DEBITdetail.pno1)left join party as compp on product.company=compp.pcode) where debit.creditdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (debitdetail.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by DEBIT.creditdate ,('DBT-'+ DEBIT.creditno),party.pname ,DEBITdetail.batchno , DEBITdetail.rate1 ,DEBIT.remarks ,debitdetail.godownname ,product.pname ,compp.pname ,Product.pno1,DEBIT.csno "
            sqlstr_breakage = "select BREAKAGE.invdate as [DATEE],'BREAKAGE-' + STR(BREAKAGE.invno) as [NOY],party.pname as [PARTY NAME],BREAKAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(BREAKAGEdetail.quantity)) as [OUT QTY],val(sum(BREAKAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity)) AS [OUT TOTAL], Format((BREAKAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(BREAKAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,breakagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype from  (( ((BREAKAGEdetail inner join BREAKAGE on BREAKAGEdetail.invno = BREAKAGE.invno)left join party on party.pcode=BREAKAGE.pcode)left join product on product.pno1=BREAKAGEdetail.pno1)left join party as compp on product.company=compp.pcode) where BREAKAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND BREAKAGE.PCODE IN (" & P_TPROD2 & ")  group by BREAKAGE.invdate ,('BREAKAGE-' + STR(BREAKAGE.invno)) ,party.pname ,BREAKAGEdetail.batchno , BREAKAGEdetail.rate ,BREAKAGE.remarks ,breakagedetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_shortage = "select SHORTAGE.invdate as [DATEE],'SHORTAGE-' + STR(SHORTAGE.invno) as [NOY],party.pname as [PARTY NAME],SHORTAGEdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(SHORTAGEdetail.quantity)) as [OUT QTY],val(sum(SHORTAGEdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity)) AS [OUT TOTAL], Format((SHORTAGEdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(SHORTAGEdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,shortagedetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype from  (( ((SHORTAGEdetail inner join SHORTAGE on SHORTAGEdetail.invno = SHORTAGE.invno)left join party on party.pcode=SHORTAGE.pcode)left join product on product.pno1=SHORTAGEdetail.pno1)left join party as compp on product.company=compp.pcode)  where product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and ((SHORTAGE.invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "#  ) )" & " AND SHORTAGE.PCODE IN (" & P_TPROD2 & ")  group by SHORTAGE.invdate ,('SHORTAGE-' + STR(SHORTAGE.invno)) ,party.pname ,SHORTAGEdetail.batchno , SHORTAGEdetail.rate ,SHORTAGE.remarks ,shortagedetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_scha = "select PACK.INVDATE as [DATEE],'SCHA-' + STR(pack.INVNO) as [NOY],party.pname as [PARTY NAME],packdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(packdetail.quantity)) as [OUT QTY],val(sum(packdetail.freequantity)) as [OUT FREE],val(sum(repqty)) as [OUT RPL],val(sum(quantity+freequantity+repqty-convqty)) AS [OUT TOTAL],Format((packdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(packdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,packdetail.godownname AS GODOWN,batchtoprint2 as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(PACK.autoinc is null,0,PACK.autoinc)) as csno,'2' as ttype from  ( (((packdetail inner join pack on packdetail.INVNO = pack.INVNO)left join party on party.pcode=pack.pcode)left join product on product.pno1=packdetail.pno1)left join party as compp on product.company=compp.pcode) where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and convert=false and Convert_Tout=false AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by PACK.INVDATE ,('SCHA-' + STR(pack.INVNO)) ,party.pname ,packdetail.batchno , packdetail.rate ,pack.remarks ,packdetail.godownname ,batchtoprint2 ,product.pname ,compp.pname ,Product.pno1,PACK.autoinc "
            sqlstr_hold = "select hold.invdate as [DATEE],'HOLD-' + STR(hold.invno) as [NOY],party.pname as [PARTY NAME],holddetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(holddetail.quantity)) as [OUT QTY],val(sum(holddetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(holddetail.quantity+holddetail.freequantity)) AS [OUT TOTAL], Format((holddetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(holddetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,holddetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype from  ( (((holddetail inner join hold on holddetail.invno = hold.invno)left join party on party.pcode=hold.pcode)left join product on product.pno1=holddetail.pno1)left join party as compp on product.company=compp.pcode) where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND HOLD.PCODE IN (" & P_TPROD2 & ")  group by hold.invdate ,('HOLD-' + STR(hold.invno)) ,party.pname ,holddetail.batchno , holddetail.rate ,hold.remarks ,holddetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_purret = "select PURCHASE.INVDATE as [DATEE],'PUR R-' + STR(PURCHASE.sno) as [NOY],party.pname as [PARTY NAME],PURRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(PURRETURNDETAIL.quantity)) as [OUT QTY],val(sum(PURRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((PURRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(PURRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,PurReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(purchase.autoinc is null,0,purchase.autoinc)) as csno,'2' as ttype from  ( (((PURRETURNDETAIL inner join PURCHASE on PURRETURNDETAIL.creditno = PURCHASE.sno)left join party on party.pcode=PURCHASE.pcode)left join product on product.pno1=PURRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode) where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (PURRETURNDETAIL.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by PURCHASE.INVDATE ,'PUR R-' + STR(PURCHASE.sno) ,party.pname ,PURRETURNDETAIL.batchno , PURRETURNDETAIL.rate1 ,PURCHASE.remarks ,PurReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,purchase.autoinc  "
            sqlstr_tinret = "select TRANSFERIN.INVDATE as [DATEE],'TIN R-' + STR(TRANSFERIN.sno) as [NOY],party.pname as [PARTY NAME],TINRETURNDETAIL.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(TINRETURNDETAIL.quantity)) as [OUT QTY],val(sum(TINRETURNDETAIL.quantityfree)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree)) AS [OUT TOTAL], Format((TINRETURNDETAIL.rate1),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(TINRETURNDETAIL.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,TINReturnDetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,val(iif(transferin.autoinc is null,0,transferin.autoinc)) as csno,'2' as ttype from  ( (((TINRETURNDETAIL inner join TRANSFERIN on TINRETURNDETAIL.creditno = TRANSFERIN.sno)left join party on party.pcode=TRANSFERIN.pcode)left join product on product.pno1=TINRETURNDETAIL.pno1)left join party as compp on product.company=compp.pcode) where sdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " and (TINRETURNDETAIL.status='F' )" & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by TRANSFERIN.INVDATE,('TIN R-' + STR(TRANSFERIN.sno)) ,party.pname ,TINRETURNDETAIL.batchno , TINRETURNDETAIL.rate1 ,TRANSFERIN.remarks ,TINReturnDetail.godownname ,product.pname ,compp.pname ,Product.pno1,transferin.autoinc "
            sqlstr_replout = "select REPLACEOUT.INVDATE as [DATEE],'REPL OUT-' + STR(REPLACEOUT.INVNO) as [NOY],party.pname as [PARTY NAME],REPLACEOUTdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(REPLACEOUTdetail.quantity)) as [OUT QTY],val(sum(REPLACEOUTdetail.freequantity)) as [OUT FREE],val(0) as  [OUT RPL],val(sum(REPLACEOUTdetail.quantity+replaceoutdetail.freequantity)) AS [OUT TOTAL], Format((REPLACEOUTdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(REPLACEOUTdetail.amount),'########0.00') as AMT,iif(instr(remarks,chr(13))>0,'',remarks) as REMARKS2,replaceoutdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype from  ( (((REPLACEOUTdetail inner join REPLACEOUT on REPLACEOUTdetail.INVNO = REPLACEOUT.INVNO)left join party on party.pcode=REPLACEOUT.pcode)left join product on product.pno1=REPLACEOUTdetail.pno1)left join party as compp on product.company=compp.pcode)  where invdate  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_in & " AND PARTY.PCODE IN (" & P_TPROD2 & ")  group by REPLACEOUT.INVDATE ,('REPL OUT-' + STR(REPLACEOUT.INVNO)) ,party.pname ,REPLACEOUTdetail.batchno , REPLACEOUTdetail.rate ,REPLACEOUT.remarks ,replaceoutdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
            sqlstr_procin = "select Processing.dateofprocessing as [DATEE],'" & convin_word & "' + STR(processing.processingname) as [NOY],'' as [PARTY NAME],processingINdetail.batchno as BATCHNAME,val(0) as  [IN QTY],val(0) as  [IN FREE],val(0) as  [IN RPL],val(0) as  [IN TOTAL],val(sum(processingINdetail.INpno1qty)) as [OUT QTY],val(0) as  [OUT FREE],val(0) as  [OUT RPL],val(sum(processingINdetail.INpno1qty)) AS [OUT TOTAL], Format((processingINdetail.rate),'########0.00') as [RATEE],'0.00' as  BALANCE, Format(sum(processingINdetail.INpno1qty*processingINdetail.rate),'########0.00') as AMT,iif(instr(PROCESSING.remarks,chr(13))>0,LEFT(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13))- 1) + '' + mid(PROCESSING.remarks, instr(PROCESSING.remarks, chr(13)) + 1),PROCESSING.remarks) as REMARKS2,processingINdetail.godownname AS GODOWN,'' as batchtoprint,'' AS PRODDETAIL,product.pname as product,iif(isnull(compp.pname),'Blank',compp.pname) as Company,product.pno1,0 as csno,'2' as ttype from (((processingINdetail inner join PROCESSING on processingINdetail.processingname = PROCESSING.processingname)left join product on product.pno1=processingINdetail.INpno1)left join party as compp on product.company=compp.pcode) where  PROCESSING.dateofprocessing  between #" & p_Dt1 & "# and #" & p_Dt2 & "# and product.pno1 in (" & P_TPROD1 & ") " & batchcond_procin & " group by Processing.dateofprocessing ,('" & convin_word & "' + STR(processing.processingname)) ,processingINdetail.batchno , processingINdetail.rate ,PROCESSING.remarks ,processingINdetail.godownname ,product.pname ,compp.pname ,Product.pno1 "
        End If

        sqlstr_in1 = sqlstr_pur & vbCr & " Union ALL " & vbCr & sqlstr_credit & vbCr & " Union ALL " & vbCr & sqlstr_tin & vbCr & " Union ALL " & vbCr & sqlstr_surplus & vbCr & " Union ALL " & vbCr & sqlstr_challan & vbCr & " Union ALL " & vbCr & sqlstr_saleret & vbCr & " Union ALL " & vbCr & sqlstr_toutret & vbCr
        dt = Nothing
        dt = New DataTable
        rsmain = Nothing
        rsmain = New OleDbDataAdapter
        rsmain.SelectCommand = New OleDbCommand(sqlstr_in1, PmsCommonConnection)
        rsmain.Fill(dt)

        sqlstr_in2 = sqlstr_replin & vbCr & " Union ALL " & vbCr & sqlstr_release & vbCr & " Union ALL " & vbCr & sqlstr_packret & IIf(processingexist, vbCr & " Union ALL " & vbCr & sqlstr_procout, "")
        dt1pmode = Nothing
        dt1pmode = New DataTable
        rsmain = Nothing
        rsmain = New OleDbDataAdapter
        rsmain.SelectCommand = New OleDbCommand(sqlstr_in2, PmsCommonConnection)
        rsmain.Fill(dt1pmode)
        If JK_Modprogress.JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) Then
            Exit Sub
        End If

        sqlstr_out1 = sqlstr_sale & vbCr & " Union ALL " & vbCr & sqlstr_sample & vbCr & " Union ALL " & vbCr & sqlstr_tout & vbCr & " Union ALL " & vbCr & sqlstr_debit & vbCr & " Union ALL " & vbCr & sqlstr_breakage & vbCr & " Union ALL " & vbCr & sqlstr_shortage & vbCr & " Union ALL " & vbCr & sqlstr_scha
        dtBill = Nothing
        dtBill = New DataTable
        rsmain = Nothing
        rsmain = New OleDbDataAdapter
        rsmain.SelectCommand = New OleDbCommand(sqlstr_out1, PmsCommonConnection)
        rsmain.Fill(dtBill)

        sqlstr_out2 = sqlstr_hold & vbCr & " Union ALL " & vbCr & sqlstr_purret & vbCr & " Union ALL " & vbCr & sqlstr_tinret & vbCr & " Union ALL " & vbCr & sqlstr_replout & IIf(processingexist, vbCr & " Union ALL " & vbCr & sqlstr_procin, "")
        dtBillTo = Nothing
        dtBillTo = New DataTable
        rsmain = Nothing
        rsmain = New OleDbDataAdapter
        rsmain.SelectCommand = New OleDbCommand(sqlstr_out2, PmsCommonConnection)
        rsmain.Fill(dtBillTo)
        If JK_Modprogress.JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) Then
            Exit Sub
        End If

        If dt.Rows.Count > 0 And dt1pmode.Rows.Count > 0 Then
            dt.Merge(dt1pmode)
        ElseIf dt.Rows.Count > 0 And dt1pmode.Rows.Count <= 0 Then
        ElseIf dt.Rows.Count <= 0 And dt1pmode.Rows.Count > 0 Then
            dt = dt1pmode.Copy()
        End If
        If dt.Rows.Count > 0 And dtBill.Rows.Count > 0 Then
            dt.Merge(dtBill)
        ElseIf dt.Rows.Count > 0 And dtBill.Rows.Count <= 0 Then
        ElseIf dt.Rows.Count <= 0 And dtBill.Rows.Count > 0 Then
            dt = dtBill.Copy()
        End If
        If dt.Rows.Count > 0 And dtBillTo.Rows.Count > 0 Then
            dt.Merge(dtBillTo)
        ElseIf dt.Rows.Count > 0 And dtBillTo.Rows.Count <= 0 Then
        ElseIf dt.Rows.Count <= 0 And dtBillTo.Rows.Count > 0 Then
            dt = dtBillTo.Copy()
        End If
        If JK_Modprogress.JK_ReSetProgressbar("Stock Ledger", "Preparing...", 0, 0, "", -1) Then
            Exit Sub
        End If

        myform.dg.DataSource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        dt.DefaultView.Sort = "product ASC, DATEE ASC,ttype ASC, CSNO ASC"
        dt = dt.DefaultView.ToTable()
        dtMain.Columns.Add(New DataColumn("PNO1", GetType(Object)))
        dtMain.Columns.Add(New DataColumn("OPNG", GetType(Object)))
        dtMain.Columns.Add(New DataColumn("rwno", GetType(Object)))
        dt1pmode = Nothing
        dt1pmode = New DataTable
        dt1pmode = dt.Copy()

        rowcntr = 0
        mainrow = 0
        i = 1
        curproduct = ""
        prevproduct = ""
        grprow = 1
        blankrow = 0
        totrows = dt.Rows.Count
        grpproduct = dt.Rows(i)("Product")
        nextproduct = dt.Rows(i)("Product")
        drrprt = dt.NewRow()
        dt.Rows.InsertAt(drrprt, 0)
        ' A single movement row has no later row to end the loop on, so it enters the loop alone.
        While i <= totrows - 1 Or totrows = 1
            curproduct = dt.Rows(i)("Product")
            cur_code = Val(dt.Rows(i)("Pno1"))
            dr3n = dt1temp.Select("pno1=" & cur_code)
            opstk_pno = 0
            If dr3n.Length > 0 Then
                opstk_pno = dr3n(0)("temp2")
            End If
            If Not cur_code = prev_code Then
                runbalance = Val(opstk_pno) + Val(dt.Rows(i)(7)) - Val(dt.Rows(i)(11))
            Else
                runbalance = Val(runbalance) + Val(dt.Rows(i)(7)) - Val(dt.Rows(i)(11))
            End If
            prev_code = Val(dt.Rows(i)("Pno1"))
            dt.Rows(i)("BALANCE") = Format(Val(runbalance), "########0.00")
            For gr_tot_C1 = 0 To 10
                gr_tot_ttlbb(gr_tot_C1) = gr_tot_ttlbb(gr_tot_C1) + dt.Rows(i)(gr_tot_C1 + 4)
            Next
            If curproduct <> grpproduct Then
            Else
                For gr_tot_C1 = 0 To 10
                    gr_tot_ttl(gr_tot_C1) = gr_tot_ttl(gr_tot_C1) + dt.Rows(i)(gr_tot_C1 + 4)
                Next
            End If
            If curproduct <> prevproduct Then
                If prevproduct <> "" Then
                    drprod = dt1pmode.Select("Product='" & grpproduct & "'")
                    If drprod.Length > 0 Then
                        grprow = i
                    End If
                End If
                opng = 0
                If dt1batch.Rows.Count > 0 Then
                    dr = dt1batch.Select("pno1=" & dt.Rows(grprow)("Pno1"))
                    If dr.Length > 0 Then
                        If IsDBNull(dr(0)("Temp2")) Then
                        Else
                            opng = opng + dr(0)("Temp2")
                        End If
                    End If
                End If
                If dt1batchtemp1.Rows.Count > 0 Then
                    dr2n = dt1batchtemp1.Select("pno1=" & dt.Rows(grprow)("Pno1"))
                    If dr2n.Length > 0 Then
                        For gr_tot_C1 = 0 To dr2n.Length - 1
                            If Not IsDBNull(dr2n(gr_tot_C1)("temp2")) Then
                                If dr2n(gr_tot_C1)("type1") = "1" Then
                                    opng = opng + dr2n(gr_tot_C1)("temp2")
                                ElseIf dr2n(gr_tot_C1)("type1") = "2" Then
                                    opng = opng - dr2n(gr_tot_C1)("temp2")
                                End If
                            End If
                        Next
                    End If
                End If
                If Val(dt.Rows(grprow)("Pno1").ToString()) > 0 Then
                    drrprt = dtMain.NewRow()
                    dtMain.Rows.Add(drrprt)
                    dtMain.Rows(mainrow)("pno1") = dt.Rows(grprow)("Pno1")
                    dtMain.Rows(mainrow)("opng") = opng
                    dtMain.Rows(mainrow)("rwno") = grprow
                End If
                If grprow > 3 Then
                    drrprt = dt.NewRow()
                    dt.Rows.InsertAt(drrprt, grprow)
                    dt.Rows(grprow)("PARTY NAME") = "Total:"
                    For gr_tot_C1 = 0 To 9
                        If gr_tot_C1 < 8 Then
                            dt.Rows(grprow)(gr_tot_C1 + 4) = gr_tot_ttl(gr_tot_C1)
                        End If
                        If gr_tot_C1 = 9 Then
                            dt.Rows(grprow)(gr_tot_C1 + 4) = dt.Rows(grprow - 1)(gr_tot_C1 + 4)
                            gr_tot_sto_val += Val(dt.Rows(grprow - 1)(gr_tot_C1 + 4).ToString())
                        End If
                    Next
                    grprow = grprow + 1
                    totrows = totrows + 1
                    i = i + 1
                    drrprt = dt.NewRow()
                    dt.Rows.InsertAt(drrprt, grprow)
                    grprow = grprow + 1
                    totrows = totrows + 1
                    i = i + 1
                    For gr_tot_C1 = 0 To 10
                        gr_tot_ttl(gr_tot_C1) = 0
                    Next
                    If curproduct <> prevproduct Then
                        lastproduct = curproduct
                        grpproduct = curproduct
                    End If
                    If curproduct <> grpproduct Then
                    Else
                        For gr_tot_C1 = 0 To 10
                            gr_tot_ttl(gr_tot_C1) = gr_tot_ttl(gr_tot_C1) + dt.Rows(i)(gr_tot_C1 + 4)
                        Next
                    End If
                End If
                drrprt = dt.NewRow()
                dt.Rows.InsertAt(drrprt, grprow)
                dt.Rows(grprow)("PARTY NAME") = curproduct
                dt.Rows(grprow)("BATCHNAME") = opng
                If curproduct <> grpproduct Then
                    For gr_tot_C1 = 0 To 10
                        gr_tot_ttl(gr_tot_C1) = 0
                    Next
                End If
                totrows = totrows + 1
                mainrow = mainrow + 1
                i = i + 1
            End If
            prevproduct = dt.Rows(i)("Product")
            grpproduct = dt.Rows(i)("Product")
            nextproduct = dt.Rows(i)("Product")
            i = i + 1
            If i = totrows Then
                For gr_tot_C1 = 0 To 10
                    gr_tot_ttlbb(gr_tot_C1) = gr_tot_ttlbb(gr_tot_C1) + dt.Rows(i)(gr_tot_C1 + 4)
                Next
                For gr_tot_C1 = 0 To 10
                    gr_tot_ttl(gr_tot_C1) = gr_tot_ttl(gr_tot_C1) + dt.Rows(i)(gr_tot_C1 + 4)
                Next
                cur_code = Val(dt.Rows(i)("Pno1"))
                dr3n = dt1temp.Select("pno1=" & cur_code)
                opstk_pno = 0
                If dr3n.Length > 0 Then
                    opstk_pno = dr3n(0)("temp2")
                End If
                If Not cur_code = prev_code Then
                    runbalance = Val(opstk_pno) + Val(dt.Rows(i)(7)) - Val(dt.Rows(i)(11))
                Else
                    runbalance = Val(runbalance) + Val(dt.Rows(i)(7)) - Val(dt.Rows(i)(11))
                End If
                prev_code = Val(dt.Rows(i)("Pno1"))
                dt.Rows(i)("BALANCE") = Format(Val(runbalance), "########0.00")
                drprod = dt1pmode.Select("Product='" & grpproduct & "'")
                If drprod.Length > 1 Then
                    grprow = Val(drprod.Length) + grprow + 1
                    drrprt = dt.NewRow()
                    dt.Rows.Add(drrprt)
                    totrow = dt.Rows.Count - 1
                    mainrow = dtMain.Rows.Count
                    drrprt = dtMain.NewRow()
                    dtMain.Rows.Add(drrprt)
                    dtMain.Rows(mainrow)("rwno") = totrow
                    If grprow > 2 Then
                        drrprt = dt.NewRow()
                        dt.Rows.InsertAt(drrprt, totrow)
                        dt.Rows(totrow)("PARTY NAME") = "Total:"
                        For gr_tot_C1 = 0 To 10
                            If gr_tot_C1 < 8 Then
                                dt.Rows(totrow)(gr_tot_C1 + 4) = gr_tot_ttl(gr_tot_C1)
                            End If
                            If gr_tot_C1 = 9 Then
                                dt.Rows(totrow)(gr_tot_C1 + 4) = dt.Rows(grprow - 1)(gr_tot_C1 + 4)
                                gr_tot_sto_val += Val(dt.Rows(grprow - 1)(gr_tot_C1 + 4).ToString())
                            End If
                        Next
                        totrow = totrow + 1
                        grprow = grprow + 1
                        totrows = totrows + 1
                        i = i + 1
                        drrprt = dt.NewRow()
                        dt.Rows.InsertAt(drrprt, totrow)
                        grprow = grprow + 1
                        totrows = totrows + 1
                        i = i + 1
                        For gr_tot_C1 = 0 To 10
                            gr_tot_ttl(gr_tot_C1) = 0
                        Next
                    End If
                End If
            End If
        End While

        grprow = dt.Rows.Count - 1
        drrprt = dt.NewRow()
        dt.Rows.InsertAt(drrprt, grprow)
        dt.Rows(grprow)("PARTY NAME") = "GTotal:"
        mainrow = dtMain.Rows.Count
        drrprt = dtMain.NewRow()
        dtMain.Rows.Add(drrprt)
        dtMain.Rows(mainrow)("rwno") = grprow
        For gr_tot_C1 = 0 To 10
            If gr_tot_C1 < 8 Then
                dt.Rows(grprow)(gr_tot_C1 + 4) = gr_tot_ttlbb(gr_tot_C1)
            End If
            If gr_tot_C1 = 9 Then
                dt.Rows(grprow)(gr_tot_C1 + 4) = Format(gr_tot_sto_val, "########0.00")
            End If
        Next

        myform.dg.DataSource = dt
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

        If dtMain.Rows.Count > 0 Then
            i = 0
            gr_tot_C1 = 0
            While i <= dtMain.Rows.Count - 1
                If Val(dtMain.Rows(i)("pno1").ToString()) > 0 Then
                    gr_tot_C1 = dtMain.Rows(i)("rwno")
                    myform.dg.Rows(gr_tot_C1).Cells(2).Style.BackColor = Color.Yellow
                    myform.dg.Rows(gr_tot_C1).Cells(3).Style.BackColor = Color.Yellow
                    For colno As Integer = 0 To 9
                        If colno < 8 Then
                            myform.dg.Rows(gr_tot_C1).Cells(colno + 4).Style.BackColor = Color.Yellow
                        End If
                        If colno = 9 Then
                            myform.dg.Rows(gr_tot_C1).Cells(colno + 4).Style.BackColor = Color.Yellow
                        End If
                    Next
                Else
                    gr_tot_C1 = dtMain.Rows(i)("rwno")
                    myform.dg.Rows(gr_tot_C1).Cells(2).Style.BackColor = Color.Yellow
                    myform.dg.Rows(gr_tot_C1).Cells(3).Style.BackColor = Color.Yellow
                    For colno As Integer = 0 To 9
                        If colno < 8 Then
                            myform.dg.Rows(gr_tot_C1).Cells(colno + 4).Style.BackColor = Color.Yellow
                        End If
                        If colno = 9 Then
                            myform.dg.Rows(gr_tot_C1).Cells(colno + 4).Style.BackColor = Color.Yellow
                        End If
                    Next
                End If
                i = i + 1
            End While
        End If

        myform.dg.Columns.RemoveAt(23)
        myform.dg.Columns.RemoveAt(22)
        myform.dg.Columns.RemoveAt(21)
        myform.dg.Columns.RemoveAt(20)
        myform.dg.Columns.RemoveAt(19)
        JK_Modprogress.JK_CloseProgressbar()
        PmsCommonConnection.Close()
        dt = Nothing
        dt1batch = Nothing
        dt1batchtemp1 = Nothing
        dt1param = Nothing
        dtstk = Nothing
        dtYearmstbks1 = Nothing
        dtparty = Nothing
        GC.Collect()
    End Sub

    End Class
