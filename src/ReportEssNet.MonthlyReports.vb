' Builds a per-product summary of regular-customer consumption and shows it in the grid `dg` of
' the form passed in. `MonthlySummRegCustConjuction_Main` records the report in the caller's
' display stack and then calls `MonthlySummRegCustConjuction`. That method sums quantities per
' product across the regular-customer detail rows. It prices each product at its last stock MRP,
' appends a yellow-highlighted totals row, and binds the table to the grid. Both methods use `On
' Error Resume Next`, so a failing statement is skipped and execution carries on to the next one.
Partial Public Class ReportEssNet


    Public Function MonthlySummRegCustConjuction_Main(ByVal myform As Object, ByVal Constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal Dispstack As Object, ByVal Disprecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal Replegend As String = "", Optional ByVal leterformat As Integer = 0)
        On Error Resume Next
        Dim l_objAdoReadConnRpt As New OleDb.OleDbConnection

        pmsConnectionString = Constring
        pmsOpenConnection(l_objAdoReadConnRpt)
        Dim printset As New Collections.Specialized.ListDictionary
        Dim dg As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        ' Disprecord is an array, so the entries written below reach the caller; Dispstack is
        ' passed by value, so this increment is visible only inside this method.
        Dispstack = Dispstack + 1
        Disprecord(Dispstack, 0) = "Monthly Summarry Of Regular Customer Conjuction" + "PMS" & 5
        Disprecord(Dispstack, 1) = myform
        Disprecord(Dispstack, 2) = Constring
        Disprecord(Dispstack, 3) = CStr(P_Dt1)
        Disprecord(Dispstack, 4) = CStr(P_Dt2)
        Disprecord(Dispstack, 5) = CStr(cddt1)
        Disprecord(Dispstack, 6) = CStr(cddt2)


        ' The dates handed on are P_Dt1 and P_Dt2, not the cddt1 and cddt2 parameters of this
        ' method.
        MonthlySummRegCustConjuction(myform, Constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        printset.Clear()
        printset.Add("1", Dispstack)
        printset.Add("2", Dispstack)

        l_objAdoReadConnRpt.Close()

        Exit Function
    End Function

    Public Sub MonthlySummRegCustConjuction(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtmain As DataTable, ByVal loginoperator As String, Optional ByVal RptmenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal Letterformat As Integer = 0)
        On Error Resume Next
        Dim adoreadconn As New OleDb.OleDbConnection
        pmsConnectionString = constring
        pmsOpenConnection(adoreadconn)

        Dim o_font As System.Drawing.Font
        Dim printset As New ArrayList
        Dim addrow As DataRow
        Dim adoapater As New OleDb.OleDbDataAdapter
        Dim dtread As New DataTable
        myform.lblgstr.text = "Summary Report Of Regular Customer Consumption"

        myform.text = "Summary Report Of Regular Customer Consumption"

        Call JK_ShowProgressbar("Summary Report Of Regular Customer Consumption", "Preparing...", myform, 0, 0, "")
        With myform
            Dim rowind As Integer
            Dim nQty As Double
            Dim qtytotal As Double
            Dim totval As Double
            Dim sqlstring As String
            ' The table is rebuilt from scratch, and dtmain is a ByVal parameter, so the caller's
            ' variable keeps its old table; only the grid receives the new one.
            dtmain = Nothing
            dtmain = New DataTable
            dtmain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
            dtmain.Columns.Add(New DataColumn("NO OF QTY", GetType(String)))
            dtmain.Columns.Add(New DataColumn("MRP VALUE", GetType(String)))

            ' A blank first row means the data rows start at grid index 1.
            addrow = dtmain.NewRow
            dtmain.Rows.Add(addrow)

            ' The left joins keep every RegularCust row and group the summed detail quantities per
            ' product; the constant MRP VAL column is never read.
            Sqlstring = " Select Product.Pno1,Product.Pname as [PRODUCT],SUM(RegularCustDetail.Quantity) as [QTY],'0.00' as [MRP VAL] from " + _
                       " (RegularCust left join RegularCustDetail on RegularCust.sno=RegularCustDetail.sno)" + _
                        " left join Product on RegularCustDetail.pno1=Product.Pno1 " + _
                        " group by Product.Pno1,Product.Pname order by Product.Pname"
            adoapater.SelectCommand = New OleDb.OleDbCommand(Sqlstring, adoreadconn)
            adoapater.Fill(dtread)
            Dim stqty As Object
            Dim tempVar As Object
            Dim stockMrp As Object
            Dim mrpval As Object
            Dim dt As Object

            stqty = 0

            ' If this call returns True, the method closes the progress bar and connection and
            ' leaves before any rows are filled.
            If JK_ReSetProgressbar("Summary Report Of Regular Customer Consumption", "Preparing...", 0, 0, "", -1) Then
                Call JK_CloseProgressbar()
                adoreadconn.Close()
                dtread.Dispose()
                Exit Sub
            End If

            For i As Integer = 0 To dtread.Rows.Count - 1 Step 1
                ' For each product, the stock table is queried with a positional OleDb parameter,
                ' and the Access Last aggregate gives the price.
                tempVar = "Select Stock.pno1,Last(Stock.Mrp) as stmrp from Stock where pno1=?  group by Stock.pno1"
                dt = Nothing
                dt = New DataTable
                adoapater.SelectCommand = New OleDb.OleDbCommand(tempVar, adoreadconn)
                adoapater.SelectCommand.Parameters.AddWithValue("?", dtread.Rows(i).Item("Pno1"))
                adoapater.Fill(dt)
                addrow = dtmain.NewRow
                dtmain.Rows.Add(addrow)
                addrow(0) = dtread.Rows(i).Item("Product")
                ' A quantity with a decimal point is rounded for display to at most two decimals,
                ' so 3.456 is shown as 3.46; whole quantities are kept unchanged.
                If InStr(dtread.Rows(i).Item("Qty"), ".") > 0 Then
                    nQty = Format(dtread.Rows(i).Item("Qty"), "########0.0#")
                Else
                    nQty = dtread.Rows(i).Item("Qty")
                End If
                addrow(1) = nQty
                qtytotal = qtytotal + Val(nQty)
                ' The value uses the unrounded quantity. With 3.456 units at MRP 10 it is 34.56.
                ' Without a stock row, stockMrp stays 0 and the value is 0.00.
                stqty = dtread.Rows(i).Item("qty")
                stockMrp = 0
                If dt.Rows.Count > 0 Then
                    stockMrp = dt.Rows(0).Item("stmrp")
                End If
                mrpval = stqty * Val(stockMrp)
                Dim totmrpval As Object = Format(mrpval, "########0.00")
                addrow(2) = totmrpval
                ' The total adds the already formatted two-decimal values, so it matches the sum
                ' of the figures shown.
                totval = totval + Val(totmrpval)
                rowind = rowind + 1
            Next
            ' The first of these two rows stays blank as a separator; the second receives the
            ' totals.
            addrow = dtmain.NewRow
            dtmain.Rows.Add(addrow)
            addrow = dtmain.NewRow
            dtmain.Rows.Add(addrow)
            ' rowind counts the products, so no totals are written when the query returned
            ' nothing.
            If rowind > 0 Then
                addrow(0) = "Total : "
                ' Each printset entry is "row:column:flag". With three products the rows are:
                ' blank 0, products 1 to 3, blank 4 and totals 5, giving "5:0:Y".
                printset.Add(dtmain.Rows.Count - 1 & ":0" & ":" & "Y")
                ' InStr turns the Double into text, so 7.5 is shown as 7.50 and 7 stays 7.
                If InStr(qtytotal, ".") > 0 Then
                    addrow(1) = Format(Val(qtytotal), "#######0.00")
                Else
                    addrow(1) = Val(qtytotal)
                End If
                printset.Add(dtmain.Rows.Count - 1 & ":1" & ":" & "Y")
                addrow(2) = Format(Val(totval), "########0.00")

                printset.Add(dtmain.Rows.Count - 1 & ":2" & ":" & "Y")
            End If
            ' A trailing blank row ends the table.
            addrow = dtmain.NewRow
            dtmain.Rows.Add(addrow)

            myform.dg.DataSource = Nothing

            myform.dg.DataSource = dtmain

            ' These indices assume the three columns created above, in the same order.
            myform.dg.Columns(0).Width = 240
            myform.dg.Columns(1).Width = 100
            myform.dg.Columns(2).Width = 120
            myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        End With
        For linecount As Integer = 0 To printset.Count - 1
            Dim s As String() = printset.Item(linecount).ToString.Split(":")
            Dim row As Integer
            Dim col As Integer
            row = Val(s(0))
            col = Val(s(1))
            If s(2) = "BY" Then
                o_font = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(row).Cells(col).Style.font = o_font
                myform.dg.Rows(row).Cells(col).Style.backcolor = Color.Yellow
            ElseIf s(2) = "B" Then
                o_font = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(row).Cells(col).Style.font = o_font
            ElseIf s(2) = "Y" Then
                myform.dg.Rows(row).Cells(col).Style.backcolor = Color.Yellow
            ElseIf s(2) = "I" Then
                o_font = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(row).Cells(col).Style.font = o_font
            End If
        Next
        ' Clean-up runs here and in the early exit above.
        Call JK_CloseProgressbar()
        adoreadconn.Close()
        dtread.Dispose()
    End Sub

End Class
