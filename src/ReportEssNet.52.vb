' Builds a company-wise referral report of sales and transfer-out lines for a period, with one
' block per company id taken from a comma-separated list, and binds it to a grid on the form
' passed in. For each company, a product-filtered query fills a working table. Each line is copied
' into a seven-column display table, with a per-invoice lookup of the referring doctor, while
' running totals are kept. Cell positions of total rows are recorded as "row:column:style" strings
' as rows are added. These are turned into fonts and colours only after the table is bound, since
' grid rows exist only then. A progress bar is shown first and closed at the end.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports AxMSHierarchicalFlexGridLib
Imports System.Collections.Specialized
Imports System.Collections

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Company ids in P_TParty and display names in compName are split on commas and read by the
    ''' same index, so both lists need matching order and length. P_Rtype picks the row source: 1
    ''' for sales, 2 for transfer-outs, 3 for both through UNION. The period in the heading and in
    ''' the queries comes from cdt1 and cdt2, not from the date parameters.
    ''' </summary>
    Public Sub aRefByReportCompany(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal P_Rtype As Integer, ByVal P_Sl As Integer, ByVal P_TParty As String, ByVal dtmain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0, Optional ByVal compName As String = "")
        ' Any runtime error skips the failing statement and carries on, so a failed query or
        ' lookup leaves cells blank instead of stopping the report.
        On Error Resume Next
        pmsConnectionString = constring
        Dim dtrow As Integer
        Dim objConnection As New OleDb.OleDbConnection
        pmsOpenConnection(objConnection)
        Dim objParamList As New ListDictionary
        Dim objReportData As DataTable = New DataTable
        Dim objReportData1 As DataTable = New DataTable
        Dim objReportData2 As New DataTable
        Dim OSSql As String = ""
        Dim dtabl As New DataTable
        Dim odtcustomer As New DataTable
        Dim dtabl4 As New DataTable
        Dim bHead As String = String.Empty
        Dim dt3 As New DataTable
        ' Reassigning dtmain changes only this method's reference because the parameter is ByVal,
        ' so the caller's table is not replaced.
        dtmain = Nothing
        dtmain = New DataTable
        Dim dtrow1 As DataRow
        Dim dtf As Font

        Dim arrColHead As New ArrayList

        ' myform is late bound, so at run time it has to expose lblGSTR, dg, Text and Show.
        myform.lblGSTR.Text = "Ref By Report Party Wise From : " & VB.Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & VB.Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")
        myform.Text = "Reff By Report Company Wise"

        myform.Show()

        dtmain = Nothing
        dtmain = New DataTable

        ' Seven text columns are created; the grid widths and alignments further down address them
        ' by index 0 to 6.
        dtmain.Columns.Add(New DataColumn("Inv Date", GetType(String)))
        dtmain.Columns.Add(New DataColumn("P Name", GetType(String)))
        dtmain.Columns.Add(New DataColumn("Qty", GetType(String)))
        dtmain.Columns.Add(New DataColumn("AMT", GetType(String)))
        dtmain.Columns.Add(New DataColumn("Disc %", GetType(String)))
        dtmain.Columns.Add(New DataColumn("Scheme", GetType(String)))
        dtmain.Columns.Add(New DataColumn("Ref By", GetType(String)))

        dtrow = 1
        Dim totamtby As Double = 0
        Dim gtotamtby As Double = 0
        Dim TotBill As Integer = 0
        Dim da2 As New OleDb.OleDbDataAdapter


        JK_ShowProgressbar("Ref By Report Party Wise ", "Preparing...", myform, 0, 0, "")
        ' When the reset call returns True, the connection is closed and the method leaves before
        ' any query runs.
        If (JK_ReSetProgressbar("Ref By Report Party Wise ", "Preparing...", 0, 0, "", -1)) Then
            objConnection.Close()
            Exit Sub
        End If
        Dim strsql1 As String = String.Empty
        Dim strsql2 As String = String.Empty
        Dim strsql3 As String = String.Empty
        Dim strsqlM As String = String.Empty

        Dim arrTparty As String() = Split(P_TParty, ",")
        Dim arrCompName As String() = Split(compName, ",")


        ' The blank leading row means the first company heading sits at row index 1.
        dtrow1 = dtmain.NewRow
        dtmain.Rows.Add(dtrow1)
        For ii As Integer = 0 To arrTparty.Length - 1

            ' Dates are rebuilt for Access #...# literals by reordering text laid out as
            ' dd/MM/yyyy. For cdt1 = "05/03/2024", Mid gives "03", "05" and "2024", producing
            ' #03-05-2024#, which Access reads month first. The company id goes in through Val, so
            ' a non-numeric entry becomes 0.
            strsql1 = " select sale.type,sale.invdate,saledetail.invno,saledetail.pno1,saledetail.quantity,saledetail.freequantity,saledetail.amount,saledetail.discountper,saledetail.scheme,Product.Pname from ((saledetail inner join sale on saledetail.invno = sale.invno) left join product on saledetail.pno1 = product.pno1) where saledetail.invno in (select sale.invno from sale where (invdate between #" & Mid(cdt1, 4, 2) & "-" & Mid(cdt1, 1, 2) & "-" & Mid(cdt1, 7, 4) & "# and #" & Mid(cdt2, 4, 2) & "-" & Mid(cdt2, 1, 2) & "-" & Mid(cdt2, 7, 4) & "#)) and saledetail.pno1 in (select product.pno1 from product where company =" & Val(arrTparty(ii)) & ")"
            strsql2 = " select transferout.type,transferout.invdate,transferoutdetail.invno,transferoutdetail.pno1,transferoutdetail.quantity,transferoutdetail.freequantity,transferoutdetail.amount,transferoutdetail.discountper,transferoutdetail.scheme,Product.Pname from ((transferoutdetail inner join transferout on transferoutdetail.invno = transferout.invno) left join product on transferoutdetail.pno1 = product.pno1)  where transferoutdetail.invno in (select transferout.invno from transferout where (invdate between #" & Mid(cdt1, 4, 2) & "-" & Mid(cdt1, 1, 2) & "-" & Mid(cdt1, 7, 4) & "# and #" & Mid(cdt2, 4, 2) & "-" & Mid(cdt2, 1, 2) & "-" & Mid(cdt2, 7, 4) & "#)) and transferoutdetail.pno1 in (select product.pno1 from product where company =" & Val(arrTparty(ii)) & ")"
            ' strsql3 joins the sale query and the transfer-out query with UNION, which also
            ' collapses lines identical in every selected column.
            strsql3 = " Select sale.type,sale.invdate,saledetail.invno,saledetail.pno1,saledetail.quantity,saledetail.freequantity,saledetail.amount,saledetail.discountper,saledetail.scheme,Product.Pname from ((saledetail inner join sale On saledetail.invno = sale.invno) left join product on saledetail.pno1 = product.pno1)  where saledetail.invno In (Select sale.invno from sale where (invdate between #" & Mid(cdt1, 4, 2) & "-" & Mid(cdt1, 1, 2) & "-" & Mid(cdt1, 7, 4) & "# And #" & Mid(cdt2, 4, 2) & "-" & Mid(cdt2, 1, 2) & "-" & Mid(cdt2, 7, 4) & "#)) And saledetail.pno1 In (Select product.pno1 from product where company =" & Val(arrTparty(ii)) & ") UNION (Select transferout.type,transferout.invdate,transferoutdetail.invno,transferoutdetail.pno1,transferoutdetail.quantity,transferoutdetail.freequantity,transferoutdetail.amount,transferoutdetail.discountper,transferoutdetail.scheme,Product.Pname from ((transferoutdetail inner join transferout On transferoutdetail.invno = transferout.invno) left join product on transferoutdetail.pno1 = product.pno1)  where transferoutdetail.invno In (Select transferout.invno from transferout where (invdate between #" & Mid(cdt1, 4, 2) & "-" & Mid(cdt1, 1, 2) & "-" & Mid(cdt1, 7, 4) & "# And #" & Mid(cdt2, 4, 2) & "-" & Mid(cdt2, 1, 2) & "-" & Mid(cdt2, 7, 4) & "#)) And transferoutdetail.pno1 In (Select product.pno1 from product where company =" & Val(arrTparty(ii)) & "))"

            ' Only values 1 to 3 assign strsqlM; any other value leaves it as it was for the
            ' previous company.
            If P_Rtype = 1 Then
                strsqlM = strsql1 & " "
            ElseIf P_Rtype = 2 Then
                strsqlM = strsql2 & " "
            ElseIf P_Rtype = 3 Then
                strsqlM = strsql3 & " "
            End If

            ' The command is rebuilt for every company because the referral lookups inside the row
            ' loop replace da2.SelectCommand.
            da2.SelectCommand = New OleDb.OleDbCommand(strsqlM, objConnection)

            objReportData2 = New DataTable
            da2.Fill(objReportData2)

            totamtby = 0
            ' A company with no lines gets no block at all, not even a heading.
            If (objReportData2.Rows.Count > 0) Then

                dtrow1 = dtmain.NewRow

                ' The heading row carries only the company name, in the P Name column.
                dtrow1(1) = arrCompName(ii)

                dtmain.Rows.Add(dtrow1)

                For dtrow = 0 To objReportData2.Rows.Count - 1

                    dtrow1 = dtmain.NewRow
                    dtrow1(0) = Format(objReportData2.Rows(dtrow).Item("invdate"), "dd/MM/yy")
                    dtrow1(1) = objReportData2.Rows(dtrow).Item("Pname")
                    ' Qty shows paid plus free units, so quantity 10 and freequantity 2 give 12.
                    dtrow1(2) = Val(objReportData2.Rows(dtrow).Item("quantity").ToString) + Val(objReportData2.Rows(dtrow).Item("freequantity").ToString)
                    dtrow1(3) = Format(Val(objReportData2.Rows(dtrow).Item("amount").ToString), "########0.00")
                    dtrow1(4) = Format(Val(objReportData2.Rows(dtrow).Item("discountper").ToString), "###0.0")
                    dtrow1(5) = objReportData2.Rows(dtrow).Item("scheme")

                    ' The type column tells which header table holds the invoice. SALE lines look
                    ' up the doctor through sale.doctorno and TOUT lines through
                    ' transferout.doctorno, while any other type leaves Ref By empty.
                    If objReportData2.Rows(dtrow).Item("type") = "SALE" Then
                        Dim sqlRef As String = "select doctor.pname from doctor where sno in (select sale.doctorno from sale where invno = ?)"
                        da2.SelectCommand = New OleDb.OleDbCommand(sqlRef, objConnection)
                        da2.SelectCommand.Parameters.AddWithValue("?", objReportData2.Rows(dtrow).Item("invno"))
                        ' The shared lookup table is cleared so that its first row belongs to this
                        ' invoice only.
                        odtcustomer.Clear()
                        da2.Fill(odtcustomer)
                        If Not IsDBNull(odtcustomer) Then
                            dtrow1(6) = odtcustomer.Rows(0).Item("pname")
                        End If
                    ElseIf objReportData2.Rows(dtrow).Item("type") = "TOUT" Then

                        Dim sqlRef As String = "select doctor.pname from doctor where sno in (select transferout.doctorno from transferout where invno = ?)"
                        da2.SelectCommand = New OleDb.OleDbCommand(sqlRef, objConnection)
                        da2.SelectCommand.Parameters.AddWithValue("?", objReportData2.Rows(dtrow).Item("invno"))
                        odtcustomer.Clear()
                        da2.Fill(odtcustomer)
                        If Not IsDBNull(odtcustomer) Then
                            dtrow1(6) = odtcustomer.Rows(0).Item("pname")

                        End If
                    End If

                    ' Each amount is formatted to two decimals and converted back before adding,
                    ' so totals sum rounded values; for example, 10.456 counts as 10.46.
                    totamtby += Format(Val(objReportData2.Rows(dtrow).Item("amount").ToString), "########0.00")
                    gtotamtby += Format(Val(objReportData2.Rows(dtrow).Item("amount").ToString), "########0.00")

                    dtmain.Rows.Add(dtrow1)
                    ' Counts detail lines across all companies, and decides whether a grand total
                    ' row is shown.
                    TotBill = TotBill + 1
                Next

                ' A blank spacer row separates the detail lines from the company total.
                dtrow1 = dtmain.NewRow
                dtmain.Rows.Add(dtrow1)

                dtrow1 = dtmain.NewRow
                dtrow1(1) = "Total : "
                ' Rows.Count read before the Add equals the index the total row will get. With 5
                ' rows already present, "5:1:B" is recorded and the row lands at index 5.
                arrColHead.Add(dtmain.Rows.Count.ToString & ":1:B")
                dtrow1(3) = Format(totamtby, "########0.00")
                arrColHead.Add(dtmain.Rows.Count.ToString & ":3:B")
                dtmain.Rows.Add(dtrow1)

                dtrow1 = dtmain.NewRow
                dtmain.Rows.Add(dtrow1)

            End If

        Next
        totamtby = 0

        dtrow = dtrow + 1
        ' The grand total appears only when more than one detail line was listed over all
        ' companies.
        If TotBill > 1 Then
            dtrow1 = dtmain.NewRow
            dtmain.Rows.Add(dtrow1)
            dtrow1(1) = "G. Total"
            ' Here the row is added first, so Count - 1 gives its index; "Y" marks the cell for a
            ' yellow background.
            arrColHead.Add(dtmain.Rows.Count - 1 & ":1:Y")
            dtrow1(3) = Format(gtotamtby, "########0.00")
            arrColHead.Add(dtmain.Rows.Count - 1 & ":3:Y")
        End If

        ' Rows and columns are cleared before rebinding so the grid takes its columns from dtmain
        ' alone.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtmain
        myform.dg.Columns(0).Width = 120
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(5).Width = 100
        myform.dg.Columns(6).Width = 200
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        Dim i1 As Integer
        Dim j1 As Integer
        For l As Integer = 0 To arrColHead.Count - 1
            Dim strColArr As String() = arrColHead(l).ToString.Split(":")
            i1 = Val(strColArr(0))
            j1 = Val(strColArr(1))
            If strColArr(2) = "BY" Then
                dtf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(i1).Cells(j1).Style.font = dtf
                myform.dg.Rows(i1).Cells(j1).Style.backcolor = Color.Yellow
            ElseIf strColArr(2) = "B" Then
                dtf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(i1).Cells(j1).Style.font = dtf
            ElseIf strColArr(2) = "Y" Then
                myform.dg.Rows(i1).Cells(j1).Style.backcolor = Color.Yellow
            ElseIf strColArr(2) = "I" Then
                dtf = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(i1).Cells(j1).Style.font = dtf
            End If
        Next

        ' The progress bar is closed and the connection released only after the grid is filled and
        ' styled.
        JK_CloseProgressbar()
        dtabl4.Dispose()
        objConnection.Close()

    End Sub

End Class
