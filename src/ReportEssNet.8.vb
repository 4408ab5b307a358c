Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports QuareNex.clsFillCombo


Partial Public Class ReportEssNet


    ''' <summary>
    ''' Returns a stock figure per product as at cdtt. It starts from the prodstockopening rows,
    ''' adds inward movements and subtracts outward movements dated from the company's yearfrom to
    ''' the day before cdtt. Godown (Gname) and batch (BATCH_NO) filters are optional. The results
    ''' go back through the ByRef tables: mytemp2000 holds the opening rows, mytemp200 the grouped
    ''' movement totals, and myoprsd the final pno1/temp2 list read back from the temp1 table.
    ''' </summary>
    Function MR_ReturnOpeningStock_Gconv011220(ByVal pco As Long, ByVal cdtt As Date, ByVal constring As String, ByRef mytemp2000 As DataTable, ByRef mytemp200 As DataTable, ByRef myoprsd As DataTable, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "") As Object
        ' Under Resume Next a failing statement is skipped and the next one runs. A query that
        ' errors therefore leaves its DataTable empty and the function carries on, so callers and
        ' maintainers should check table contents rather than expect an exception.
        On Error Resume Next
        Dim PMSErrorLog As New clsPmsErrorLog

        ' Gname is placed inside '...' literals in every godown query, so each single quote is
        ' doubled first. For example, Main's Store becomes Main''s Store in the SQL text.
        Gname = Replace(Gname, "'", "''")

        ' Stores the caller's connection string in the shared pmsConnectionString before
        ' pmsOpenConnection is called for pconn.
        pmsConnectionString = constring
        Dim pconn As OleDbConnection = New OleDbConnection
        ' pconn is used for the whole function: the schema lookup, every Fill, the delete on temp1
        ' and the inserts all go through this one connection.
        pmsOpenConnection(pconn)
        Dim adapt As OleDbDataAdapter = New OleDbDataAdapter
        Dim str As String
        Dim resqty As Double, flag As Object
        Dim pdate As Date, adate As Date, s As String, s1 As String, s2 As String, s3 As String, s4 As String
        Dim s5 As String, s6 As String, s7 As String, s8 As String, s9 As String, s10 As String
        Dim s11 As String, s12 As String, s13 As String, s14 As String, s15 As String, s16 As String
        Dim s17 As String, s18 As String, s19 As String, s20 As String, s21 As String, s22 As String
        Dim s23 As String, s24 As String, s25 As String, s26 As String, s27 As String
        Dim cmd As OleDbCommand, adp As OleDbDataAdapter
        Dim ds1 As New DataSet, custcmdbr1 As OleDbCommandBuilder = New OleDbCommandBuilder()
        Dim dr1 As DataRow
        Dim drarr1() As DataRow
        Dim drarr2() As DataRow
        Dim myoprsd11 As New DataTable
        Dim myoprsd21 As New DataTable
        Dim myoprsd31 As New DataTable
        Dim companysettingstable As New DataTable
        Dim myoprsd51 As New DataTable
        Dim myoprsd41 As New DataTable
        ' BATCH_NO is concatenated verbatim inside IN ( ), so the caller must pass a ready
        ' comma-separated list written as SQL literals, such as 12,15 or 'A1','B2'. Four fragments
        ' are built because the filter is appended in different positions and against different
        ' tables.
        If BATCH_NO <> "" Then
            ' s17 begins with "and" so it can follow the date or godown condition already present
            ' in the movement and opening queries.
            s17 = " and BATCHNO IN (" & BATCH_NO & ") "
            ' str has no leading "and". It is used only where the batch list is the entire WHERE
            ' condition of the opening-stock query.
            str = " BATCHNO IN (" & BATCH_NO & ") "
            ' The processing queries join a detail table to processing, so their batch fragments
            ' name processingindetail or processingoutdetail explicitly.
            s11 = " and  processingindetail.BATCHNO IN (" & BATCH_NO & ") "
            s14 = " and  processingoutdetail.BATCHNO IN (" & BATCH_NO & ") "
        Else
            ' With no batch list every fragment is an empty string, so concatenating it leaves
            ' each query without a batch condition.
            s17 = ""
            s11 = ""
            s14 = ""
            str = ""
        End If

        '///  check processing is there or not 
        Dim schema(3) As String
        ' For the "Tables" collection the restriction slots are catalog, schema, table name and
        ' table type. Only slot 2 is set, so the lookup returns a row only when a table named
        ' PROCESSING exists.
        schema(2) = "PROCESSING"
        Dim pschemaTable As New DataTable
        ' GetSchema needs the open connection. Its row count sets flag, which later decides
        ' whether the processing queries s19 and s27 are included in the union.
        pschemaTable = pconn.GetSchema("Tables", schema)
        If pschemaTable.Rows.Count = 0 Then
            flag = False
        Else
            flag = True
        End If

        ' Movements are summed up to the day before cdtt, so the result is the stock at the start
        ' of cdtt. For example, a cdtt of 10 April gives an adate of 9 April.
        adate = cdtt.AddDays(-1)

        '//////////yearfrom ///yearto of the company /////
        s = "SELECT yearfrom, yearto,prefix From company"
        ' The settings table is rebuilt before the fill so it holds only the company row read
        ' here.
        companysettingstable = Nothing
        companysettingstable = New DataTable
        adapt.SelectCommand = New OleDbCommand(s, pconn)
        adapt.Fill(companysettingstable)
        ' Only the first company row is read, and its yearfrom becomes pdate, the start of the
        ' movement window. If company has no rows this line fails, Resume Next skips it, and pdate
        ' keeps the default Date value.
        pdate = companysettingstable.Rows(0).Item("yearfrom")
        '//////////yearfrom ///yearto of the company /////

        '/////////////////////  opening stock  /////////////////////////////
        If Gname = "" Then
            ' Each of the four opening-stock queries sums quantity plus quantityfree per pno1,
            ' ordered by pno1, giving one row per product in column temp2. The branch chosen
            ' depends on whether a godown name and a batch list were given.
            If s17 <> "" Then
                ' No godown but a batch list: the batch condition alone forms the WHERE clause,
                ' which is why str is used instead of s17.
                s = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where " & str & " group by pno1 order by pno1 "
            Else
                s = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening  group by pno1 order by pno1"
            End If
        Else
            If s17 <> "" Then
                ' Godown plus batch: the quoted Godownname condition comes first, so s17 with its
                ' leading "and" can follow it.
                s = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "' " & s17 & " group by pno1 order by pno1"
            Else
                s = "select pno1,sum(quantity+quantityfree) as temp2 from prodstockopening where  Godownname ='" & Gname & "'  group by pno1 order by pno1"
            End If
        End If
        '/////////start mytemp2000
        mytemp2000 = Nothing
        ' mytemp2000 is the caller's ByRef table. It is rebound to a new table rather than
        ' cleared, so the caller receives the opening rows whatever it passed in.
        mytemp2000 = New DataTable
        adapt.SelectCommand = New OleDbCommand(s, pconn)
        adapt.Fill(mytemp2000)
        resqty = 0
        ' When adate is earlier than pdate, cdtt falls on or before yearfrom and there is no
        ' movement window. myoprsd gets a copy of the opening rows and 0 is returned before
        ' mytemp200 is touched. Example: yearfrom 1 April with cdtt 1 April gives adate 31 March,
        ' which triggers this exit.
        If adate < pdate Then
            myoprsd = mytemp2000.Copy
            MR_ReturnOpeningStock_Gconv011220 = resqty
            Exit Function
        End If
        '/////////////////////  opening stock  /////////////////////////////

        If Gname = "" Then
            ' Every movement query builds its date literals the same way. Mid takes characters
            ' from the Date's string form, which assumes two-digit dd/MM/yyyy text, and swaps day
            ' and month into #MM-dd-yyyy# for Access. For example, 05/04/2023 becomes
            ' #04-05-2023#, read as 5 April. Purchase lines are tagged Type1 '1' and sum
            ' qtybilled, qtyfree and qtyrepl per pno1.
            s21 = "select  '1' as Type1,  purchasedetail.pno1, val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled))+iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree))+iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl))))  as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "
            ' Each quantity passes through the same iif. If the digits after the point are
            ' nonzero, it uses Format with at most two decimals; otherwise it uses CInt. So 2.5
            ' yields 2.5 and 3 yields 3. Credit note lines count inward only when status is 'F'
            ' and the credit date lies in the window.
            s16 = "select  '1' as Type1, creditdetail.pno1, val(sum(iif(val(mid(cstr(creditdetail.quantity),instr(format(creditdetail.quantity,'########0.00#'),'.')+1,len(creditdetail.quantity)))>0,Format(creditdetail.quantity,'########0.0#'),cint(creditdetail.quantity))+iif(val(mid(cstr(creditdetail.quantityfree),instr(format(creditdetail.quantityfree,'########0.00#'),'.')+1,len(creditdetail.quantityfree)))>0,Format(creditdetail.quantityfree,'########0.0#'),cint(creditdetail.quantityfree)))) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F')    " & s17 & " group by pno1 "

            ' Transfer-in lines count inward using the same three quantity columns as purchases,
            ' dated by the header sdate.
            s20 = "select  '1' as Type1, transferindetail.pno1, val(sum(iif(val(mid(cstr(transferindetail.qtybilled),instr(format(transferindetail.qtybilled,'########0.00#'),'.')+1,len(transferindetail.qtybilled)))>0,Format(transferindetail.qtybilled,'########0.0#'),cint(transferindetail.qtybilled))+iif(val(mid(cstr(transferindetail.qtyfree),instr(format(transferindetail.qtyfree,'########0.00#'),'.')+1,len(transferindetail.qtyfree)))>0,Format(transferindetail.qtyfree,'########0.0#'),cint(transferindetail.qtyfree))+iif(val(mid(cstr(transferindetail.qtyrepl),instr(format(transferindetail.qtyrepl,'########0.00#'),'.')+1,len(transferindetail.qtyrepl)))>0,Format(transferindetail.qtyrepl,'########0.0#'),cint(transferindetail.qtyrepl))))  as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# )   " & s17 & " group by pno1 "

            ' Surplus lines add quantity and freequantity as inward stock, dated by the surplus
            ' invdate.
            s13 = "select  '1' as Type1, surplusdetail.pno1, val(sum(iif(val(mid(cstr(surplusdetail.quantity),instr(format(surplusdetail.quantity,'########0.00#'),'.')+1,len(surplusdetail.quantity)))>0,Format(surplusdetail.quantity,'########0.0#'),cint(surplusdetail.quantity))+iif(val(mid(cstr(surplusdetail.freequantity),instr(format(surplusdetail.freequantity,'########0.00#'),'.')+1,len(surplusdetail.freequantity)))>0,Format(surplusdetail.freequantity,'########0.0#'),cint(surplusdetail.freequantity)))) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Challan lines add qtybilled and qtyfree but subtract convqty. A line with 10 billed,
            ' 2 free and 3 converted therefore contributes 9.
            s8 = "select  '1' as Type1, challandetail.pno1,val(sum(iif(val(mid(cstr(challandetail.qtybilled),instr(format(challandetail.qtybilled,'########0.00#'),'.')+1,len(challandetail.qtybilled)))>0,Format(challandetail.qtybilled,'########0.0#'),cint(challandetail.qtybilled))+iif(val(mid(cstr(challandetail.qtyfree),instr(format(challandetail.qtyfree,'########0.00#'),'.')+1,len(challandetail.qtyfree)))>0,Format(challandetail.qtyfree,'########0.0#'),cint(challandetail.qtyfree))-iif(val(mid(cstr(challandetail.convqty),instr(format(challandetail.convqty,'########0.00#'),'.')+1,len(challandetail.convqty)))>0,Format(challandetail.convqty,'########0.0#'),cint(challandetail.convqty)))) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Sales return lines have no date of their own here. They are chosen when their
            ' creditno matches a sale invno whose invdate lies in the window and their status is
            ' 'F'.
            s2 = "select  '1' as Type1, salesreturndetail.pno1, val(sum(iif(val(mid(cstr(salesreturndetail.quantity),instr(format(salesreturndetail.quantity,'########0.00#'),'.')+1,len(salesreturndetail.quantity)))>0,Format(salesreturndetail.quantity,'########0.0#'),cint(salesreturndetail.quantity))+iif(val(mid(cstr(salesreturndetail.quantityfree),instr(format(salesreturndetail.quantityfree,'########0.00#'),'.')+1,len(salesreturndetail.quantityfree)))>0,Format(salesreturndetail.quantityfree,'########0.0#'),cint(salesreturndetail.quantityfree)))) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' ))   " & s17 & " group by pno1 "
            ' Transfer-out return lines are chosen the same way: their creditno must match a
            ' transferout invno dated in the window, with status 'F'.
            s15 = "select  '1' as Type1, toutreturndetail.pno1, val(sum(iif(val(mid(cstr(toutreturndetail.quantity),instr(format(toutreturndetail.quantity,'########0.00#'),'.')+1,len(toutreturndetail.quantity)))>0,Format(toutreturndetail.quantity,'########0.0#'),cint(toutreturndetail.quantity))+iif(val(mid(cstr(toutreturndetail.quantityfree),instr(format(toutreturndetail.quantityfree,'########0.00#'),'.')+1,len(toutreturndetail.quantityfree)))>0,Format(toutreturndetail.quantityfree,'########0.0#'),cint(toutreturndetail.quantityfree)))) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' ))   " & s17 & " group by pno1 "

            ' Replace-in lines count inward when status is 'F', dated by the replacein creditdate.
            s18 = "select  '1' as Type1, replaceindetail.pno1,val(sum(iif(val(mid(cstr(replaceindetail.quantity),instr(format(replaceindetail.quantity,'########0.00#'),'.')+1,len(replaceindetail.quantity)))>0,Format(replaceindetail.quantity,'########0.0#'),cint(replaceindetail.quantity))+iif(val(mid(cstr(replaceindetail.quantityfree),instr(format(replaceindetail.quantityfree,'########0.00#'),'.')+1,len(replaceindetail.quantityfree)))>0,Format(replaceindetail.quantityfree,'########0.0#'),cint(replaceindetail.quantityfree)))) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F' )   " & s17 & " group by pno1 "

            ' Release lines count inward by the release invdate.
            s6 = "select  '1' as Type1, releasedetail.pno1, val(sum(iif(val(mid(cstr(releasedetail.quantity),instr(format(releasedetail.quantity,'########0.00#'),'.')+1,len(releasedetail.quantity)))>0,Format(releasedetail.quantity,'########0.0#'),cint(releasedetail.quantity))+iif(val(mid(cstr(releasedetail.freequantity),instr(format(releasedetail.freequantity,'########0.00#'),'.')+1,len(releasedetail.freequantity)))>0,Format(releasedetail.freequantity,'########0.0#'),cint(releasedetail.freequantity)))) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Pack return lines count only when their creditno matches a pack invoice in the
            ' window whose convert flag is false, and their status is 'F'.
            s3 = "select  '1' as Type1, packreturndetail.pno1, val(sum(iif(val(mid(cstr(packreturndetail.quantity),instr(format(packreturndetail.quantity,'########0.00#'),'.')+1,len(packreturndetail.quantity)))>0,Format(packreturndetail.quantity,'########0.0#'),cint(packreturndetail.quantity))+iif(val(mid(cstr(packreturndetail.quantityfree),instr(format(packreturndetail.quantityfree,'########0.00#'),'.')+1,len(packreturndetail.quantityfree)))>0,Format(packreturndetail.quantityfree,'########0.0#'),cint(packreturndetail.quantityfree)))) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and convert=false) and (status='F'))   " & s17 & " group by pno1 "

            ' Processing output lines expose outpno1 as pno1 so they group with the other
            ' products, and count inward as Type1 '1'. The batch filter uses s14, and this query
            ' is used only when flag is true.
            s19 = "select  '1' as Type1, processingoutdetail.outpno1 as pno1, val(sum(iif(val(mid(cstr(processingoutdetail.outpno1qty),instr(format(processingoutdetail.outpno1qty,'########0.00#'),'.')+1,len(processingoutdetail.outpno1qty)))>0,Format(processingoutdetail.outpno1qty,'########0.0#'),cint(processingoutdetail.outpno1qty)))) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  " & s14 & " group by outpno1"


            ' Outward queries are tagged Type1 '2'. Sale lines add quantity, freequantity and
            ' repqty, dated by the sale invdate.
            s1 = "select  '2' as Type1, saledetail.pno1, val(sum(iif(val(mid(cstr(saledetail.quantity),instr(format(saledetail.quantity,'########0.00#'),'.')+1,len(saledetail.quantity)))>0,Format(saledetail.quantity,'########0.0#'),cint(saledetail.quantity))+iif(val(mid(cstr(saledetail.freequantity),instr(format(saledetail.freequantity,'########0.00#'),'.')+1,len(saledetail.freequantity)))>0,Format(saledetail.freequantity,'########0.0#'),cint(saledetail.freequantity))+iif(val(mid(cstr(saledetail.repqty),instr(format(saledetail.repqty,'########0.00#'),'.')+1,len(saledetail.repqty)))>0,Format(saledetail.repqty,'########0.0#'),cint(saledetail.repqty))))  as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Sample lines are outward and use the same three columns as sales.
            s10 = "select  '2' as Type1, sampledetail.pno1, val(sum(iif(val(mid(cstr(sampledetail.quantity),instr(format(sampledetail.quantity,'########0.00#'),'.')+1,len(sampledetail.quantity)))>0,Format(sampledetail.quantity,'########0.0#'),cint(sampledetail.quantity))+iif(val(mid(cstr(sampledetail.freequantity),instr(format(sampledetail.freequantity,'########0.00#'),'.')+1,len(sampledetail.freequantity)))>0,Format(sampledetail.freequantity,'########0.0#'),cint(sampledetail.freequantity))+iif(val(mid(cstr(sampledetail.repqty),instr(format(sampledetail.repqty,'########0.00#'),'.')+1,len(sampledetail.repqty)))>0,Format(sampledetail.repqty,'########0.0#'),cint(sampledetail.repqty))))  as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# )   " & s17 & " group by pno1 "

            ' Transfer-out lines are outward: quantity plus freequantity plus repqty, by invdate.
            s22 = "select  '2' as Type1, transferoutdetail.pno1, val(sum(iif(val(mid(cstr(transferoutdetail.quantity),instr(format(transferoutdetail.quantity,'########0.00#'),'.')+1,len(transferoutdetail.quantity)))>0,Format(transferoutdetail.quantity,'########0.0#'),cint(transferoutdetail.quantity))+iif(val(mid(cstr(transferoutdetail.freequantity),instr(format(transferoutdetail.freequantity,'########0.00#'),'.')+1,len(transferoutdetail.freequantity)))>0,Format(transferoutdetail.freequantity,'########0.0#'),cint(transferoutdetail.freequantity))+iif(val(mid(cstr(transferoutdetail.repqty),instr(format(transferoutdetail.repqty,'########0.00#'),'.')+1,len(transferoutdetail.repqty)))>0,Format(transferoutdetail.repqty,'########0.0#'),cint(transferoutdetail.repqty)))) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Debit note lines are outward when status is 'F' and the creditdate lies in the
            ' window.
            s23 = "select  '2' as Type1, debitdetail.pno1, val(sum(iif(val(mid(cstr(debitdetail.quantity),instr(format(debitdetail.quantity,'########0.00#'),'.')+1,len(debitdetail.quantity)))>0,Format(debitdetail.quantity,'########0.0#'),cint(debitdetail.quantity))+iif(val(mid(cstr(debitdetail.quantityfree),instr(format(debitdetail.quantityfree,'########0.00#'),'.')+1,len(debitdetail.quantityfree)))>0,Format(debitdetail.quantityfree,'########0.0#'),cint(debitdetail.quantityfree))))  as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F' )   " & s17 & " group by pno1 "

            ' Breakage lines are outward: quantity plus freequantity.
            s24 = "select  '2' as Type1, breakagedetail.pno1, val(sum(iif(val(mid(cstr(breakagedetail.quantity),instr(format(breakagedetail.quantity,'########0.00#'),'.')+1,len(breakagedetail.quantity)))>0,Format(breakagedetail.quantity,'########0.0#'),cint(breakagedetail.quantity))+iif(val(mid(cstr(breakagedetail.freequantity),instr(format(breakagedetail.freequantity,'########0.00#'),'.')+1,len(breakagedetail.freequantity)))>0,Format(breakagedetail.freequantity,'########0.0#'),cint(breakagedetail.freequantity))))  as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Shortage lines are outward: quantity plus freequantity, by the shortage invdate.
            s25 = "select  '2' as Type1, shortagedetail.pno1, val(sum(iif(val(mid(cstr(shortagedetail.quantity),instr(format(shortagedetail.quantity,'########0.00#'),'.')+1,len(shortagedetail.quantity)))>0,Format(shortagedetail.quantity,'########0.0#'),cint(shortagedetail.quantity))+iif(val(mid(cstr(shortagedetail.freequantity),instr(format(shortagedetail.freequantity,'########0.00#'),'.')+1,len(shortagedetail.freequantity)))>0,Format(shortagedetail.freequantity,'########0.0#'),cint(shortagedetail.freequantity))))  as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#))   " & s17 & " group by pno1 "

            ' Pack lines add quantity, freequantity and repqty, then subtract convqty, and the
            ' result counts outward. For example, 5+1+0-2 removes 4 from stock.
            s26 = "select  '2' as Type1, packdetail.pno1, val(sum(iif(val(mid(cstr(packdetail.quantity),instr(format(packdetail.quantity,'########0.00#'),'.')+1,len(packdetail.quantity)))>0,Format(packdetail.quantity,'########0.0#'),cint(packdetail.quantity))+iif(val(mid(cstr(packdetail.freequantity),instr(format(packdetail.freequantity,'########0.00#'),'.')+1,len(packdetail.freequantity)))>0,Format(packdetail.freequantity,'########0.0#'),cint(packdetail.freequantity))+iif(val(mid(cstr(packdetail.repqty),instr(format(packdetail.repqty,'########0.00#'),'.')+1,len(packdetail.repqty)))>0,Format(packdetail.repqty,'########0.0#'),cint(packdetail.repqty))-iif(val(mid(cstr(packdetail.convqty),instr(format(packdetail.convqty,'########0.00#'),'.')+1,len(packdetail.convqty)))>0,Format(packdetail.convqty,'########0.0#'),cint(packdetail.convqty))))  as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Hold lines count outward by the hold invdate.
            s9 = "select  '2' as Type1, holddetail.pno1, val(sum(iif(val(mid(cstr(holddetail.quantity),instr(format(holddetail.quantity,'########0.00#'),'.')+1,len(holddetail.quantity)))>0,Format(holddetail.quantity,'########0.0#'),cint(holddetail.quantity))+iif(val(mid(cstr(holddetail.freequantity),instr(format(holddetail.freequantity,'########0.00#'),'.')+1,len(holddetail.freequantity)))>0,Format(holddetail.freequantity,'########0.0#'),cint(holddetail.freequantity)))) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "

            ' Purchase return lines are outward when their creditno matches a purchase sno dated
            ' in the window and their status is 'F'.
            s5 = "select  '2' as Type1, purreturndetail.pno1, val(sum(iif(val(mid(cstr(purreturndetail.quantity),instr(format(purreturndetail.quantity,'########0.00#'),'.')+1,len(purreturndetail.quantity)))>0,Format(purreturndetail.quantity,'########0.0#'),cint(purreturndetail.quantity))+iif(val(mid(cstr(purreturndetail.quantityfree),instr(format(purreturndetail.quantityfree,'########0.00#'),'.')+1,len(purreturndetail.quantityfree)))>0,Format(purreturndetail.quantityfree,'########0.0#'),cint(purreturndetail.quantityfree))))  as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' ))   " & s17 & " group by pno1 "

            ' Transfer-in return lines are outward when their creditno matches a transferin sno
            ' dated in the window and their status is 'F'.
            s12 = "select  '2' as Type1, tinreturndetail.pno1, val(sum(iif(val(mid(cstr(tinreturndetail.quantity),instr(format(tinreturndetail.quantity,'########0.00#'),'.')+1,len(tinreturndetail.quantity)))>0,Format(tinreturndetail.quantity,'########0.0#'),cint(tinreturndetail.quantity))+iif(val(mid(cstr(tinreturndetail.quantityfree),instr(format(tinreturndetail.quantityfree,'########0.00#'),'.')+1,len(tinreturndetail.quantityfree)))>0,Format(tinreturndetail.quantityfree,'########0.0#'),cint(tinreturndetail.quantityfree))))  as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' ))   " & s17 & " group by pno1 "

            ' Replace-out lines count outward by the replaceout invdate.
            s7 = "select  '2' as Type1, replaceoutdetail.pno1, val(sum(iif(val(mid(cstr(replaceoutdetail.quantity),instr(format(replaceoutdetail.quantity,'########0.00#'),'.')+1,len(replaceoutdetail.quantity)))>0,Format(replaceoutdetail.quantity,'########0.0#'),cint(replaceoutdetail.quantity))+iif(val(mid(cstr(replaceoutdetail.freequantity),instr(format(replaceoutdetail.freequantity,'########0.00#'),'.')+1,len(replaceoutdetail.freequantity)))>0,Format(replaceoutdetail.freequantity,'########0.0#'),cint(replaceoutdetail.freequantity))))  as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   " & s17 & " group by pno1 "
            ' Processing input lines expose inpno1 as pno1 and count outward as Type1 '2'. The
            ' batch filter uses s11, and this query joins the union only when flag is true.
            s27 = "select  '2' as Type1, processingindetail.inpno1 as pno1, val(sum(iif(val(mid(cstr(processingindetail.inpno1qty),instr(format(processingindetail.inpno1qty,'########0.00#'),'.')+1,len(processingindetail.inpno1qty)))>0,Format(processingindetail.inpno1qty,'########0.0#'),cint(processingindetail.inpno1qty))))  as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  " & s11 & " group by inpno1"

        Else
            ' Godown branch: each query adds a godownname condition for Gname after the date
            ' range, with s17 following it. The same movement kinds are read as in the branch
            ' above.
            s21 = "select purchasedetail.pno1, val(sum(iif(val(mid(cstr(purchasedetail.qtybilled),instr(format(purchasedetail.qtybilled,'########0.00#'),'.')+1,len(purchasedetail.qtybilled)))>0,Format(purchasedetail.qtybilled,'########0.0#'),cint(purchasedetail.qtybilled))+iif(val(mid(cstr(purchasedetail.qtyfree),instr(format(purchasedetail.qtyfree,'########0.00#'),'.')+1,len(purchasedetail.qtyfree)))>0,Format(purchasedetail.qtyfree,'########0.0#'),cint(purchasedetail.qtyfree))+iif(val(mid(cstr(purchasedetail.qtyrepl),instr(format(purchasedetail.qtyrepl,'########0.00#'),'.')+1,len(purchasedetail.qtyrepl)))>0,Format(purchasedetail.qtyrepl,'########0.0#'),cint(purchasedetail.qtyrepl)))) as temp from purchasedetail inner join purchase on purchasedetail.sno = purchase.sno where purchase.sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Credit lines for the chosen godown, with status 'F', count as a positive total.
            s16 = "select creditdetail.pno1, val(sum(iif(val(mid(cstr(creditdetail.quantity),instr(format(creditdetail.quantity,'########0.00#'),'.')+1,len(creditdetail.quantity)))>0,Format(creditdetail.quantity,'########0.0#'),cint(creditdetail.quantity))+iif(val(mid(cstr(creditdetail.quantityfree),instr(format(creditdetail.quantityfree,'########0.00#'),'.')+1,len(creditdetail.quantityfree)))>0,Format(creditdetail.quantityfree,'########0.0#'),cint(creditdetail.quantityfree)))) as temp from creditdetail inner join credit on creditdetail.creditno = credit.creditno where credit.creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s20 = "select transferindetail.pno1, val(sum(iif(val(mid(cstr(transferindetail.qtybilled),instr(format(transferindetail.qtybilled,'########0.00#'),'.')+1,len(transferindetail.qtybilled)))>0,Format(transferindetail.qtybilled,'########0.0#'),cint(transferindetail.qtybilled))+iif(val(mid(cstr(transferindetail.qtyfree),instr(format(transferindetail.qtyfree,'########0.00#'),'.')+1,len(transferindetail.qtyfree)))>0,Format(transferindetail.qtyfree,'########0.0#'),cint(transferindetail.qtyfree))+iif(val(mid(cstr(transferindetail.qtyrepl),instr(format(transferindetail.qtyrepl,'########0.00#'),'.')+1,len(transferindetail.qtyrepl)))>0,Format(transferindetail.qtyrepl,'########0.0#'),cint(transferindetail.qtyrepl)))) as temp from transferindetail inner join transferin on transferindetail.sno = transferin.sno where (sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# )  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s13 = "select surplusdetail.pno1, val(sum(iif(val(mid(cstr(surplusdetail.quantity),instr(format(surplusdetail.quantity,'########0.00#'),'.')+1,len(surplusdetail.quantity)))>0,Format(surplusdetail.quantity,'########0.0#'),cint(surplusdetail.quantity))+iif(val(mid(cstr(surplusdetail.freequantity),instr(format(surplusdetail.freequantity,'########0.00#'),'.')+1,len(surplusdetail.freequantity)))>0,Format(surplusdetail.freequantity,'########0.0#'),cint(surplusdetail.freequantity)))) as temp from surplusdetail inner join surplus on surplusdetail.invno = surplus.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' The challan total keeps the convqty subtraction and stays positive, like the other
            ' inward godown queries.
            s8 = "select challandetail.pno1,val(sum(iif(val(mid(cstr(challandetail.qtybilled),instr(format(challandetail.qtybilled,'########0.00#'),'.')+1,len(challandetail.qtybilled)))>0,Format(challandetail.qtybilled,'########0.0#'),cint(challandetail.qtybilled))+iif(val(mid(cstr(challandetail.qtyfree),instr(format(challandetail.qtyfree,'########0.00#'),'.')+1,len(challandetail.qtyfree)))>0,Format(challandetail.qtyfree,'########0.0#'),cint(challandetail.qtyfree))-iif(val(mid(cstr(challandetail.convqty),instr(format(challandetail.convqty,'########0.00#'),'.')+1,len(challandetail.convqty)))>0,Format(challandetail.convqty,'########0.0#'),cint(challandetail.convqty)))) as temp from challandetail inner join challan on challandetail.sno = challan.sno where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Sales returns are still chosen through sale invoices dated in the window, then
            ' narrowed by godownname.
            s2 = "select salesreturndetail.pno1, val(sum(iif(val(mid(cstr(salesreturndetail.quantity),instr(format(salesreturndetail.quantity,'########0.00#'),'.')+1,len(salesreturndetail.quantity)))>0,Format(salesreturndetail.quantity,'########0.0#'),cint(salesreturndetail.quantity))+iif(val(mid(cstr(salesreturndetail.quantityfree),instr(format(salesreturndetail.quantityfree,'########0.00#'),'.')+1,len(salesreturndetail.quantityfree)))>0,Format(salesreturndetail.quantityfree,'########0.0#'),cint(salesreturndetail.quantityfree)))) as temp from salesreturndetail where (creditno in (select sale.invno from sale where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s15 = "select toutreturndetail.pno1, val(sum(iif(val(mid(cstr(toutreturndetail.quantity),instr(format(toutreturndetail.quantity,'########0.00#'),'.')+1,len(toutreturndetail.quantity)))>0,Format(toutreturndetail.quantity,'########0.0#'),cint(toutreturndetail.quantity))+iif(val(mid(cstr(toutreturndetail.quantityfree),instr(format(toutreturndetail.quantityfree,'########0.00#'),'.')+1,len(toutreturndetail.quantityfree)))>0,Format(toutreturndetail.quantityfree,'########0.0#'),cint(toutreturndetail.quantityfree)))) as temp from toutreturndetail where (creditno in (select transferout.invno from transferout where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s18 = "select replaceindetail.pno1,val(sum(iif(val(mid(cstr(replaceindetail.quantity),instr(format(replaceindetail.quantity,'########0.00#'),'.')+1,len(replaceindetail.quantity)))>0,Format(replaceindetail.quantity,'########0.0#'),cint(replaceindetail.quantity))+iif(val(mid(cstr(replaceindetail.quantityfree),instr(format(replaceindetail.quantityfree,'########0.00#'),'.')+1,len(replaceindetail.quantityfree)))>0,Format(replaceindetail.quantityfree,'########0.0#'),cint(replaceindetail.quantityfree)))) as temp from replaceindetail inner join replacein on replaceindetail.creditno=replacein.creditno where creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s6 = "select releasedetail.pno1, val(sum(iif(val(mid(cstr(releasedetail.quantity),instr(format(releasedetail.quantity,'########0.00#'),'.')+1,len(releasedetail.quantity)))>0,Format(releasedetail.quantity,'########0.0#'),cint(releasedetail.quantity))+iif(val(mid(cstr(releasedetail.freequantity),instr(format(releasedetail.freequantity,'########0.00#'),'.')+1,len(releasedetail.freequantity)))>0,Format(releasedetail.freequantity,'########0.0#'),cint(releasedetail.freequantity)))) as temp from releasedetail inner join release on releasedetail.invno=release.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s3 = "select packreturndetail.pno1, val(sum(iif(val(mid(cstr(packreturndetail.quantity),instr(format(packreturndetail.quantity,'########0.00#'),'.')+1,len(packreturndetail.quantity)))>0,Format(packreturndetail.quantity,'########0.0#'),cint(packreturndetail.quantity))+iif(val(mid(cstr(packreturndetail.quantityfree),instr(format(packreturndetail.quantityfree,'########0.00#'),'.')+1,len(packreturndetail.quantityfree)))>0,Format(packreturndetail.quantityfree,'########0.0#'),cint(packreturndetail.quantityfree)))) as temp from packreturndetail where (creditno in (select pack.invno from pack where (invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and convert=false) and (status='F' )) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Processing output for one godown; s14 adds the batch filter on processingoutdetail.
            s19 = "select processingoutdetail.outpno1 as pno1, val(sum(iif(val(mid(cstr(processingoutdetail.outpno1qty),instr(format(processingoutdetail.outpno1qty,'########0.00#'),'.')+1,len(processingoutdetail.outpno1qty)))>0,Format(processingoutdetail.outpno1qty,'########0.0#'),cint(processingoutdetail.outpno1qty)))) as temp from processingoutdetail inner join processing on processingoutdetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'" & s14 & "group by outpno1"

            ' Outward godown totals are multiplied by -1. For example, a sale of 4 with 1 free
            ' gives a temp of -5, which the outer sum then adds to the inward totals of the same
            ' pno1.
            s1 = "select saledetail.pno1, val(sum(iif(val(mid(cstr(saledetail.quantity),instr(format(saledetail.quantity,'########0.00#'),'.')+1,len(saledetail.quantity)))>0,Format(saledetail.quantity,'########0.0#'),cint(saledetail.quantity))+iif(val(mid(cstr(saledetail.freequantity),instr(format(saledetail.freequantity,'########0.00#'),'.')+1,len(saledetail.freequantity)))>0,Format(saledetail.freequantity,'########0.0#'),cint(saledetail.freequantity))+iif(val(mid(cstr(saledetail.repqty),instr(format(saledetail.repqty,'########0.00#'),'.')+1,len(saledetail.repqty)))>0,Format(saledetail.repqty,'########0.0#'),cint(saledetail.repqty)))*(-1)) as temp from saledetail inner join sale on saledetail.invno = sale.invno where sale.invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s10 = "select sampledetail.pno1, val(sum(iif(val(mid(cstr(sampledetail.quantity),instr(format(sampledetail.quantity,'########0.00#'),'.')+1,len(sampledetail.quantity)))>0,Format(sampledetail.quantity,'########0.0#'),cint(sampledetail.quantity))+iif(val(mid(cstr(sampledetail.freequantity),instr(format(sampledetail.freequantity,'########0.00#'),'.')+1,len(sampledetail.freequantity)))>0,Format(sampledetail.freequantity,'########0.0#'),cint(sampledetail.freequantity))+iif(val(mid(cstr(sampledetail.repqty),instr(format(sampledetail.repqty,'########0.00#'),'.')+1,len(sampledetail.repqty)))>0,Format(sampledetail.repqty,'########0.0#'),cint(sampledetail.repqty)))*(-1)) as temp from sampledetail inner join sample on sampledetail.invno = sample.invno where (invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# )  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s22 = "select transferoutdetail.pno1, val(sum(iif(val(mid(cstr(transferoutdetail.quantity),instr(format(transferoutdetail.quantity,'########0.00#'),'.')+1,len(transferoutdetail.quantity)))>0,Format(transferoutdetail.quantity,'########0.0#'),cint(transferoutdetail.quantity))+iif(val(mid(cstr(transferoutdetail.freequantity),instr(format(transferoutdetail.freequantity,'########0.00#'),'.')+1,len(transferoutdetail.freequantity)))>0,Format(transferoutdetail.freequantity,'########0.0#'),cint(transferoutdetail.freequantity))+iif(val(mid(cstr(transferoutdetail.repqty),instr(format(transferoutdetail.repqty,'########0.00#'),'.')+1,len(transferoutdetail.repqty)))>0,Format(transferoutdetail.repqty,'########0.0#'),cint(transferoutdetail.repqty)))*(-1)) as temp from transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s23 = "select debitdetail.pno1, val(sum(iif(val(mid(cstr(debitdetail.quantity),instr(format(debitdetail.quantity,'########0.00#'),'.')+1,len(debitdetail.quantity)))>0,Format(debitdetail.quantity,'########0.0#'),cint(debitdetail.quantity))+iif(val(mid(cstr(debitdetail.quantityfree),instr(format(debitdetail.quantityfree,'########0.00#'),'.')+1,len(debitdetail.quantityfree)))>0,Format(debitdetail.quantityfree,'########0.0#'),cint(debitdetail.quantityfree)))*(-1)) as temp from debitdetail inner join debit on debitdetail.creditno = debit.creditno where creditdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "# and (status='F' ) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Breakage for the chosen godown is negated the same way, so its units reduce the
            ' summed total.
            s24 = "select breakagedetail.pno1, val(sum(iif(val(mid(cstr(breakagedetail.quantity),instr(format(breakagedetail.quantity,'########0.00#'),'.')+1,len(breakagedetail.quantity)))>0,Format(breakagedetail.quantity,'########0.0#'),cint(breakagedetail.quantity))+iif(val(mid(cstr(breakagedetail.freequantity),instr(format(breakagedetail.freequantity,'########0.00#'),'.')+1,len(breakagedetail.freequantity)))>0,Format(breakagedetail.freequantity,'########0.0#'),cint(breakagedetail.freequantity)))*(-1)) as temp from breakagedetail inner join breakage on breakagedetail.invno = breakage.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s25 = "select shortagedetail.pno1, val(sum(iif(val(mid(cstr(shortagedetail.quantity),instr(format(shortagedetail.quantity,'########0.00#'),'.')+1,len(shortagedetail.quantity)))>0,Format(shortagedetail.quantity,'########0.0#'),cint(shortagedetail.quantity))+iif(val(mid(cstr(shortagedetail.freequantity),instr(format(shortagedetail.freequantity,'########0.00#'),'.')+1,len(shortagedetail.freequantity)))>0,Format(shortagedetail.freequantity,'########0.0#'),cint(shortagedetail.freequantity)))*(-1)) as temp from shortagedetail inner join shortage on shortagedetail.invno = shortage.invno  where ((invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#))  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' The pack total (quantity+free+repqty-convqty) is negated as a whole, so 5+1+0-2
            ' becomes -4.
            s26 = "select packdetail.pno1, val(sum(iif(val(mid(cstr(packdetail.quantity),instr(format(packdetail.quantity,'########0.00#'),'.')+1,len(packdetail.quantity)))>0,Format(packdetail.quantity,'########0.0#'),cint(packdetail.quantity))+iif(val(mid(cstr(packdetail.freequantity),instr(format(packdetail.freequantity,'########0.00#'),'.')+1,len(packdetail.freequantity)))>0,Format(packdetail.freequantity,'########0.0#'),cint(packdetail.freequantity))+iif(val(mid(cstr(packdetail.repqty),instr(format(packdetail.repqty,'########0.00#'),'.')+1,len(packdetail.repqty)))>0,Format(packdetail.repqty,'########0.0#'),cint(packdetail.repqty))-iif(val(mid(cstr(packdetail.convqty),instr(format(packdetail.convqty,'########0.00#'),'.')+1,len(packdetail.convqty)))>0,Format(packdetail.convqty,'########0.0#'),cint(packdetail.convqty)))*(-1)) as temp from packdetail inner join pack on packdetail.invno = pack.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#   And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s9 = "select holddetail.pno1, val(sum(iif(val(mid(cstr(holddetail.quantity),instr(format(holddetail.quantity,'########0.00#'),'.')+1,len(holddetail.quantity)))>0,Format(holddetail.quantity,'########0.0#'),cint(holddetail.quantity))+iif(val(mid(cstr(holddetail.freequantity),instr(format(holddetail.freequantity,'########0.00#'),'.')+1,len(holddetail.freequantity)))>0,Format(holddetail.freequantity,'########0.0#'),cint(holddetail.freequantity)))*(-1)) as temp from holddetail inner join hold on holddetail.invno = hold.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Purchase returns for the godown are negated, still chosen through purchase snos
            ' dated in the window.
            s5 = "select purreturndetail.pno1, val(sum(iif(val(mid(cstr(purreturndetail.quantity),instr(format(purreturndetail.quantity,'########0.00#'),'.')+1,len(purreturndetail.quantity)))>0,Format(purreturndetail.quantity,'########0.0#'),cint(purreturndetail.quantity))+iif(val(mid(cstr(purreturndetail.quantityfree),instr(format(purreturndetail.quantityfree,'########0.00#'),'.')+1,len(purreturndetail.quantityfree)))>0,Format(purreturndetail.quantityfree,'########0.0#'),cint(purreturndetail.quantityfree)))*(-1)) as temp from purreturndetail where (creditno in (select purchase.sno from purchase where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s12 = "select tinreturndetail.pno1, val(sum(iif(val(mid(cstr(tinreturndetail.quantity),instr(format(tinreturndetail.quantity,'########0.00#'),'.')+1,len(tinreturndetail.quantity)))>0,Format(tinreturndetail.quantity,'########0.0#'),cint(tinreturndetail.quantity))+iif(val(mid(cstr(tinreturndetail.quantityfree),instr(format(tinreturndetail.quantityfree,'########0.00#'),'.')+1,len(tinreturndetail.quantityfree)))>0,Format(tinreturndetail.quantityfree,'########0.0#'),cint(tinreturndetail.quantityfree)))*(-1)) as temp from tinreturndetail where (creditno in (select transferin.sno from transferin where sdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#) and (status='F' )) And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            s7 = "select replaceoutdetail.pno1, val(sum(iif(val(mid(cstr(replaceoutdetail.quantity),instr(format(replaceoutdetail.quantity,'########0.00#'),'.')+1,len(replaceoutdetail.quantity)))>0,Format(replaceoutdetail.quantity,'########0.0#'),cint(replaceoutdetail.quantity))+iif(val(mid(cstr(replaceoutdetail.freequantity),instr(format(replaceoutdetail.freequantity,'########0.00#'),'.')+1,len(replaceoutdetail.freequantity)))>0,Format(replaceoutdetail.freequantity,'########0.0#'),cint(replaceoutdetail.freequantity)))*(-1)) as temp from replaceoutdetail inner join replaceout on replaceoutdetail.invno = replaceout.invno where invdate between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'   " & s17 & " group by pno1 "
            ' Processing input for one godown is negated. s11 filters by batch on
            ' processingindetail.
            s27 = "select processingindetail.inpno1 as pno1, val(sum(iif(val(mid(cstr(processingindetail.inpno1qty),instr(format(processingindetail.inpno1qty,'########0.00#'),'.')+1,len(processingindetail.inpno1qty)))>0,Format(processingindetail.inpno1qty,'########0.0#'),cint(processingindetail.inpno1qty)))*(-1)) as temp from processingindetail inner join processing on processingindetail.processingname = PROCESSING.processingname where Processing.dateofprocessing between #" & Mid(pdate, 4, 2) & "-" & Mid(pdate, 1, 2) & "-" & Mid(pdate, 7, 4) & "# and #" & Mid(adate, 4, 2) & "-" & Mid(adate, 1, 2) & "-" & Mid(adate, 7, 4) & "#  And godownname='" & Gname & "'" & s11 & "group by inpno1"
        End If


        ' The company row has served its purpose once pdate is read, so the table is released
        ' here.
        If Not IsNothing(companysettingstable) Then companysettingstable.Dispose()

        ' The queries are nested two at a time inside Select * from ( ... UNION ALL ... ) and
        ' wrapped in one outer query. The outer query groups by Type1 and pno1, then orders by
        ' pno1 and Type1. For a product with both kinds of movement, its '1' row therefore comes
        ' directly before its '2' row, and the loop below depends on that order.
        If flag = True Then
            ' With the PROCESSING table present, the last pairs include s19 (processing output)
            ' and s27 (processing input). vbCr only adds line breaks to the SQL text.
            s = "Select Type1,pno1, sum(temp) as temp2 from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (" & s21 & vbCr & " UNION ALL " & vbCr & s16 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s20 & vbCr & " UNION ALL " & vbCr & s9 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s13 & vbCr & " UNION ALL " & vbCr & s1 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s10 & vbCr & " UNION ALL " & vbCr & s22 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s23 & vbCr & " UNION ALL " & vbCr & s5 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s12 & vbCr & " UNION ALL " & vbCr & s24 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s25 & vbCr & " UNION ALL " & vbCr & s18 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s7 & vbCr & " UNION ALL " & vbCr & s6 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s26 & vbCr & " UNION ALL " & vbCr & s8 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s2 & vbCr & " UNION ALL " & vbCr & s15 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s3 & vbCr & " UNION ALL " & vbCr & s19 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s27 & " )) group by Type1,pno1 order by pno1,Type1 "
        Else
            ' Without a PROCESSING table, s19 and s27 are left out and s3 closes the union alone,
            ' so the processing tables are never referenced.
            s = "Select Type1,pno1, sum(temp) as temp2 from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (Select * from (" & s21 & vbCr & " UNION ALL " & vbCr & s16 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s20 & vbCr & " UNION ALL " & vbCr & s9 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s13 & vbCr & " UNION ALL " & vbCr & s1 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s10 & vbCr & " UNION ALL " & vbCr & s22 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s23 & vbCr & " UNION ALL " & vbCr & s5 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s12 & vbCr & " UNION ALL " & vbCr & s24 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s25 & vbCr & " UNION ALL " & vbCr & s18 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s7 & vbCr & " UNION ALL " & vbCr & s6 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s26 & vbCr & " UNION ALL " & vbCr & s8 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s2 & vbCr & " UNION ALL " & vbCr & s15 & "))" & vbCr & " UNION ALL " & vbCr & "Select * from (" & s3 & " ))  group by Type1,pno1 order by pno1,Type1 "
        End If
        ' The warehouse queries carry no Type1 column and their outward totals are already
        ' negative, so every row is tagged '1' and the totals are summed per pno1.
        If Gname <> "" Then
            ' These Replace calls match the exact text built at 178 and 180. Changing the spacing
            ' or wording of either side stops the rewrite from taking effect.
            s = Replace(s, "Select Type1,pno1,", "Select '1' as Type1,pno1,")
            s = Replace(s, "group by Type1,pno1 order by pno1,Type1", "group by pno1 order by pno1")
        End If

        ' mytemp200 is the caller's ByRef table. It is rebound to the grouped totals, with one row
        ' per pno1 and Type1.
        mytemp200 = Nothing
        mytemp200 = New DataTable
        adapt = Nothing
        adapt = New OleDbDataAdapter
        adapt.SelectCommand = New OleDbCommand(s, pconn)
        adapt.Fill(mytemp200)
        ' This copy is replaced by the temp1 read-back at the end of the function.
        If mytemp200.Rows.Count > 0 Then myoprsd = mytemp200.Copy

        ' myoprsd31 is a separate copy used only to count how many grouped rows each pno1 has.
        If mytemp200.Rows.Count > 0 Then myoprsd31 = mytemp200.Copy


        ' temp1 is emptied and refilled only when there are movement rows; otherwise its rows are
        ' left as they are before the final read.
        If mytemp200.Rows.Count > 0 Then
            ' delete * from is the Access form; it removes every row so temp1 holds only this
            ' run's results.
            s = "delete * from temp1"
            cmd = New OleDbCommand(s, pconn)
            cmd.ExecuteNonQuery()

            s3 = "Select * from temp1"

            ' The empty temp1 is loaded into ds1 as "tNew" so new rows get its columns. The
            ' command builder attached to adp derives its INSERT from the Select * in s3.
            ds1 = New DataSet
            adp = New OleDbDataAdapter
            adp.SelectCommand = New OleDbCommand(s3, pconn)
            custcmdbr1 = New OleDbCommandBuilder(adp)
            adp.Fill(ds1, "tNew")
            Dim iloop As Object
            iloop = 0
            ' One pass over the ordered totals writes one temp1 row per product. Each step resets
            ' resqty to that product's opening quantity, or 0 when the product has no opening row.
            Do While iloop <= mytemp200.Rows.Count - 1
                ' The filter text "pno1=" followed by the value compares pno1 as a number.
                ' mytemp2000 holds at most one row per pno1 because the opening query groups by
                ' pno1.
                drarr1 = mytemp2000.Select("pno1=" & mytemp200.Rows(iloop).Item("pno1"))
                resqty = 0
                If drarr1.Length > 0 Then
                    resqty = drarr1(0).Item("temp2")
                End If
                ' When temp2 is DBNull, neither branch runs and the row written carries only the
                ' opening quantity.
                If Not IsDBNull(mytemp200.Rows(iloop).Item("temp2")) Then
                    ' An inward ('1') total is added to the opening quantity. In the godown branch
                    ' every row is '1' and already holds the net movement.
                    If mytemp200.Rows(iloop).Item("type1") = "1" Then
                        resqty = resqty + mytemp200.Rows(iloop).Item("temp2")
                    End If


                    ' drarr2 has 2 entries when the product has both an inward and an outward row,
                    ' and 1 otherwise. In the godown branch it always has 1.
                    drarr2 = myoprsd31.Select("pno1=" & mytemp200.Rows(iloop).Item("pno1"))

                    ' With two rows, iloop steps to the next row, which the ordering makes the
                    ' same product's '2' row. Both totals then fold into one temp1 row. Example:
                    ' opening 10, inward 6 and outward 4 give 10+6-4 = 12.
                    If drarr2.Length > 1 Then
                        iloop = iloop + 1
                        ' If the step moves past the last row, Continue Do re-tests the loop
                        ' condition, which now fails, so the loop ends without writing a row at
                        ' this step.
                        If iloop = mytemp200.Rows.Count Then
                            Continue Do
                        End If
                    End If

                    ' An outward ('2') total is subtracted from the running figure, whether it was
                    ' reached directly or by the step above.
                    If mytemp200.Rows(iloop).Item("type1") = "2" Then
                        resqty = resqty - mytemp200.Rows(iloop).Item("temp2")
                    End If
                End If
                ' The row is added before its values are set. It is still in the Added state, so
                ' adp.Update inserts it.
                dr1 = ds1.Tables(0).NewRow
                ds1.Tables(0).Rows.Add(dr1)
                ' dlong receives the product number and dlong1 the computed quantity, matching
                ' temp1's columns.
                dr1.Item("dlong") = mytemp200.Rows(iloop).Item("pno1")
                dr1.Item("dlong1") = resqty
                iloop = iloop + 1
            Loop
            ' If the provider supplies no quote characters, brackets are set so the generated
            ' INSERT wraps column names. This must happen before GetInsertCommand, which builds
            ' the text using these characters.
            If custcmdbr1.QuotePrefix.Length = 0 Then
                custcmdbr1.QuotePrefix = "["
                custcmdbr1.QuoteSuffix = "]"
            End If
            ' Generates the INSERT command now, so the quoting chosen above is fixed before Update
            ' runs.
            custcmdbr1.GetInsertCommand()
            ' Update sends one INSERT per Added row in tNew, writing every computed quantity to
            ' temp1.
            adp.Update(ds1, "tNew")
        End If

        ' The aliases rename temp1's columns to pno1 and temp2, the same names mytemp2000 uses, so
        ' the early exit and the normal path hand the caller tables of the same shape. Products
        ' with opening stock but no movement in the window get no temp1 row.
        s4 = "SElect dlong as pno1,dlong1 as temp2 from temp1"
        myoprsd = Nothing
        myoprsd = New DataTable
        adapt = Nothing
        adapt = New OleDbDataAdapter
        adapt.SelectCommand = New OleDbCommand(s4, pconn)
        ' myoprsd is rebound to the read-back table, replacing the copy assigned after the union
        ' query.
        adapt.Fill(myoprsd)

        If Not IsNothing(myoprsd21) Then myoprsd21.Dispose()
        ' resqty holds the figure from the last row processed in the loop, which is the last
        ' product's quantity in pno1 order. It is 0 when there were no movement rows.
        MR_ReturnOpeningStock_Gconv011220 = resqty
    End Function
End Class
