' Computes a product's stock quantity as it stood at the start of a given date. It reads the
' opening-stock table, then nets each stock movement posted from the company's year start up to
' the day before that date. ReturnOpeningStock opens its own OleDb connection and runs one SUM
' query per movement table through a single adapter and a reused DataTable. Inward movements are
' added to a running total and outward ones are subtracted. It also writes the connection string
' and the two period bounds into shared names (pmsConnectionString, P_Dt1, P_Dt2), and those
' values stay set after it returns.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Returns the opening quantity for the product identified by pco as of cdtt, computed as a
    ''' Double and handed back through an untyped result. Example: an opening row of 100, purchases
    ''' of 40 and sales of 25 dated before cdtt give 100 + 40 - 25 = 115.
    ''' </summary>
    Public Function ReturnOpeningStock(ByVal pco As Long, ByVal cdtt As Date, ByVal constring As String, Optional ByVal Gname As String = "", Optional ByVal BATCH_NO As String = "")
        ' A runtime error, such as an empty result table or a failed query, is skipped and
        ' execution resumes at the next statement. A failing step therefore leaves tempqty as it
        ' was, and the method still reaches con.Close.
        On Error Resume Next
        ' Set before pmsOpenConnection is called, because the connection string is not passed to
        ' it directly; the value stays set after this method returns.
        pmsConnectionString = constring
        Dim con As OleDbConnection = New OleDb.OleDbConnection()
        pmsOpenConnection(con)
        Dim tempqty As Double
        Dim qrystr As String
        Dim fromdate As Date
        Dim toPreviousdate As Date
        Dim todate As Date
        todate = cdtt
        Dim odt1 As New DataTable
        Dim odt_comp As New DataTable
        Dim toadp As New OleDbDataAdapter
        Dim cmddt As New OleDbCommand
        Dim G_stkcls As String = ""
        Dim irowcomany As Integer
        Dim irowbatch As Integer
        Dim bname As String = String.Empty

        ' Only the first company row is read, and its yearfrom becomes the start of the movement
        ' window.
        qrystr = "SELECT yearfrom, yearto,prefix From company"
        toadp.SelectCommand = New OleDbCommand(qrystr, con)
        toadp.Fill(odt_comp)
        irowbatch = odt_comp.Rows.Count
        fromdate = odt_comp.Rows(0)("yearfrom")
        ' The window ends the day before cdtt, so movements dated on cdtt itself are excluded. For
        ' cdtt on the tenth day of the year, movements from days one to nine are counted.
        toPreviousdate = todate.AddDays(-1)
        ' Formatted as yyyy/MM/dd strings so they can sit between the # delimiters of the
        ' Access-style date literals in the queries below.
        P_Dt1 = Format(fromdate, "yyyy/MM/dd")
        P_Dt2 = Format(toPreviousdate, "yyyy/MM/dd")

        ' The opening-stock sum has no date filter and counts both paid and free quantity for the
        ' product key returned by DarrlGrPName.
        qrystr = "select sum(quantity+quantityfree) as temp from  prodstockopening where pno1 = " & LTrim(DarrlGrPName(pco))

        toadp.SelectCommand = New OleDbCommand(qrystr, con)
        toadp.Fill(odt1)
        irowbatch = odt1.Rows.Count
        tempqty = 0
        ' An aggregate over no matching rows still returns one row whose temp is Null, so each sum
        ' is checked with IsDBNull before it is used. irowcomany is never assigned, so row 0 is
        ' always the row read.
        If IsDBNull(odt1.Rows(irowcomany)("temp")) Then
        Else
            tempqty = tempqty + odt1.Rows(irowcomany)("temp")
        End If
        ' A date before the year start returns just the opening figure without reading any
        ' movements.
        If todate < fromdate Then
            ReturnOpeningStock = tempqty
        Else
            ' Each block below follows one pattern: sum one movement table joined to its header
            ' for the date, clear odt1, refill it, and fold row 0 into tempqty. Queries labelled
            ' qtype '1' are added and those labelled '2' are subtracted. The label is only text in
            ' the result, and the sign comes from the + or - in each block.
            qrystr = "select sum(qtybilled+qtyfree+qtyrepl) as temp,'1' as qtype from  purchasedetail left join purchase on purchase.sno=purchasedetail.sno where sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            ' Clear removes the previous query's rows so that row 0 holds this query's sum.
            ' Without it Fill would append, and row 0 would still be the opening figure.
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Credit notes, like debit notes and replacements in below, count only when status is
            ' 'F'. QryGr is appended as extra filter text on some queries and not on others.
            qrystr = "select sum(quantity+quantityfree) as temp,'1' as qtype from  creditdetail left join credit on credit.creditno=creditdetail.creditno where creditdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Transfers in, samples and transfers out count only rows where postinginreport is
            ' true.
            qrystr = "select sum(qtybilled+qtyfree+qtyrepl) as temp,'1' as qtype from  transferindetail left join transferin on transferin.sno= transferindetail.sno where sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and postinginreport=true and pno1 = " & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Quantities on hold reduce the total in the same way as sales.
            qrystr = "select sum(quantity+freequantity) as temp,'2' as qtype from  holddetail left join hold on hold.invno=holddetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity) as temp,'1' as qtype from  surplusdetail left join surplus on surplus.invno=surplusdetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Sales subtract billed, free and replacement quantities together.
            qrystr = "select sum(quantity+freequantity+repqty) as temp,'2' as qtype from  saledetail left join sale on sale.invno=saledetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity+repqty) as temp,'2' as qtype from  sampledetail left join sample on sample.invno=sampledetail.invno  where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and postinginreport=true and pno1 = " & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity+repqty) as temp,'2' as qtype from  transferoutdetail left join transferout on transferout.invno=transferoutdetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and postinginreport=true and pno1 = " & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+quantityfree) as temp,'2' as qtype from  debitdetail left join debit on debit.creditno=debitdetail.creditno  where creditdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If

            qrystr = "select sum(quantity+freequantity) as temp,'2' as qtype from  breakagedetail left join breakage on breakage.invno=breakagedetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity) as temp,'2' as qtype from  shortagedetail left join shortage on shortage.invno=shortagedetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+quantityfree) as temp,'1' as qtype from  replaceindetail left join replacein on replacein.creditno=replaceindetail.creditno where creditdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity) as temp,'2' as qtype from  replaceoutdetail left join replaceout on replaceout.invno=replaceoutdetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+freequantity) as temp ,'1' as qtype from  releasedetail left join release on release.invno=releasedetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Packing rows count only when convqty is 0 and conv_inv is Null or empty.
            qrystr = "select sum(quantity+freequantity+repqty-convqty) as temp,'2' as qtype from  packdetail left join pack on pack.invno=packdetail.invno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# and packdetail.convqty=0 and (packdetail.conv_inv IS NULL OR packdetail.conv_inv='') and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            ' Challans add billed quantity less converted quantity, and only for challans whose
            ' convert flag is 0.
            qrystr = "select sum(qtybilled-convqty) as temp,'1' as qtype from  challandetail left join challan on challan.sno=challandetail.sno where sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "# and challan.convert=0  and pno1 = " & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Return tables are filtered by the date of the parent document they join through
            ' creditno. Sales returns and transfer-out returns are added, while purchase and
            ' transfer-in returns below are subtracted.
            qrystr = "select sum(quantity+quantityfree) as temp ,'1' as qtype from  salesreturndetail left join sale on sale.invno=salesreturndetail.creditno  where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco))) & QryGr

            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+quantityfree) as temp ,'1' as qtype from  toutreturndetail left join transferout on transferout.invno=toutreturndetail.creditno where invdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco))) & QryGr
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty + odt1.Rows(irowcomany)("temp")
            End If
            ' Purchase returns are matched to purchase headers through creditno and dated by that
            ' purchase's sdate.
            qrystr = "select sum(quantity+quantityfree) as temp ,'2' as qtype from  PurReturnDetail left join purchase on purchase.sno=PurReturnDetail.creditno where sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            qrystr = "select sum(quantity+quantityfree) as temp ,'2' as qtype from  TinReturnDetail left join transferin on transferin.sno=TinReturnDetail.creditno where sdate between # " & P_Dt1 & "# and # " & P_Dt2 & "#  and status='F' and pno1=" & RTrim(LTrim(DarrlGrPName(pco)))
            toadp.SelectCommand = New OleDbCommand(qrystr, con)
            odt1.Clear() : toadp.Fill(odt1)
            irowbatch = odt1.Rows.Count
            If Not IsDBNull(odt1.Rows(irowcomany)("temp")) Then
                tempqty = tempqty - odt1.Rows(irowcomany)("temp")
            End If
            ' Worked total: opening 50, purchases 30, credit notes 5, sales 20 and breakage 2 give
            ' 50 + 30 + 5 - 20 - 2 = 63.
            ReturnOpeningStock = tempqty
        End If
        ' Reached on both branches, so the connection opened above is closed before the function
        ' returns.
        con.Close()
    End Function


End Class
