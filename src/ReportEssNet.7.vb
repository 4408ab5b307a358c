' Computes stock balances per product as of the start of the day cdtt. Each balance is the opening
' quantity from prodstockopening, plus every inward movement and minus every outward movement
' dated from the company's yearfrom through the day before cdtt. One Access SQL text is built per
' movement table, and the texts are joined with UNION ALL and summed per product. The result can
' be limited to one godown and to a batch list that BatchInList turns into an IN list. Opening and
' movement totals are merged row by row into the database table temp1, which is read back into
' myoprsd. The opening, movement and balance tables all go back through ByRef parameters, on one
' connection opened at the start and closed at the end.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Math
Imports AxMSHierarchicalFlexGridLib

Partial Public Class ReportEssNet
    ''' <summary>
    ''' The result is the balance computed in the last pass of the merge loop, or 0. The per-product
    ''' figures go to the caller through the ByRef tables: mytemp2000 holds opening totals,
    ''' mytemp200 holds movement totals and myoprsd holds the final balances. Gname limits every
    ''' query to one godown and BATCH_NO to a batch list. pco is not read in this body.
    ''' </summary>
    Public Function MR_ReturnOpeningStock_WithFormat10122020(ByVal pco As Long, ByVal cdtt As Date, ByVal constring As String, _
    ByRef mytemp2000 As DataTable, ByRef mytemp200 As DataTable, ByRef myoprsd As DataTable, _
    Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "") As Object

        ' A failing statement is skipped and the next one runs. A query that errors therefore
        ' leaves its table empty or as it was, and the function still reaches the Close at the end
        ' without raising anything to the caller.
        On Error Resume Next
        Dim returnval As Object
        Dim PROCEXACT As Object
        Dim iDate As Object
        Dim myprocess As Object
        Dim myerror As New clsPmsErrorLog
        Dim mystring As String
        Dim mycondition As String
        ' The connection string is stored in pmsConnectionString before the new connection is
        ' handed to pmsOpenConnection. The order is kept so that call sees this call's database.
        pmsConnectionString = constring
        Dim myconn1000 As New OleDbConnection
        pmsOpenConnection(myconn1000)
        Dim myadapter0001 As New OleDbDataAdapter
        Dim myrs As OleDbDataReader
        Dim mybal As Double
        Dim dtt As Date
        Dim yrto As Date
        Dim prefix As String
        Dim mycommand As OleDbCommand
        Dim myadapter As OleDbDataAdapter
        Dim mydataset As New DataSet
        Dim mycmdBuild As New OleDbCommandBuilder
        Dim mydatarow As DataRow
        Dim dr As DataRow()
        Dim dr1 As DataRow()
        Dim i As Object
        Dim mytemp201 As New DataTable
        Dim mytemp1 As New DataTable
        Dim mytemp22 As New DataTable
        Dim mytemp21 As New DataTable
        Dim mytemp As New DataTable
        Dim mytemp111 As New DataTable
        Dim OPRSTOCK As String
        Dim OPRSTOCKIN As String
        Dim OPRSTOCKOUT As String
        ' These variables hold the inward movement queries, tagged Type1 '1' when no godown is
        ' given. Processing output is counted in this group.
        Dim mypurchase, mycredit, mytransferin, mysurplus, mychallan, mysalesreturn, mytoutreturn, myreplacein, myrelease, mypackreturn, myprocessingout As String
        ' These variables hold the outward movement queries, tagged Type1 '2', or negated when a
        ' godown is given. Processing input is counted in this group.
        Dim mysale, mysample, mytransferout, mydebit, mybreakage, myshortage, mypack, myhold, mypurreturn, mytinreturn, myreplaceout, myprocessingin As String
        ' Doubles each single quote so the godown name can sit inside the '...' literals below.
        ' For example, A'B becomes A''B and the SQL still reads it as one string.
        Gname = Replace(Gname, "'", "''")
        ' BATCH_NO is parsed first and then checked for emptiness. OPRSTOCK starts with " and " for
        ' appending to an existing WHERE. mycondition has no " and " because it serves as the
        ' whole WHERE on the opening query.
        BATCH_NO = BatchInList(BATCH_NO)
        If BATCH_NO <> "" Then
            OPRSTOCK = " and BATCHNO IN (" & BATCH_NO & ") "
            mycondition = " BATCHNO IN (" & BATCH_NO & ") "
            ' The processing queries join their detail table to processing, so they use these
            ' copies of the batch filter, which name the detail table's BATCHNO column. The other
            ' movement queries use OPRSTOCK.
            OPRSTOCKIN = " and  processingindetail.BATCHNO IN (" & BATCH_NO & ") "
            OPRSTOCKOUT = " and  processingoutdetail.BATCHNO IN (" & BATCH_NO & ") "
        Else
            ' Empty strings add nothing to the SQL, so every query runs without a batch condition.
            OPRSTOCK = ""
            OPRSTOCKIN = ""
            OPRSTOCKOUT = ""
            mycondition = ""
        End If
        ' In the OleDb "Tables" schema query the restriction slots are catalog, schema, table name
        ' and table type. Filling index 2 asks only for a table named PROCESSING.
        Dim restriction2(3) As String
        restriction2(2) = "PROCESSING"
        Dim dt1 As New DataTable
        dt1 = myconn1000.GetSchema("Tables", restriction2)
        ' PROCEXACT records whether the PROCESSING table exists. It decides below whether the
        ' processing in and out queries are added to the union; without it they are left out.
        If dt1.Rows.Count = 0 Then
            PROCEXACT = False
        Else
            PROCEXACT = True
        End If
        ' Movements are counted through the day before cdtt, so the balances are those standing at
        ' the start of cdtt.
        yrto = cdtt.AddDays(-1)
        ' Only the first company row is read. Its yearfrom is the start of the movement period,
        ' and the other selected columns are not used here.
        mystring = "SELECT yearfrom, yearto,prefix From company"
        mytemp21 = Nothing
        mytemp21 = New DataTable
        myadapter0001.SelectCommand = New OleDbCommand(mystring, myconn1000)
        myadapter0001.Fill(mytemp21)
        dtt = mytemp21.Rows(0).Item("yearfrom")
        ' The opening query sums quantity plus quantityfree per pno1 with no date condition. When
        ' a godown is given it adds Godownname; when a batch list is given it adds the batch
        ' condition, either as the whole WHERE or appended with " and ".
        If Gname = "" Then
            If OPRSTOCK <> "" Then
                mystring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where " & mycondition & " group by pno1 order by pno1 "
            Else
                mystring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening  group by pno1 order by pno1"
            End If
        Else
            If OPRSTOCK <> "" Then
                mystring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "' " & OPRSTOCK & " group by pno1 order by pno1"
            Else
                mystring = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "'  group by pno1 order by pno1"
            End If

        End If
        ' mytemp2000 is always replaced by a new table. It comes back to the caller with one row
        ' per pno1, each with temp2 as the opening total, ordered by pno1.
        mytemp2000 = Nothing
        mytemp2000 = New DataTable
        myadapter0001.SelectCommand = New OleDbCommand(mystring, myconn1000)
        myadapter0001.Fill(mytemp2000)
        mybal = 0
        ' yrto < dtt holds when cdtt is on or before yearfrom, so no movement day falls in the
        ' period. The opening totals are then the answer: myoprsd gets a copy, the result is 0,
        ' mytemp200 is left as the caller passed it and temp1 is not touched.
        If yrto < dtt Then
            myoprsd = mytemp2000.Copy
            MR_ReturnOpeningStock_WithFormat10122020 = mybal
        Else
            If Gname = "" Then
                ' Each quantity column passes through the same iif. It takes the text of
                ' cstr(value) after the position of the point in the value formatted with
                ' '########0.00#'. If those digits are above zero, the value is formatted with up
                ' to two decimals; otherwise cint makes it whole. Traced, 12.5 gives '12.5' and 12
                ' gives 12. The parts are added, summed per pno1, and val turns the sum into a
                ' number. Purchases add billed, free and replacement quantities.
                mypurchase = "select  '1' as Type1,  purchasedetail.pno1, val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled))+iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree))+iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl)))) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Credit notes count only with status 'F'. Their date is the credit header's
                ' creditdate, and they add quantity plus quantityfree.
                mycredit = "select  '1' as Type1, creditdetail.pno1, val(sum(iif(val(mid(cstr(creditdetail.quantity),instr(format(creditdetail.quantity,'########0.00#'),'.')+1,len(creditdetail.quantity)))>0,Format(creditdetail.quantity,'########0.0#'),cint(creditdetail.quantity))+iif(val(mid(cstr(creditdetail.quantityfree),instr(format(creditdetail.quantityfree,'########0.00#'),'.')+1,len(creditdetail.quantityfree)))>0,Format(creditdetail.quantityfree,'########0.0#'),cint(creditdetail.quantityfree)))) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F')    " & OPRSTOCK & " group by pno1 "
                ' Stock received by transfer adds billed, free and replacement quantities, dated
                ' by the transferin header's sdate.
                mytransferin = "select  '1' as Type1, transferindetail.pno1, val(sum(iif(val(mid(cstr(transferindetail.qtybilled),instr(format(transferindetail.qtybilled,'########0.00#'),'.')+1,len(transferindetail.qtybilled)))>0,Format(transferindetail.qtybilled,'########0.0#'),cint(transferindetail.qtybilled))+iif(val(mid(cstr(transferindetail.qtyfree),instr(format(transferindetail.qtyfree,'########0.00#'),'.')+1,len(transferindetail.qtyfree)))>0,Format(transferindetail.qtyfree,'########0.0#'),cint(transferindetail.qtyfree))+iif(val(mid(cstr(transferindetail.qtyrepl),instr(format(transferindetail.qtyrepl,'########0.00#'),'.')+1,len(transferindetail.qtyrepl)))>0,Format(transferindetail.qtyrepl,'########0.0#'),cint(transferindetail.qtyrepl)))) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# )   " & OPRSTOCK & " group by pno1 "
                ' Surplus entries add quantity plus freequantity, dated by the surplus header's
                ' invdate.
                mysurplus = "select  '1' as Type1, surplusdetail.pno1, val(sum(iif(val(mid(cstr(SURPLUSdetail.quantity),instr(format(SURPLUSdetail.quantity,'########0.00#'),'.')+1,len(SURPLUSdetail.quantity)))>0,Format(SURPLUSdetail.quantity,'########0.0#'),cint(SURPLUSdetail.quantity))+iif(val(mid(cstr(SURPLUSdetail.freequantity),instr(format(SURPLUSdetail.freequantity,'########0.00#'),'.')+1,len(SURPLUSdetail.freequantity)))>0,Format(SURPLUSdetail.freequantity,'########0.0#'),cint(SURPLUSdetail.freequantity)))) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Challans add billed, free and replacement quantities and subtract convqty inside
                ' the same sum. A challan line with 10 billed and 4 converted therefore
                ' contributes 6.
                mychallan = "select  '1' as Type1, challandetail.pno1," _
                    & "val(sum(iif(val(mid(cstr(CHALLANdetail.qtybilled),instr(format(CHALLANdetail.qtybilled,'########0.00#'),'.')+1,len(CHALLANdetail.qtybilled)))>0,Format(CHALLANdetail.qtybilled,'########0.0#'),cint(CHALLANdetail.qtybilled))" & _
                    "+iif(val(mid(cstr(CHALLANdetail.qtyfree),instr(format(CHALLANdetail.qtyfree,'########0.00#'),'.')+1,len(CHALLANdetail.qtyfree)))>0,Format(CHALLANdetail.qtyfree,'########0.0#'),cint(CHALLANdetail.qtyfree))" & _
                    "+iif(val(mid(cstr(challandetail.qtyrepl),instr(format(challandetail.qtyrepl,'########0.00#'),'.')+1,len(challandetail.qtyrepl)))>0,Format(challandetail.qtyrepl,'########0.0#'),cint(challandetail.qtyrepl))" & _
                    "-iif(val(mid(cstr(challandetail.convqty),instr(format(challandetail.convqty,'########0.00#'),'.')+1,len(challandetail.convqty)))>0,Format(challandetail.convqty,'########0.0#'),cint(challandetail.convqty)))) as temp" & _
                    " from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Sales returns have no header of their own in this query. A return line counts
                ' when its creditno matches the invno of a sale invoiced within the range and its
                ' status is 'F', so the linked sale's invoice date places it in the period.
                mysalesreturn = "select  '1' as Type1, salesreturndetail.pno1, val(sum(iif(val(mid(cstr(salesreturndetail.quantity),instr(format(salesreturndetail.quantity,'########0.00#'),'.')+1,len(salesreturndetail.quantity)))>0,Format(salesreturndetail.quantity,'########0.0#'),cint(salesreturndetail.quantity))+iif(val(mid(cstr(salesreturndetail.quantityfree),instr(format(salesreturndetail.quantityfree,'########0.00#'),'.')+1,len(salesreturndetail.quantityfree)))>0,Format(salesreturndetail.quantityfree,'########0.0#'),cint(salesreturndetail.quantityfree)))) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' ))   " & OPRSTOCK & " group by pno1 "
                ' Returns against transfers out follow the same pattern as sales returns. A line
                ' counts when its creditno is the invno of a transferout dated in the range and
                ' its status is 'F'.
                mytoutreturn = "select  '1' as Type1, toutreturndetail.pno1, val(sum(iif(val(mid(cstr(toutreturndetail.quantity),instr(format(toutreturndetail.quantity,'########0.00#'),'.')+1,len(toutreturndetail.quantity)))>0,Format(toutreturndetail.quantity,'########0.0#'),cint(toutreturndetail.quantity))+iif(val(mid(cstr(toutreturndetail.quantityfree),instr(format(toutreturndetail.quantityfree,'########0.00#'),'.')+1,len(toutreturndetail.quantityfree)))>0,Format(toutreturndetail.quantityfree,'########0.0#'),cint(toutreturndetail.quantityfree)))) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' ))   " & OPRSTOCK & " group by pno1 "
                ' Replacements received count only with status 'F' and are dated by the replacein
                ' header's creditdate.
                myreplacein = "select  '1' as Type1, replaceindetail.pno1," _
                    & "val(sum(iif(val(mid(cstr(REPLACEINdetail.quantity),instr(format(REPLACEINdetail.quantity,'########0.00#'),'.')+1,len(REPLACEINdetail.quantity)))>0,Format(REPLACEINdetail.quantity,'########0.0#'),cint(REPLACEINdetail.quantity))" & _
                    "+iif(val(mid(cstr(REPLACEINdetail.quantityfree),instr(format(REPLACEINdetail.quantityfree,'########0.00#'),'.')+1,len(REPLACEINdetail.quantityfree)))>0,Format(REPLACEINdetail.quantityfree,'########0.0#'),cint(REPLACEINdetail.quantityfree))))" & _
                    " as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F' )   " & OPRSTOCK & " group by pno1 "
                ' Release entries add quantity plus freequantity, dated by the release header's
                ' invdate.
                myrelease = "select  '1' as Type1, releasedetail.pno1, val(sum(iif(val(mid(cstr(RELEASEdetail.quantity),instr(format(RELEASEdetail.quantity,'########0.00#'),'.')+1,len(RELEASEdetail.quantity)))>0,Format(RELEASEdetail.quantity,'########0.0#'),cint(RELEASEdetail.quantity))" & _
                    "+iif(val(mid(cstr(RELEASEdetail.freequantity),instr(format(RELEASEdetail.freequantity,'########0.00#'),'.')+1,len(RELEASEdetail.freequantity)))>0,Format(RELEASEdetail.freequantity,'########0.0#'),cint(RELEASEdetail.freequantity))))" & _
                    " as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Pack returns count when their creditno matches a pack invoice in the range whose
                ' convert flag is false and the return's status is 'F'.
                mypackreturn = "select  '1' as Type1, packreturndetail.pno1, val(sum(iif(val(mid(cstr(PACKreturndetail.quantity),instr(format(PACKreturndetail.quantity,'########0.00#'),'.')+1,len(PACKreturndetail.quantity)))>0,Format(PACKreturndetail.quantity,'########0.0#'),cint(PACKreturndetail.quantity))+iif(val(mid(cstr(PACKreturndetail.quantityfree),instr(format(PACKreturndetail.quantityfree,'########0.00#'),'.')+1,len(PACKreturndetail.quantityfree)))>0,Format(PACKreturndetail.quantityfree,'########0.0#'),cint(PACKreturndetail.quantityfree)))) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and convert=false) and (status='F'))   " & OPRSTOCK & " group by pno1 "
                ' Processing output totals outpno1qty per outpno1, renamed pno1 so its rows line
                ' up with the others in the union. It is dated by the processing header's
                ' dateofprocessing and uses OPRSTOCKOUT for the batch condition. This query is
                ' only part of the union when PROCESSING exists.
                myprocessingout = "select  '1' as Type1, processingoutdetail.outpno1 as pno1, val(sum(iif(val(mid(cstr(processingoutdetail.outpno1qty),instr(format(processingoutdetail.outpno1qty,'########0.00#'),'.')+1,len(processingoutdetail.outpno1qty)))>0,Format(processingoutdetail.outpno1qty,'########0.0#'),cint(processingoutdetail.outpno1qty)))) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  " & OPRSTOCKOUT & " group by outpno1"
                ' Outward queries carry Type1 '2' and keep positive sums; the merge loop subtracts
                ' them. Sales take quantity, freequantity and repqty, dated by sale.invdate.
                mysale = "select  '2' as Type1, saledetail.pno1,val(sum(iif(val(mid(cstr(SALEdetail.quantity),instr(format(SALEdetail.quantity,'########0.00#'),'.')+1,len(SALEdetail.quantity)))>0,Format(SALEdetail.quantity,'########0.0#'),cint(SALEdetail.quantity))+iif(val(mid(cstr(SALEdetail.freequantity),instr(format(SALEdetail.freequantity,'########0.00#'),'.')+1,len(SALEdetail.freequantity)))>0,Format(SALEdetail.freequantity,'########0.0#'),cint(SALEdetail.freequantity))+iif(val(mid(cstr(SALEdetail.repqty),instr(format(SALEdetail.repqty,'########0.00#'),'.')+1,len(SALEdetail.repqty)))>0,Format(SALEdetail.repqty,'########0.0#'),cint(SALEdetail.repqty))))  as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Samples subtract quantity plus freequantity, dated by the sample header's
                ' invdate.
                mysample = "select  '2' as Type1, sampledetail.pno1, val(sum(iif(val(mid(cstr(SAMPLEdetail.quantity),instr(format(SAMPLEdetail.quantity,'########0.00#'),'.')+1,len(SAMPLEdetail.quantity)))>0,Format(SAMPLEdetail.quantity,'########0.0#'),cint(SAMPLEdetail.quantity))+iif(val(mid(cstr(SAMPLEdetail.freequantity),instr(format(SAMPLEdetail.freequantity,'########0.00#'),'.')+1,len(SAMPLEdetail.freequantity)))>0,Format(SAMPLEdetail.freequantity,'########0.0#'),cint(SAMPLEdetail.freequantity))))  as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# )   " & OPRSTOCK & " group by pno1 "
                ' Transfers out subtract quantity, freequantity and repqty, dated by the
                ' transferout header's invdate.
                mytransferout = "select  '2' as Type1, transferoutdetail.pno1, val(sum(iif(val(mid(cstr(TRANSFEROUTdetail.quantity),instr(format(TRANSFEROUTdetail.quantity,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.quantity)))>0,Format(TRANSFEROUTdetail.quantity,'########0.0#'),cint(TRANSFEROUTdetail.quantity))+iif(val(mid(cstr(TRANSFEROUTdetail.freequantity),instr(format(TRANSFEROUTdetail.freequantity,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.freequantity)))>0,Format(TRANSFEROUTdetail.freequantity,'########0.0#'),cint(TRANSFEROUTdetail.freequantity))+iif(val(mid(cstr(TRANSFEROUTdetail.repqty),instr(format(TRANSFEROUTdetail.repqty,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.repqty)))>0,Format(TRANSFEROUTdetail.repqty,'########0.0#'),cint(TRANSFEROUTdetail.repqty))))  as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Debit notes subtract only when their status is 'F', dated by the debit header's
                ' creditdate.
                mydebit = "select  '2' as Type1, debitdetail.pno1, val(sum(iif(val(mid(cstr(DEBITdetail.quantity),instr(format(DEBITdetail.quantity,'########0.00#'),'.')+1,len(DEBITdetail.quantity)))>0,Format(DEBITdetail.quantity,'########0.0#'),cint(DEBITdetail.quantity))+iif(val(mid(cstr(DEBITdetail.quantityfree),instr(format(DEBITdetail.quantityfree,'########0.00#'),'.')+1,len(DEBITdetail.quantityfree)))>0,Format(DEBITdetail.quantityfree,'########0.0#'),cint(DEBITdetail.quantityfree))))  as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F' )   " & OPRSTOCK & " group by pno1 "
                ' Breakage subtracts quantity plus freequantity for breakage headers dated in the
                ' range.
                mybreakage = "select  '2' as Type1, breakagedetail.pno1, val(sum(iif(val(mid(cstr(BREAKAGEdetail.quantity),instr(format(BREAKAGEdetail.quantity,'########0.00#'),'.')+1,len(BREAKAGEdetail.quantity)))>0,Format(BREAKAGEdetail.quantity,'########0.0#'),cint(BREAKAGEdetail.quantity))+iif(val(mid(cstr(BREAKAGEdetail.freequantity),instr(format(BREAKAGEdetail.freequantity,'########0.00#'),'.')+1,len(BREAKAGEdetail.freequantity)))>0,Format(BREAKAGEdetail.freequantity,'########0.0#'),cint(BREAKAGEdetail.freequantity))))  as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "

                ' Shortage subtracts quantity plus freequantity for shortage headers dated in the
                ' range.
                myshortage = "select  '2' as Type1, shortagedetail.pno1, val(sum(iif(val(mid(cstr(SHORTAGEdetail.quantity),instr(format(SHORTAGEdetail.quantity,'########0.00#'),'.')+1,len(SHORTAGEdetail.quantity)))>0,Format(SHORTAGEdetail.quantity,'########0.0#'),cint(SHORTAGEdetail.quantity))+iif(val(mid(cstr(SHORTAGEdetail.freequantity),instr(format(SHORTAGEdetail.freequantity,'########0.00#'),'.')+1,len(SHORTAGEdetail.freequantity)))>0,Format(SHORTAGEdetail.freequantity,'########0.0#'),cint(SHORTAGEdetail.freequantity))))  as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#))   " & OPRSTOCK & " group by pno1 "

                ' Pack lines subtract quantity, freequantity and repqty less convqty. The
                ' converted part of a pack line is not taken out of stock here.
                mypack = "select  '2' as Type1, packdetail.pno1, val(sum(iif(val(mid(cstr(packdetail.quantity),instr(format(packdetail.quantity,'########0.00#'),'.')+1,len(packdetail.quantity)))>0,Format(packdetail.quantity,'########0.0#'),cint(packdetail.quantity))+iif(val(mid(cstr(packdetail.freequantity),instr(format(packdetail.freequantity,'########0.00#'),'.')+1,len(packdetail.freequantity)))>0,Format(packdetail.freequantity,'########0.0#'),cint(packdetail.freequantity))+iif(val(mid(cstr(packdetail.repqty),instr(format(packdetail.repqty,'########0.00#'),'.')+1,len(packdetail.repqty)))>0,Format(packdetail.repqty,'########0.0#'),cint(packdetail.repqty))-iif(val(mid(cstr(packdetail.convqty),instr(format(packdetail.convqty,'########0.00#'),'.')+1,len(packdetail.convqty)))>0,Format(packdetail.convqty,'########0.0#'),cint(packdetail.convqty))))  as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Hold entries subtract quantity plus freequantity for hold headers dated in the
                ' range.
                myhold = "select  '2' as Type1, holddetail.pno1, val(sum(iif(val(mid(cstr(holddetail.quantity),instr(format(holddetail.quantity,'########0.00#'),'.')+1,len(holddetail.quantity)))>0,Format(holddetail.quantity,'########0.0#'),cint(holddetail.quantity))+iif(val(mid(cstr(holddetail.freequantity),instr(format(holddetail.freequantity,'########0.00#'),'.')+1,len(holddetail.freequantity)))>0,Format(holddetail.freequantity,'########0.0#'),cint(holddetail.freequantity)))) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "

                ' Purchase returns count when their creditno matches the sno of a purchase dated
                ' in the range and their status is 'F'. The purchase's date decides the period.
                mypurreturn = "select  '2' as Type1, purreturndetail.pno1, val(sum(iif(val(mid(cstr(PURRETURNDETAIL.quantity),instr(format(PURRETURNDETAIL.quantity,'########0.00#'),'.')+1,len(PURRETURNDETAIL.quantity)))>0,Format(PURRETURNDETAIL.quantity,'########0.0#'),cint(PURRETURNDETAIL.quantity))+iif(val(mid(cstr(PURRETURNDETAIL.quantityfree),instr(format(PURRETURNDETAIL.quantityfree,'########0.00#'),'.')+1,len(PURRETURNDETAIL.quantityfree)))>0,Format(PURRETURNDETAIL.quantityfree,'########0.0#'),cint(PURRETURNDETAIL.quantityfree))))  as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' ))   " & OPRSTOCK & " group by pno1 "
                ' Returns against transfers in count when their creditno is the sno of a
                ' transferin dated in the range and their status is 'F'.
                mytinreturn = "select  '2' as Type1, tinreturndetail.pno1, val(sum(iif(val(mid(cstr(TINRETURNDETAIL.quantity),instr(format(TINRETURNDETAIL.quantity,'########0.00#'),'.')+1,len(TINRETURNDETAIL.quantity)))>0,Format(TINRETURNDETAIL.quantity,'########0.0#'),cint(TINRETURNDETAIL.quantity))+iif(val(mid(cstr(TINRETURNDETAIL.quantityfree),instr(format(TINRETURNDETAIL.quantityfree,'########0.00#'),'.')+1,len(TINRETURNDETAIL.quantityfree)))>0,Format(TINRETURNDETAIL.quantityfree,'########0.0#'),cint(TINRETURNDETAIL.quantityfree))))  as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' ))   " & OPRSTOCK & " group by pno1 "

                ' Replacements sent out subtract quantity plus freequantity, dated by the
                ' replaceout header's invdate.
                myreplaceout = "select  '2' as Type1, replaceoutdetail.pno1, val(sum(iif(val(mid(cstr(REPLACEOUTdetail.quantity),instr(format(REPLACEOUTdetail.quantity,'########0.00#'),'.')+1,len(REPLACEOUTdetail.quantity)))>0,Format(REPLACEOUTdetail.quantity,'########0.0#'),cint(REPLACEOUTdetail.quantity))+iif(val(mid(cstr(REPLACEOUTdetail.freequantity),instr(format(REPLACEOUTdetail.freequantity,'########0.00#'),'.')+1,len(REPLACEOUTdetail.freequantity)))>0,Format(REPLACEOUTdetail.freequantity,'########0.0#'),cint(REPLACEOUTdetail.freequantity))))  as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   " & OPRSTOCK & " group by pno1 "
                ' Processing input totals inpno1qty per inpno1, renamed pno1, and is tagged
                ' outward. It uses OPRSTOCKIN for the batch condition and, like processing output,
                ' joins the union only when PROCESSING exists.
                myprocessingin = "select  '2' as Type1, processingindetail.inpno1 as pno1, val(sum(iif(val(mid(cstr(processingINdetail.INpno1qty),instr(format(processingINdetail.INpno1qty,'########0.00#'),'.')+1,len(processingINdetail.INpno1qty)))>0,Format(processingINdetail.INpno1qty,'########0.0#'),cint(processingINdetail.INpno1qty))))  as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  " & OPRSTOCKIN & " group by inpno1"

            Else
                ' With a godown name, the same movement queries are built without a Type1 column
                ' and each adds godownname = Gname to its conditions. Inward sums stay positive
                ' while the outward ones further down are multiplied by -1, so one sum per product
                ' nets them. For example, 40 purchased and 25 sold in that godown give rows 40 and
                ' -25, and temp2 becomes 15.
                mypurchase = "select purchasedetail.pno1, val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled))+iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree))+iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl)))) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mycredit = "select creditdetail.pno1, val(sum(iif(val(mid(cstr(creditdetail.quantity),instr(format(creditdetail.quantity,'########0.00#'),'.')+1,len(creditdetail.quantity)))>0,Format(creditdetail.quantity,'########0.0#'),cint(creditdetail.quantity))+iif(val(mid(cstr(creditdetail.quantityfree),instr(format(creditdetail.quantityfree,'########0.00#'),'.')+1,len(creditdetail.quantityfree)))>0,Format(creditdetail.quantityfree,'########0.0#'),cint(creditdetail.quantityfree)))) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mytransferin = "select transferindetail.pno1, val(sum(iif(val(mid(cstr(transferindetail.qtybilled),instr(format(transferindetail.qtybilled,'########0.00#'),'.')+1,len(transferindetail.qtybilled)))>0,Format(transferindetail.qtybilled,'########0.0#'),cint(transferindetail.qtybilled))+iif(val(mid(cstr(transferindetail.qtyfree),instr(format(transferindetail.qtyfree,'########0.00#'),'.')+1,len(transferindetail.qtyfree)))>0,Format(transferindetail.qtyfree,'########0.0#'),cint(transferindetail.qtyfree))+iif(val(mid(cstr(transferindetail.qtyrepl),instr(format(transferindetail.qtyrepl,'########0.00#'),'.')+1,len(transferindetail.qtyrepl)))>0,Format(transferindetail.qtyrepl,'########0.0#'),cint(transferindetail.qtyrepl)))) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# )  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mysurplus = "select surplusdetail.pno1, val(sum(iif(val(mid(cstr(SURPLUSdetail.quantity),instr(format(SURPLUSdetail.quantity,'########0.00#'),'.')+1,len(SURPLUSdetail.quantity)))>0,Format(SURPLUSdetail.quantity,'########0.0#'),cint(SURPLUSdetail.quantity))+iif(val(mid(cstr(SURPLUSdetail.freequantity),instr(format(SURPLUSdetail.freequantity,'########0.00#'),'.')+1,len(SURPLUSdetail.freequantity)))>0,Format(SURPLUSdetail.freequantity,'########0.0#'),cint(SURPLUSdetail.freequantity)))) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mychallan = "select challandetail.pno1,val(sum(iif(val(mid(cstr(CHALLANdetail.qtybilled),instr(format(CHALLANdetail.qtybilled,'########0.00#'),'.')+1,len(CHALLANdetail.qtybilled)))>0,Format(CHALLANdetail.qtybilled,'########0.0#'),cint(CHALLANdetail.qtybilled))+iif(val(mid(cstr(CHALLANdetail.qtyfree),instr(format(CHALLANdetail.qtyfree,'########0.00#'),'.')+1,len(CHALLANdetail.qtyfree)))>0,Format(CHALLANdetail.qtyfree,'########0.0#'),cint(CHALLANdetail.qtyfree))+iif(val(mid(cstr(challandetail.qtyrepl),instr(format(challandetail.qtyrepl,'########0.00#'),'.')+1,len(challandetail.qtyrepl)))>0,Format(challandetail.qtyrepl,'########0.0#'),cint(challandetail.qtyrepl))-iif(val(mid(cstr(challandetail.convqty),instr(format(challandetail.convqty,'########0.00#'),'.')+1,len(challandetail.convqty)))>0,Format(challandetail.convqty,'########0.0#'),cint(challandetail.convqty)))) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mysalesreturn = "select salesreturndetail.pno1, val(sum(iif(val(mid(cstr(salesreturndetail.quantity),instr(format(salesreturndetail.quantity,'########0.00#'),'.')+1,len(salesreturndetail.quantity)))>0,Format(salesreturndetail.quantity,'########0.0#'),cint(salesreturndetail.quantity))+iif(val(mid(cstr(salesreturndetail.quantityfree),instr(format(salesreturndetail.quantityfree,'########0.00#'),'.')+1,len(salesreturndetail.quantityfree)))>0,Format(salesreturndetail.quantityfree,'########0.0#'),cint(salesreturndetail.quantityfree)))) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mytoutreturn = "select toutreturndetail.pno1, val(sum(iif(val(mid(cstr(toutreturndetail.quantity),instr(format(toutreturndetail.quantity,'########0.00#'),'.')+1,len(toutreturndetail.quantity)))>0,Format(toutreturndetail.quantity,'########0.0#'),cint(toutreturndetail.quantity))+iif(val(mid(cstr(toutreturndetail.quantityfree),instr(format(toutreturndetail.quantityfree,'########0.00#'),'.')+1,len(toutreturndetail.quantityfree)))>0,Format(toutreturndetail.quantityfree,'########0.0#'),cint(toutreturndetail.quantityfree)))) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myreplacein = "select replaceindetail.pno1," _
                & "val(sum(iif(val(mid(cstr(REPLACEINdetail.quantity),instr(format(REPLACEINdetail.quantity,'########0.00#'),'.')+1,len(REPLACEINdetail.quantity)))>0,Format(REPLACEINdetail.quantity,'########0.0#'),cint(REPLACEINdetail.quantity))" & _
                    "+iif(val(mid(cstr(REPLACEINdetail.quantityfree),instr(format(REPLACEINdetail.quantityfree,'########0.00#'),'.')+1,len(REPLACEINdetail.quantityfree)))>0,Format(REPLACEINdetail.quantityfree,'########0.0#'),cint(REPLACEINdetail.quantityfree))))" & _
                    " as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myrelease = "select releasedetail.pno1, val(sum(iif(val(mid(cstr(RELEASEdetail.quantity),instr(format(RELEASEdetail.quantity,'########0.00#'),'.')+1,len(RELEASEdetail.quantity)))>0,Format(RELEASEdetail.quantity,'########0.0#'),cint(RELEASEdetail.quantity))" & _
                    "+iif(val(mid(cstr(RELEASEdetail.freequantity),instr(format(RELEASEdetail.freequantity,'########0.00#'),'.')+1,len(RELEASEdetail.freequantity)))>0,Format(RELEASEdetail.freequantity,'########0.0#'),cint(RELEASEdetail.freequantity))))" & _
                    " as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mypackreturn = "select packreturndetail.pno1, val(sum(iif(val(mid(cstr(PACKreturndetail.quantity),instr(format(PACKreturndetail.quantity,'########0.00#'),'.')+1,len(PACKreturndetail.quantity)))>0,Format(PACKreturndetail.quantity,'########0.0#'),cint(PACKreturndetail.quantity))+iif(val(mid(cstr(PACKreturndetail.quantityfree),instr(format(PACKreturndetail.quantityfree,'########0.00#'),'.')+1,len(PACKreturndetail.quantityfree)))>0,Format(PACKreturndetail.quantityfree,'########0.0#'),cint(PACKreturndetail.quantityfree)))) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and convert=false) and (status='F' )) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                ' In this branch the processing queries put OPRSTOCKOUT or OPRSTOCKIN straight
                ' after the godown literal. The batch text supplies its own leading " and " and
                ' spaces.
                myprocessingout = "select processingoutdetail.outpno1 as pno1, val(sum(iif(val(mid(cstr(processingoutdetail.outpno1qty),instr(format(processingoutdetail.outpno1qty,'########0.00#'),'.')+1,len(processingoutdetail.outpno1qty)))>0,Format(processingoutdetail.outpno1qty,'########0.0#'),cint(processingoutdetail.outpno1qty)))) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'" & OPRSTOCKOUT & "group by outpno1"
                ' From here on every outward query in this branch applies *(-1) inside val. This
                ' covers sale, sample, transfer out, debit, breakage, shortage, pack, hold, both
                ' return kinds, replacements out and processing input.
                mysale = "select saledetail.pno1,val(sum(iif(val(mid(cstr(SALEdetail.quantity),instr(format(SALEdetail.quantity,'########0.00#'),'.')+1,len(SALEdetail.quantity)))>0,Format(SALEdetail.quantity,'########0.0#'),cint(SALEdetail.quantity))+iif(val(mid(cstr(SALEdetail.freequantity),instr(format(SALEdetail.freequantity,'########0.00#'),'.')+1,len(SALEdetail.freequantity)))>0,Format(SALEdetail.freequantity,'########0.0#'),cint(SALEdetail.freequantity))+iif(val(mid(cstr(SALEdetail.repqty),instr(format(SALEdetail.repqty,'########0.00#'),'.')+1,len(SALEdetail.repqty)))>0,Format(SALEdetail.repqty,'########0.0#'),cint(SALEdetail.repqty)))*(-1)) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mysample = "select sampledetail.pno1, val(sum(iif(val(mid(cstr(SAMPLEdetail.quantity),instr(format(SAMPLEdetail.quantity,'########0.00#'),'.')+1,len(SAMPLEdetail.quantity)))>0,Format(SAMPLEdetail.quantity,'########0.0#'),cint(SAMPLEdetail.quantity))+iif(val(mid(cstr(SAMPLEdetail.freequantity),instr(format(SAMPLEdetail.freequantity,'########0.00#'),'.')+1,len(SAMPLEdetail.freequantity)))>0,Format(SAMPLEdetail.freequantity,'########0.0#'),cint(SAMPLEdetail.freequantity)))*(-1)) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & _
                Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# )  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mytransferout = "select transferoutdetail.pno1, val(sum(iif(val(mid(cstr(TRANSFEROUTdetail.quantity),instr(format(TRANSFEROUTdetail.quantity,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.quantity)))>0,Format(TRANSFEROUTdetail.quantity,'########0.0#'),cint(TRANSFEROUTdetail.quantity))+iif(val(mid(cstr(TRANSFEROUTdetail.freequantity),instr(format(TRANSFEROUTdetail.freequantity,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.freequantity)))>0,Format(TRANSFEROUTdetail.freequantity,'########0.0#'),cint(TRANSFEROUTdetail.freequantity))+iif(val(mid(cstr(TRANSFEROUTdetail.repqty),instr(format(TRANSFEROUTdetail.repqty,'########0.00#'),'.')+1,len(TRANSFEROUTdetail.repqty)))>0,Format(TRANSFEROUTdetail.repqty,'########0.0#'),cint(TRANSFEROUTdetail.repqty)))*(-1)) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mydebit = "select debitdetail.pno1, val(sum(iif(val(mid(cstr(DEBITdetail.quantity),instr(format(DEBITdetail.quantity,'########0.00#'),'.')+1,len(DEBITdetail.quantity)))>0,Format(DEBITdetail.quantity,'########0.0#'),cint(DEBITdetail.quantity))+iif(val(mid(cstr(DEBITdetail.quantityfree),instr(format(DEBITdetail.quantityfree,'########0.00#'),'.')+1,len(DEBITdetail.quantityfree)))>0,Format(DEBITdetail.quantityfree,'########0.0#'),cint(DEBITdetail.quantityfree)))*(-1)) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mybreakage = "select breakagedetail.pno1, val(sum(iif(val(mid(cstr(BREAKAGEdetail.quantity),instr(format(BREAKAGEdetail.quantity,'########0.00#'),'.')+1,len(BREAKAGEdetail.quantity)))>0,Format(BREAKAGEdetail.quantity,'########0.0#'),cint(BREAKAGEdetail.quantity))+iif(val(mid(cstr(BREAKAGEdetail.freequantity),instr(format(BREAKAGEdetail.freequantity,'########0.00#'),'.')+1,len(BREAKAGEdetail.freequantity)))>0,Format(BREAKAGEdetail.freequantity,'########0.0#'),cint(BREAKAGEdetail.freequantity)))*(-1)) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myshortage = "select shortagedetail.pno1, val(sum(iif(val(mid(cstr(SHORTAGEdetail.quantity),instr(format(SHORTAGEdetail.quantity,'########0.00#'),'.')+1,len(SHORTAGEdetail.quantity)))>0,Format(SHORTAGEdetail.quantity,'########0.0#'),cint(SHORTAGEdetail.quantity))+iif(val(mid(cstr(SHORTAGEdetail.freequantity),instr(format(SHORTAGEdetail.freequantity,'########0.00#'),'.')+1,len(SHORTAGEdetail.freequantity)))>0,Format(SHORTAGEdetail.freequantity,'########0.0#'),cint(SHORTAGEdetail.freequantity)))*(-1)) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#))  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mypack = "select packdetail.pno1, val(sum(iif(val(mid(cstr(packdetail.quantity),instr(format(packdetail.quantity,'########0.00#'),'.')+1,len(packdetail.quantity)))>0,Format(packdetail.quantity,'########0.0#'),cint(packdetail.quantity))+iif(val(mid(cstr(packdetail.freequantity),instr(format(packdetail.freequantity,'########0.00#'),'.')+1,len(packdetail.freequantity)))>0,Format(packdetail.freequantity,'########0.0#'),cint(packdetail.freequantity))+iif(val(mid(cstr(packdetail.repqty),instr(format(packdetail.repqty,'########0.00#'),'.')+1,len(packdetail.repqty)))>0,Format(packdetail.repqty,'########0.0#'),cint(packdetail.repqty))-iif(val(mid(cstr(packdetail.convqty),instr(format(packdetail.convqty,'########0.00#'),'.')+1,len(packdetail.convqty)))>0,Format(packdetail.convqty,'########0.0#'),cint(packdetail.convqty)))*(-1)) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#   And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myhold = "select holddetail.pno1, val(sum(iif(val(mid(cstr(holddetail.quantity),instr(format(holddetail.quantity,'########0.00#'),'.')+1,len(holddetail.quantity)))>0,Format(holddetail.quantity,'########0.0#'),cint(holddetail.quantity))+iif(val(mid(cstr(holddetail.freequantity),instr(format(holddetail.freequantity,'########0.00#'),'.')+1,len(holddetail.freequantity)))>0,Format(holddetail.freequantity,'########0.0#'),cint(holddetail.freequantity)))*(-1)) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mypurreturn = "select purreturndetail.pno1, val(sum(iif(val(mid(cstr(PURRETURNDETAIL.quantity),instr(format(PURRETURNDETAIL.quantity,'########0.00#'),'.')+1,len(PURRETURNDETAIL.quantity)))>0,Format(PURRETURNDETAIL.quantity,'########0.0#'),cint(PURRETURNDETAIL.quantity))+iif(val(mid(cstr(PURRETURNDETAIL.quantityfree),instr(format(PURRETURNDETAIL.quantityfree,'########0.00#'),'.')+1,len(PURRETURNDETAIL.quantityfree)))>0,Format(PURRETURNDETAIL.quantityfree,'########0.0#'),cint(PURRETURNDETAIL.quantityfree)))*(-1)) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                mytinreturn = "select tinreturndetail.pno1, val(sum(iif(val(mid(cstr(TINRETURNDETAIL.quantity),instr(format(TINRETURNDETAIL.quantity,'########0.00#'),'.')+1,len(TINRETURNDETAIL.quantity)))>0,Format(TINRETURNDETAIL.quantity,'########0.0#'),cint(TINRETURNDETAIL.quantity))+iif(val(mid(cstr(TINRETURNDETAIL.quantityfree),instr(format(TINRETURNDETAIL.quantityfree,'########0.00#'),'.')+1,len(TINRETURNDETAIL.quantityfree)))>0,Format(TINRETURNDETAIL.quantityfree,'########0.0#'),cint(TINRETURNDETAIL.quantityfree)))*(-1)) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myreplaceout = "select replaceoutdetail.pno1, val(sum(iif(val(mid(cstr(REPLACEOUTdetail.quantity),instr(format(REPLACEOUTdetail.quantity,'########0.00#'),'.')+1,len(REPLACEOUTdetail.quantity)))>0,Format(REPLACEOUTdetail.quantity,'########0.0#'),cint(REPLACEOUTdetail.quantity))+iif(val(mid(cstr(REPLACEOUTdetail.freequantity),instr(format(REPLACEOUTdetail.freequantity,'########0.00#'),'.')+1,len(REPLACEOUTdetail.freequantity)))>0,Format(REPLACEOUTdetail.freequantity,'########0.0#'),cint(REPLACEOUTdetail.freequantity)))*(-1)) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'   " & OPRSTOCK & " group by pno1 "
                myprocessingin = "select processingindetail.inpno1 as pno1, val(sum(iif(val(mid(cstr(processingINdetail.INpno1qty),instr(format(processingINdetail.INpno1qty,'########0.00#'),'.')+1,len(processingINdetail.INpno1qty)))>0,Format(processingINdetail.INpno1qty,'########0.0#'),cint(processingINdetail.INpno1qty)))*(-1)) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & _
