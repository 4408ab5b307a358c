Option Strict Off
Option Explicit On
Imports myArrayListMod
Imports System.Data.OleDb
Partial Public Class ReportEssNet


    ''' <summary>
    ''' Computes per-product opening stock as of cdtt. It starts from the prodstockopening totals
    ''' and adds or subtracts every stock movement dated from the company's yearfrom through the day
    ''' before cdtt. The result is staged in the temp1 table and read back into myoprsd as
    ''' pno1/temp2 rows. mytemp2000 receives the raw opening totals and mytemp200 the movement
    ''' totals. The return value is an untyped tempcheck figure, not the full result.
    ''' </summary>
    Public Function MR_ReturnOpeningStock(ByVal pco As Long, ByVal cdtt As Date, ByVal constring As String, ByRef mytemp2000 As System.Data.DataTable, ByRef mytemp200 As System.Data.DataTable, ByRef myoprsd As System.Data.DataTable, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "")
        ' Every runtime error is swallowed and execution resumes at the next statement, so no
        ' exception reaches the caller. A query that fails leaves its target table empty or as it
        ' was, and the later steps still run on that data.
        On Error Resume Next
        Dim cle As New clsPmsErrorLog
        ' This writes the module-wide connection string before the connection is opened, and the
        ' new value stays in mdlCommon after this function returns.
        mdlCommon.pmsConnectionString = constring
        Dim cn As New System.Data.OleDb.OleDbConnection
        ' VB names are case-insensitive, so the Cn and AD used below are this cn and ad, not
        ' separate objects.
        mdlCommon.pmsOpenConnection(cn)
        Dim ad As New System.Data.OleDb.OleDbDataAdapter
        Dim sqlstring As String
        Dim tempcheck As Double
        Dim Yearfrom As Date
        Dim yearto As Date
        Dim transin As String
        Dim transfer As String
        Dim transferin As String
        Dim transferout As String
        Dim toutreturn As String
        Dim transinreturn As String
        Dim replacein As String
        Dim replaceout As String
        Dim replacereturn As String
        Dim replacereturnin As String
        Dim credit As String
        Dim debit As String
        Dim surplus As String
        Dim shortage As String
        Dim purchase As String
        Dim challan As String
        Dim salesreturn As String
        Dim release As String
        Dim packreturn As String
        Dim sale As String
        Dim sample As String
        Dim breakage As String
        Dim pack As String
        Dim hold As String
        Dim purchasereturn As String
        Dim tinreturn As String
        Dim processingIn As String
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim da As System.Data.OleDb.OleDbDataAdapter
        Dim ds As New DataSet
        Dim cb As New System.Data.OleDb.OleDbCommandBuilder
        Dim newrow As DataRow
        Dim processing As String
        Dim custRowArr() As DataRow
        Dim temp2000() As DataRow
        Dim tempdb As New System.Data.DataTable
        Dim myoprsd2000 As New DataTable
        Dim myoprsd200 As New DataTable
        Dim dbtemp20 As New DataTable
        Dim dbtemp20000 As New System.Data.DataTable
        Dim dbtemp202 As New System.Data.DataTable
        Dim condition As String
        Dim conditionproc As String
        ' Doubling apostrophes lets the godown name sit inside a single-quoted SQL literal. For
        ' example, A'B becomes A''B.
        If Gname <> "" Then
            Gname = Gname.Replace("'", "''")
        End If
        ' BATCH_NO is pasted unchanged into an IN (...) list, so the caller must pass a ready list
        ' such as 'B1','B2'. condition starts with "and" for appending to an existing WHERE
        ' clause. conditionproc has no "and" because it is the whole WHERE clause. transin and
        ' transfer name the processing detail tables explicitly for the two processing queries.
        If BATCH_NO <> "" Then
            condition = " and BATCHNO IN (" & BATCH_NO & ") "
            conditionproc = " BATCHNO IN (" & BATCH_NO & ") "
            transin = " and  processingindetail.BATCHNO IN (" & BATCH_NO & ") "
            transfer = " and  processingoutdetail.BATCHNO IN (" & BATCH_NO & ") "
        Else
            condition = ""
            transin = ""
            transfer = ""
            conditionproc = ""
        End If
        ' For OleDb "Tables" schema queries, the restriction slots are catalog, schema, table name
        ' and table type. Only the table name (index 2) is set, so the result lists a PROCESSING
        ' table if one exists.
        Dim restrictionsfind(3) As String
        restrictionsfind(2) = "PROCESSING"
        Dim test As New DataTable
        test = Cn.GetSchema("Tables", restrictionsfind)
        Dim val As Object
        ' val records whether PROCESSING exists. It later decides whether the two processing
        ' queries, which join that table, are included in the union.
        If test.Rows.Count = 0 Then
            val = False
        Else
            val = True
        End If
        ' Movements are counted up to and including the day before cdtt, so stock "opening" on
        ' cdtt excludes that day's own transactions.
        yearto = cdtt.AddDays(-1)
        sqlstring = "SELECT yearfrom, yearto,prefix From company"
        dbtemp20000 = Nothing
        dbtemp20000 = New DataTable
        AD.SelectCommand = New OleDb.OleDbCommand(sqlstring, Cn)
        AD.Fill(dbtemp20000)
        ' Only the first company row is read. Yearfrom marks the start of the movement window.
        Yearfrom = CDate(dbtemp20000.Rows(0)("yearfrom"))
        ' Opening totals per product are quantity plus quantityfree from prodstockopening. They
        ' are optionally limited to one godown and to the batch list. Without a godown,
        ' conditionproc is used because it directly follows WHERE.
        If Gname = "" Then
            If condition <> "" Then
                sqlstring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where " & conditionproc & " group by pno1 order by pno1 "
            Else
                sqlstring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening  group by pno1 order by pno1"
            End If
        Else
            If condition <> "" Then
                sqlstring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "' " & condition & " group by pno1 order by pno1"
            Else
                sqlstring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "' " & " group by pno1 order by pno1"
            End If
        End If
        ' Because the parameter is ByRef, the caller's table reference is replaced by a fresh
        ' table, not cleared in place.
        mytemp2000 = Nothing
        mytemp2000 = New DataTable
        AD.SelectCommand = New OleDb.OleDbCommand(sqlstring, Cn)
        AD.Fill(mytemp2000)
        tempcheck = 0
        ' When cdtt is on or before yearfrom, yearto falls before the year start and there is no
        ' movement window. For example, if cdtt equals yearfrom, yearto is one day earlier. In
        ' that case the opening table itself is returned in myoprsd and the function returns 0.
        If yearto < Yearfrom Then
            myoprsd = mytemp2000.Copy
            MR_ReturnOpeningStock = tempcheck
            Cn.Close()
            Exit Function
        End If
        ' Without a godown, every movement query is tagged with Type1 and keeps positive totals.
        ' Type1 '1' marks stock coming in (purchase, credit, transfer in, surplus, challan,
        ' returns against sales, transfer-outs or packs, replace-in, release, processing output).
        ' Type1 '2' marks stock going out (sale, sample, transfer out, debit, breakage, shortage,
        ' pack, hold, returns against purchases or transfer-ins, replace-out, processing input).
        If Gname = "" Then
            ' Each date literal is rebuilt from CStr with Mid. This relies on the short date
            ' string having day at positions 1-2, month at 4-5 and year at 7-10, and reorders a
            ' dd/MM/yyyy text into MM-dd-yyyy inside # #, which Jet reads as month first. Val
            ' turns the Jet sum into a number.
            purchase = "select  '1' as Type1,  purchasedetail.pno1, val(sum(purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            ' Credit, debit and replace-in documents count only when status is 'F'.
            credit = "select  '1' as Type1, creditdetail.pno1, val(sum(creditdetail.quantity+creditdetail.quantityfree)) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F')    " & condition & " group by pno1 "
            transferin = "select  '1' as Type1, transferindetail.pno1, val(sum(transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# )   " & condition & " group by pno1 "
            surplus = "select  '1' as Type1, surplusdetail.pno1, val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            ' Challan quantities are reduced by convqty, so a billed 10 with convqty 4 contributes
            ' 6.
            challan = "select  '1' as Type1, challandetail.pno1,val(sum((CHALLANdetail.qtybilled+CHALLANdetail.qtyfree+challandetail.qtyrepl)-challandetail.convqty)) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            ' Return rows carry no date of their own here. They are selected by creditno matching
            ' a sale invoice dated in the window and by status 'F'. toutreturn, purchasereturn and
            ' tinreturn follow the same pattern against their own source documents.
            salesreturn = "select  '1' as Type1, salesreturndetail.pno1, val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' ))   " & condition & " group by pno1 "
            toutreturn = "select  '1' as Type1, toutreturndetail.pno1, val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' ))   " & condition & " group by pno1 "
            replacein = "select  '1' as Type1, replaceindetail.pno1,val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F' )   " & condition & " group by pno1 "
            release = "select  '1' as Type1, releasedetail.pno1, val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            ' Pack returns additionally require the referenced pack to have convert = false.
            packreturn = "select  '1' as Type1, packreturndetail.pno1, val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and convert=false) and (status='F'))   " & condition & " group by pno1 "
            ' Processing output products (outpno1) count as inward stock, dated by the processing
            ' header's dateofprocessing. The batch filter uses the qualified transfer clause, not
            ' condition.
            processing = "select  '1' as Type1, processingoutdetail.outpno1 as pno1, val(sum(processingoutdetail.outpno1qty)) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  " & transfer & " group by outpno1"
            ' Sales add quantity, free quantity and replacement quantity. As a Type1 '2' row this
            ' total is later subtracted.
            sale = "select  '2' as Type1, saledetail.pno1,val(sum(SALEdetail.quantity+SALEdetail.freequantity+SALEdetail.repqty))  as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            sample = "select  '2' as Type1, sampledetail.pno1, val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity))  as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# )   " & condition & " group by pno1 "
            transferout = "select  '2' as Type1, transferoutdetail.pno1, val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty))  as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            debit = "select  '2' as Type1, debitdetail.pno1, val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree))  as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F' )   " & condition & " group by pno1 "
            breakage = "select  '2' as Type1, breakagedetail.pno1, val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity))  as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            shortage = "select  '2' as Type1, shortagedetail.pno1, val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity))  as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#))   " & condition & " group by pno1 "
            ' Pack output is net of convqty, the same as challan, and is outward.
            pack = "select  '2' as Type1, packdetail.pno1, val(sum((packdetail.quantity+packdetail.freequantity+packdetail.repqty)-packdetail.convqty))  as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            hold = "select  '2' as Type1, holddetail.pno1, val(sum(holddetail.quantity+holddetail.freequantity)) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            purchasereturn = "select  '2' as Type1, purreturndetail.pno1, val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree))  as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' ))   " & condition & " group by pno1 "
            tinreturn = "select  '2' as Type1, tinreturndetail.pno1, val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree))  as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' ))   " & condition & " group by pno1 "
            replaceout = "select  '2' as Type1, replaceoutdetail.pno1, val(sum(REPLACEOUTdetail.quantity+REPLACEOUTdetail.freequantity))  as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   " & condition & " group by pno1 "
            ' Processing input products (inpno1) are consumed, so they are outward (Type1 '2') and
            ' are filtered by the qualified transin clause.
            processingIn = "select  '2' as Type1, processingindetail.inpno1 as pno1, val(sum(processingINdetail.INpno1qty))  as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  " & transin & " group by inpno1"
        Else
            ' With a godown, each query also filters on godownname and has no Type1 column.
            ' Outward totals are multiplied by -1 instead, so a plain sum of all rows yields the
            ' net movement per product.
            purchase = "select purchasedetail.pno1, val(sum(purchasedetail.qtybilled+purchasedetail.qtyfree+purchasedetail.qtyrepl)) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            credit = "select creditdetail.pno1, val(sum(creditdetail.quantity+creditdetail.quantityfree)) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            transferin = "select transferindetail.pno1, val(sum(transferindetail.qtybilled+transferindetail.qtyfree+transferindetail.qtyrepl)) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# )  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            surplus = "select surplusdetail.pno1, val(sum(SURPLUSdetail.quantity+SURPLUSdetail.freequantity)) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            challan = "select challandetail.pno1,val(sum((CHALLANdetail.qtybilled+CHALLANdetail.qtyfree+challandetail.qtyrepl)-challandetail.convqty)) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            salesreturn = "select salesreturndetail.pno1, val(sum(salesreturndetail.quantity+salesreturndetail.quantityfree)) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            toutreturn = "select toutreturndetail.pno1, val(sum(toutreturndetail.quantity+toutreturndetail.quantityfree)) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            replacein = "select replaceindetail.pno1,val(sum(REPLACEINdetail.quantity+REPLACEINdetail.quantityfree)) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            release = "select releasedetail.pno1, val(sum(RELEASEdetail.quantity+RELEASEdetail.freequantity)) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            packreturn = "select packreturndetail.pno1, val(sum(PACKreturndetail.quantity+PACKreturndetail.quantityfree)) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and convert=false) and (status='F' )) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            ' The godown processing queries append transin or transfer directly after the closing
            ' quote of the godown literal.
            processing = "select processingoutdetail.outpno1 as pno1, val(sum(processingoutdetail.outpno1qty)) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'" & transfer & "group by outpno1"
            ' From here on, the godown versions of the outward queries negate their sums. For
            ' example, 8 sold becomes -8.
            sale = "select saledetail.pno1,val(sum(SALEdetail.quantity+SALEdetail.freequantity+SALEdetail.repqty)*(-1)) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            sample = "select sampledetail.pno1, val(sum(SAMPLEdetail.quantity+SAMPLEdetail.freequantity)*(-1)) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# )  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            transferout = "select transferoutdetail.pno1, val(sum(TRANSFEROUTdetail.quantity+TRANSFEROUTdetail.freequantity+TRANSFEROUTdetail.repqty)*(-1)) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   And godownname='" & Gname & "'   " & condition & " group by pno1 "
            debit = "select debitdetail.pno1, val(sum(DEBITdetail.quantity+DEBITdetail.quantityfree)*(-1)) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            breakage = "select breakagedetail.pno1, val(sum(BREAKAGEdetail.quantity+BREAKAGEdetail.freequantity)*(-1)) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            shortage = "select shortagedetail.pno1, val(sum(SHORTAGEdetail.quantity+SHORTAGEdetail.freequantity)*(-1)) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#))  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            pack = "select packdetail.pno1, val(sum((packdetail.quantity+packdetail.freequantity+packdetail.repqty)-packdetail.convqty)*(-1)) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#   And godownname='" & Gname & "'   " & condition & " group by pno1 "
            hold = "select holddetail.pno1, val(sum(holddetail.quantity+holddetail.freequantity)*(-1)) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            purchasereturn = "select purreturndetail.pno1, val(sum(PURRETURNDETAIL.quantity+PURRETURNDETAIL.quantityfree)*(-1)) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            tinreturn = "select tinreturndetail.pno1, val(sum(TINRETURNDETAIL.quantity+TINRETURNDETAIL.quantityfree)*(-1)) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & condition & " group by pno1 "
            replaceout = "select replaceoutdetail.pno1, val(sum(REPLACEOUTdetail.quantity+REPLACEOUTdetail.freequantity)*(-1)) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'   " & condition & " group by pno1 "
            processingIn = "select processingindetail.inpno1 as pno1, val(sum(processingINdetail.INpno1qty)*(-1)) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(CStr(Yearfrom), 4, 2) & "-" & Mid(CStr(Yearfrom), 1, 2) & "-" & Mid(CStr(Yearfrom), 7, 4) & "# and #" & Mid(CStr(yearto), 4, 2) & "-" & Mid(CStr(yearto), 1, 2) & "-" & Mid(CStr(yearto), 7, 4) & "#  And godownname='" & Gname & "'" & transin & "group by inpno1"
        End If
        ' The company table is no longer needed once Yearfrom has been copied out.
        If Not IsNothing(dbtemp20000) Then
            dbtemp20000.Dispose()
        End If
        ' The nested "Select * from (... UNION ALL ...)" layers chain all movement queries two at
        ' a time into one derived table. The outer query sums temp per Type1 and pno1. Ordering by
        ' pno1 then Type1 puts a product's '1' row directly before its '2' row, which the merge
        ' loop below depends on.
        If val = True Then
            sqlstring = "Select Type1,pno1, sum(temp) as temp2 from (" & _
            "Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from (" & purchase & vbCr & " UNION ALL " & vbCr & credit & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & transferin & vbCr & " UNION ALL " & vbCr & hold & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & surplus & vbCr & " UNION ALL " & vbCr & sale & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & sample & vbCr & " UNION ALL " & vbCr & transferout & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & debit & vbCr & " UNION ALL " & vbCr & purchasereturn & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & tinreturn & vbCr & " UNION ALL " & vbCr & breakage & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & shortage & vbCr & " UNION ALL " & vbCr & replacein & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & replaceout & vbCr & " UNION ALL " & vbCr & release & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & pack & vbCr & " UNION ALL " & vbCr & challan & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & salesreturn & vbCr & " UNION ALL " & vbCr & toutreturn & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & packreturn & vbCr & " UNION ALL " & vbCr & processing & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & processingIn & " )) group by Type1,pno1 order by pno1,Type1 "
        Else
            ' This is the same union without the processing and processingIn queries, since both
            ' join the PROCESSING table that the schema check did not find.
            sqlstring = "Select Type1,pno1, sum(temp) as temp2 from (" & _
            "Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from " & _
            "(Select * from (" & purchase & vbCr & " UNION ALL " & vbCr & credit & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & transferin & vbCr & " UNION ALL " & vbCr & hold & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & surplus & vbCr & " UNION ALL " & vbCr & sale & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & sample & vbCr & " UNION ALL " & vbCr & transferout & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & debit & vbCr & " UNION ALL " & vbCr & purchasereturn & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & tinreturn & vbCr & " UNION ALL " & vbCr & breakage & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & shortage & vbCr & " UNION ALL " & vbCr & replacein & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & replaceout & vbCr & " UNION ALL " & vbCr & release & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & pack & vbCr & " UNION ALL " & vbCr & challan & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & salesreturn & vbCr & " UNION ALL " & vbCr & toutreturn & "))" & vbCr & " UNION ALL " & vbCr & _
            "Select * from (" & packreturn & " ))  group by Type1,pno1 order by pno1,Type1 "
        End If
        ' The warehouse queries carry no Type1 column and their outward totals are already
        ' negative, so every row is tagged '1' and the totals are summed per pno1.
        If Gname <> "" Then
            ' These replacements must match the exact text built above, including spacing. If
            ' either SQL string is reworded, the godown query keeps a Type1 reference that its
            ' subqueries do not supply.
            sqlstring = Replace(sqlstring, "Select Type1,pno1,", "Select '1' as Type1,pno1,")
            sqlstring = Replace(sqlstring, "group by Type1,pno1 order by pno1,Type1", "group by pno1 order by pno1")
        End If
        mytemp200 = Nothing
        mytemp200 = New DataTable
        ' A fresh adapter is used for the movement query. Its SelectCommand runs on the same open
        ' connection.
        AD = Nothing
        AD = New OleDb.OleDbDataAdapter
        AD.SelectCommand = New OleDb.OleDbCommand(sqlstring, Cn)
        AD.Fill(mytemp200)
        If mytemp200.Rows.Count > 0 Then
            myoprsd = mytemp200.Copy
        End If
        ' A separate copy is used only to count how many rows share a pno1 during the merge loop.
        If mytemp200.Rows.Count > 0 Then
            myoprsd200 = mytemp200.Copy
        End If
        ' temp1 is a scratch table with dlong holding pno1 and dlong1 holding the quantity. It is
        ' emptied on every call, so rows left by any earlier call are discarded before this one
        ' writes.
        sqlstring = "delete * from temp1"
        cmd = New OleDb.OleDbCommand(sqlstring, Cn)
        cmd.ExecuteNonQuery()
        ' When both source tables are empty, nothing is written and myoprsd ends up as an empty
        ' read of temp1.
        If mytemp200.Rows.Count > 0 Or mytemp2000.Rows.Count > 0 Then
            ' Filling from the just-emptied temp1 gives an empty table with temp1's schema. The
            ' command builder can then produce the INSERT used by Update.
            sqlstring = "Select * from temp1"
            ds = New DataSet
            da = New OleDb.OleDbDataAdapter
            da.SelectCommand = New OleDb.OleDbCommand(sqlstring, Cn)
            cb = New OleDb.OleDbCommandBuilder(da)
            da.Fill(ds, "tNew")
            Dim i
            ' There is one pass per movement row, and each pass emits one temp1 row. Without a
            ' godown, for opening 10, inward 25 and outward 8, the inward row adds 25 and the loop
            ' steps to the outward row and subtracts 8, giving 27. With a godown there is a single
            ' '1' row per product holding the net movement. For example, 10 plus -3 gives 7.
            For i = 0 To mytemp200.Rows.Count - 1
                ' pno1 is concatenated unquoted into the filter, so it must be numeric. A product
                ' with no opening row starts from 0.
                temp2000 = mytemp2000.Select("pno1=" & mytemp200.Rows(i)("pno1"))
                tempcheck = 0
                If temp2000.Length > 0 Then
                    tempcheck = temp2000(0)("temp2")
                End If
                ' A null movement total leaves only the opening figure. The index is not advanced,
                ' so a following row of the same pno1 gets a pass and a temp1 row of its own.
                If Not IsDBNull(mytemp200.Rows(i)("temp2")) Then
                    If mytemp200.Rows(i)("type1") = "1" Then
                        tempcheck = tempcheck + mytemp200.Rows(i)("temp2")
                    End If

                    ' More than one row for a pno1 means both an inward and an outward row exist.
                    ' Because of the sort order, the next row is the outward one.
                    custRowArr = myoprsd200.Select("pno1=" & mytemp200.Rows(i)("pno1"))
                    If custRowArr.Length > 1 Then
                        ' VB honours changes to a For variable inside the loop, so after this step
                        ' Next moves past the consumed outward row. If the step runs off the end
                        ' of the table, Continue For leaves the loop without writing a row.
                        i = i + 1
                        If i = mytemp200.Rows.Count Then
                            Continue For
                        End If
                    End If
                    ' Only Type1 '2' rows are subtracted. A product with only an outward row goes
                    ' from its opening straight down. For example, 10 minus 8 gives 2.
                    If mytemp200.Rows(i)("type1") = "2" Then
                        tempcheck = tempcheck - mytemp200.Rows(i)("temp2")
                    End If

                End If
                ' The row is added before its fields are set. Values assigned afterwards still
                ' reach the table and are included in the later Update.
                newrow = ds.Tables(0).NewRow
                ds.Tables(0).Rows.Add(newrow)
                newrow("dlong") = mytemp200.Rows(i)("pno1")
                newrow("dlong1") = tempcheck

            Next i
            ' Products that have opening stock but no movements in the window get their opening
            ' total unchanged.
            For i = 0 To mytemp2000.Rows.Count - 1
                If mytemp200.Select("pno1=" & mytemp2000.Rows(i)("pno1")).Length = 0 Then
                    newrow = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(newrow)
                    newrow("dlong") = mytemp2000.Rows(i)("pno1")
                    newrow("dlong1") = mytemp2000.Rows(i)("temp2")
                End If
            Next i
            ' Brackets are set as identifier quotes only when none were provided. This must happen
            ' before GetInsertCommand generates the command text.
            If cb.QuotePrefix.Length = 0 Then
                cb.QuotePrefix = "["
                cb.QuoteSuffix = "]"
            End If

            cb.GetInsertCommand()
            ' Every row added above is in the Added state, so Update sends each one to temp1 as an
            ' INSERT.
            da.Update(ds, "tNew")
        End If

        ' Reading temp1 back with aliases gives myoprsd the same pno1 and temp2 columns as the
        ' opening table.
        sqlstring = "SElect dlong as pno1,dlong1 as temp2 from temp1"
        myoprsd = Nothing
        myoprsd = New DataTable
        AD = Nothing
        AD = New OleDb.OleDbDataAdapter
        AD.SelectCommand = New OleDb.OleDbCommand(sqlstring, Cn)
        AD.Fill(myoprsd)

        If Not IsNothing(dbtemp20) Then
            dbtemp20.Dispose()
        End If
        ' The return value is tempcheck as last set. That is the figure of the last movement
        ' product handled in the first loop, or 0 when there were no movement rows. The
        ' per-product results are in myoprsd.
        MR_ReturnOpeningStock = tempcheck
        ' The connection is closed here on the normal path. The early return above closes it
        ' itself.
        Cn.Close()
    End Function

End Class