Mid(dtt, 4, 2) & "-" & Mid(dtt, 1, 2) & "-" & Mid(dtt, 7, 4) & "# and #" & _
Mid(yrto, 4, 2) & "-" & Mid(yrto, 1, 2) & "-" & Mid(yrto, 7, 4) & "#  And godownname='" & Gname & "'" & OPRSTOCKIN & "group by inpno1"

            End If
            ' The company table is no longer needed once dtt has been read from it.
            If Not IsNothing(mytemp21) Then mytemp21.Dispose()
            ' Each movement query is paired with another through UNION ALL inside a derived table,
            ' and the pairs are chained with further UNION ALLs. The outer query then sums temp
            ' per Type1 and pno1. UNION ALL keeps equal rows: a purchase of 5 and a credit of 5
            ' for one product are both ('1', pno1, 5) and total 10, where UNION would keep one
            ' row. Any query added to or removed from this text needs its "Select * from (" and
            ' closing brackets balanced.
            If PROCEXACT = True Then
                mystring = "Select Type1,pno1, sum(temp) as temp2 from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & mypurchase & vbCr & " UNION ALL " & vbCr & mycredit & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mytransferin & vbCr & " UNION ALL " & vbCr & myhold & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysurplus & vbCr & " UNION ALL " & vbCr & mysale & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysample & vbCr & " UNION ALL " & vbCr & mytransferout & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mydebit & vbCr & " UNION ALL " & vbCr & mypurreturn & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mytinreturn & vbCr & " UNION ALL " & vbCr & mybreakage & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & myshortage & vbCr & " UNION ALL " & vbCr & myreplacein & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & myreplaceout & vbCr & " UNION ALL " & vbCr & myrelease & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mypack & vbCr & " UNION ALL " & vbCr & mychallan & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysalesreturn & vbCr & " UNION ALL " & vbCr & mytoutreturn & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mypackreturn & vbCr & " UNION ALL " & vbCr & myprocessingout & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & myprocessingin & " )) group by Type1,pno1 order by pno1,Type1 "
            Else
                ' When no PROCESSING table exists, the union is the same but without the two
                ' processing queries. Pack returns close it on their own rather than in a pair.
                mystring = "Select Type1,pno1, sum(temp) as temp2 from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & "Select * from (" _
                & mypurchase & vbCr & " UNION ALL " & vbCr & mycredit & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mytransferin & vbCr & " UNION ALL " & vbCr & myhold & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysurplus & vbCr & " UNION ALL " & vbCr & mysale & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysample & vbCr & " UNION ALL " & vbCr & mytransferout & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mydebit & vbCr & " UNION ALL " & vbCr & mypurreturn & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mytinreturn & vbCr & " UNION ALL " & vbCr & mybreakage & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & myshortage & vbCr & " UNION ALL " & vbCr & myreplacein & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & myreplaceout & vbCr & " UNION ALL " & vbCr & myrelease & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mypack & vbCr & " UNION ALL " & vbCr & mychallan & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mysalesreturn & vbCr & " UNION ALL " & vbCr & mytoutreturn & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" _
                & mypackreturn & " ))  group by Type1,pno1 order by pno1,Type1 "
            End If
            ' The warehouse queries carry no Type1 column and their outward totals are already
            ' negative, so every row is tagged '1' and the totals are summed per pno1.
            If Gname <> "" Then
                mystring = Replace(mystring, "Select Type1,pno1,", "Select '1' as Type1,pno1,")
                mystring = Replace(mystring, "group by Type1,pno1 order by pno1,Type1", "group by pno1 order by pno1")
            End If
            ' The movement totals replace whatever table the caller passed in. A fresh adapter is
            ' created so the earlier opening query's command is not reused.
            mytemp200 = Nothing
            mytemp200 = New DataTable
            myadapter0001 = Nothing
            myadapter0001 = New OleDbDataAdapter
            myadapter0001.SelectCommand = New OleDbCommand(mystring, myconn1000)
            myadapter0001.Fill(mytemp200)
            ' myoprsd holds the raw movement totals only until the balance table is read back from
            ' temp1 and replaces it.
            If mytemp200.Rows.Count > 0 Then
                myoprsd = mytemp200.Copy
            End If

            ' mytemp22 is a copy of the movement totals. The merge loop counts rows per product in
            ' it, and it stays an empty table when there are no movements.
            If mytemp200.Rows.Count > 0 Then
                mytemp22 = mytemp200.Copy
            End If

            ' temp1 is always cleared, and refilled when there are movements or openings. It is shared working
            ' storage with numeric columns dlong (product) and dlong1 (balance).
            mystring = "delete * from temp1"
            mycommand = New OleDbCommand(mystring, myconn1000)
            mycommand.ExecuteNonQuery()
            ' temp1 is filled only when there are movements or openings. Otherwise it stays empty
            ' after the delete above, and myoprsd comes back empty.
            If mytemp200.Rows.Count > 0 Or mytemp2000.Rows.Count > 0 Then
                ' Loading the now empty temp1 gives the dataset table "tNew" the columns of temp1,
                ' so NewRow below has dlong and dlong1.
                mystring = "Select * from temp1"
                mydataset = New DataSet
                myadapter = New OleDbDataAdapter
                myadapter.SelectCommand = New OleDbCommand(mystring, myconn1000)
                ' The command builder derives the INSERT used by Update from this SELECT on temp1,
                ' so the builder must be tied to the adapter before Update runs.
                mycmdBuild = New OleDbCommandBuilder(myadapter)
                myadapter.Fill(mydataset, "tNew")
                ' Each product appears at most twice in mytemp200, once per Type1, because the
                ' movements are grouped by Type1 and pno1. The loop folds both rows into one temp1
                ' row holding opening plus inward minus outward. For example, an opening of 100
                ' with 40 inward and 25 outward writes dlong1 = 115. A product with only an
                ' opening balance gets its row from the loop after this one.
                For i = 0 To mytemp200.Rows.Count - 1
                    ' The filter puts pno1 in unquoted, so it is matched as a number. A product
                    ' with no opening row starts from 0.
                    dr1 = mytemp2000.Select("pno1=" & mytemp200.Rows(i).Item("pno1"))
                    mybal = 0
                    If dr1.Length > 0 Then
                        ' The opening query groups by pno1, so at most one row matches and the
                        ' first is taken.
                        mybal = dr1(0).Item("temp2")
                    End If
                    ' A null movement total leaves the balance at the opening figure, and that
                    ' figure is still written below.
                    If Not IsDBNull(mytemp200.Rows(i).Item("temp2")) Then

                        ' In the godown branch every row is tagged '1' and already carries the net
                        ' figure, so this addition alone yields opening plus net movement.
                        If mytemp200.Rows(i).Item("type1") = "1" Then
                            mybal = mybal + mytemp200.Rows(i).Item("temp2")
                        End If
                        ' Counting the product's rows in the copy shows whether an outward row
                        ' follows this inward one. Grouping by Type1 and pno1 gives at most two
                        ' rows per product.
                        dr = mytemp22.Select("pno1=" & mytemp200.Rows(i).Item("pno1"))
                        ' Raising i moves the loop to the outward row, so both rows are folded in
                        ' one pass and the outward row is not visited again as a separate product.
                        ' Since i is the For control variable, the change carries into the next
                        ' Next.
                        If dr.Length > 1 Then
                            i = i + 1
                            ' If the advance runs past the last row, Continue For ends the loop
                            ' without writing a row for that index.
                            If i = mytemp200.Rows.Count Then
                                Continue For
                            End If
                        End If
                        ' The row at i is now either the product's only row or its outward row. A
                        ' product with outward movement alone gets 0 or its opening, minus the
                        ' outward total.
                        If mytemp200.Rows(i).Item("type1") = "2" Then
                            mybal = mybal - mytemp200.Rows(i).Item("temp2")
                        End If
                    End If

                    ' The new row is added to the table before its values are set. It is still in
                    ' the Added state, so Update inserts it with the final values.
                    mydatarow = mydataset.Tables(0).NewRow
                    mydataset.Tables(0).Rows.Add(mydatarow)
                    mydatarow("dlong") = mytemp200.Rows(i).Item("pno1")
                    mydatarow("dlong1") = mybal
                Next i
                ' Products with an opening but no movement row get their opening total unchanged
                ' as the balance. An opening of 100 with nothing moved writes dlong1 = 100.
                For i = 0 To mytemp2000.Rows.Count - 1
                    ' The filter again compares pno1 as a number, and any match means the first
                    ' loop already wrote that product.
                    If mytemp200.Select("pno1=" & mytemp2000.Rows(i).Item("pno1")).Length = 0 Then
                        mydatarow = mydataset.Tables(0).NewRow
                        mydataset.Tables(0).Rows.Add(mydatarow)
                        mydatarow("dlong") = mytemp2000.Rows(i).Item("pno1")
                        mydatarow("dlong1") = mytemp2000.Rows(i).Item("temp2")
                    End If
                Next i
                ' Brackets are set as quote characters when the provider supplied none, so the
                ' generated INSERT quotes temp1's table and column names.
                If mycmdBuild.QuotePrefix.Length = 0 Then
                    mycmdBuild.QuotePrefix = "["
                    mycmdBuild.QuoteSuffix = "]"
                End If
                ' Building the INSERT before Update makes the builder produce it from the temp1
                ' schema now.
                mycmdBuild.GetInsertCommand()
                ' Update sends one INSERT for each row added to "tNew" above, writing all balances
                ' into temp1.
                myadapter.Update(mydataset, "tNew")
            End If
            ' The columns are renamed so myoprsd has pno1 and temp2, the same shape the
            ' early-return path gives by copying the opening totals.
            mystring = "SElect dlong as pno1,dlong1 as temp2 from temp1"

            ' myoprsd is replaced here on every path that got past the date check, so callers see
            ' the merged balances rather than the raw movement totals.
            myoprsd = Nothing
            myoprsd = New DataTable
            myadapter0001 = Nothing
            myadapter0001 = New OleDbDataAdapter
            myadapter0001.SelectCommand = New OleDbCommand(mystring, myconn1000)
            myadapter0001.Fill(myoprsd)
            If Not IsNothing(mytemp1) Then mytemp1.Dispose()
            ' The result is the balance from the last pass of the first merge loop. If that loop
            ' made no pass, the result is the 0 set before the date check.
            MR_ReturnOpeningStock_WithFormat10122020 = mybal
        End If
        ' Both branches reach this Close, including the early-return one, because the result is
        ' assigned to the function name rather than returned.
        myconn1000.Close()
    End Function

    ''' <summary>
    ''' Turns a comma-separated batch list into the body of an SQL IN list. Quoted items are read
    ''' with '' as an escaped quote and then quoted again. Unquoted items that parse as plain
    ''' decimals stay bare, other text is quoted with its quotes doubled, and blank items are
    ''' skipped. Traced, 12, abc, 'x''y' ,,  -3.5 becomes 12,'abc','x''y',-3.5. An empty or
    ''' all-blank list returns an empty string, which turns the batch filter off.
    ''' </summary>
    Private Shared Function BatchInList(ByVal batchList As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        Dim pos As Integer = 0
        ' pos is the scan position. Each pass of the outer loop reads one item and leaves pos just
        ' after the comma that ends it, or at the end of the string.
        Dim n As Integer = batchList.Length
        Do While pos < n
            ' Whitespace before an item is skipped, and a list that ends in whitespace stops here
            ' without adding an item.
            Do While pos < n AndAlso Char.IsWhiteSpace(batchList(pos))
                pos += 1
            Loop
            If pos >= n Then Exit Do
            Dim comma As Integer
            ' A leading quote starts a quoted item. Its text runs to the next single quote that is
            ' not doubled, so a comma inside the quotes stays part of the item.
            If batchList(pos) = "'"c Then
                Dim sb As New System.Text.StringBuilder
                pos += 1
                Do While pos < n
                    If batchList(pos) = "'"c Then
                        ' Two quotes in a row stand for one quote in the value and consume two
                        ' characters. A lone quote closes the item.
                        If pos + 1 < n AndAlso batchList(pos + 1) = "'"c Then
                            sb.Append("'"c)
                            pos += 2
                        Else
                            pos += 1
                            Exit Do
                        End If
                    Else
                        sb.Append(batchList(pos))
                        pos += 1
                    End If
                Loop
                ' The value is written out with its quotes doubled again and wrapped in quotes, so
                ' 'x''y' comes out unchanged. A quoted item that is never closed keeps everything
                ' to the end of the list.
                items.Add("'" & sb.ToString().Replace("'", "''") & "'")
                ' Any text between the closing quote and the next comma is skipped, and scanning
                ' resumes after that comma or ends.
                comma = batchList.IndexOf(","c, pos)
                If comma < 0 Then comma = n
                pos = comma + 1
            Else
                ' An unquoted item runs to the next comma or the end of the list and is trimmed.
                ' Two commas in a row give an empty item, which is dropped.
                comma = batchList.IndexOf(","c, pos)
                If comma < 0 Then comma = n
                Dim item As String = batchList.Substring(pos, comma - pos).Trim()
                pos = comma + 1
                If item <> "" Then
                    Dim num As Decimal
                    ' Only an optional sign and a decimal point are accepted, read with the
                    ' invariant culture. 12, -3.5 and .5 stay bare, while 1e3 or a value with a
                    ' thousands separator is quoted as text.
                    If Decimal.TryParse(item, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, num) Then
                        items.Add(item)
                    Else
                        ' Non-numeric text is quoted with its quotes doubled. For example, a batch
                        ' written A'1 becomes 'A''1', which compares as a string in the IN list.
                        items.Add("'" & item.Replace("'", "''") & "'")
                    End If
                End If
            End If
        Loop
        ' The items are joined with commas and no spaces. No items gives an empty string, and the
        ' caller then leaves the batch condition out.
        Return String.Join(",", items.ToArray())
    End Function

End Class
