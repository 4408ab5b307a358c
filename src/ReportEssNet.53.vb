Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports System.Convert
Imports System.Array
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Printing

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports JitControls
Imports PmsCommon.clsFTP
Imports PmsCommon.QuadeToTable
Imports PmsCommon.clsQuadeToTable
Imports QuadeToGlobal
Imports QuadeToGlobal.Semnan
Imports QuadeToGlobal.PublicClass
Imports PmsCommon.clsQuadeToTable.QuadeToTableEnum
Imports PmsCommon.clsQuadeToTable.QuadeToVouchers
Imports QuadeToGlobal.ConnectionInfo
Imports PmsCommon.PmsCenterInfo

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Records this report in the next slot of DispRecord and then has
    ''' ar_DoctorSalesCommissionParty build it into myform.dg. Its result is a ListDictionary, or
    ''' Nothing if the date dialog is cancelled.
    ''' </summary>
    Public Function SK_DoctorSalesCommissionParty(ByVal myform As Object, ByVal constring As String,
UseReportDateUniv As Object, cddt1 As Date, cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String,
 Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Any failing statement is skipped and execution continues, so a failed connection or
        ' report build still returns the updated stack.
        On Error Resume Next

        ' Set before the connection is opened, the same way ar_DoctorSalesCommissionParty does
        ' with the same string.
        pmsConnectionString = constring

        Dim conn As New OleDbConnection
        pmsOpenConnection(conn)
        Dim aRecords As New ListDictionary

        Dim dt1, dt2 As DateTime
        Dim dgTemp As New System.Windows.Forms.DataGrid

        ' The grid is cleared before the date dialog, so cancelling leaves it empty rather than
        ' showing the previous report.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim Cancelled As Boolean

        ' Cancelled is passed to the dialog call and read only after it returns.
        Call Sk_CallDateDialog(Cancelled)
        ' On cancel the function returns Nothing and the stack is left unchanged.
        If Cancelled = True Then
            conn.Close()
            Exit Function
        End If

        ' The dates are kept as "yyyy/MM/dd" text, and the report later turns them back into dates
        ' with CDate for both the query parameters and the heading.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so callers get the new depth only through key "1" of the
        ' returned dictionary.
        DispStack = DispStack + 1
        ' Slot 0 holds the title joined to "|PMS|" and 5. Slots 1 to 6 hold the form, the
        ' connection string, the formatted dates and the raw dates as text.
        DispRecord(DispStack, 0) = "Special Report Refby Commission(Product)" & "|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ' RptMenuPath and RptLegend are passed on as empty strings and letterformat as 0, so the
        ' optional values given to this function are not forwarded.
        Call ar_DoctorSalesCommissionParty(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        aRecords.Clear()

        ' Key "1" holds the new stack depth and key "2" holds the record array.
        aRecords.Add("1", DispStack)
        aRecords.Add("2", DispRecord)

        ' Maintain opencount of connection
        conn.Close()


        Return aRecords

    End Function

    ''' <summary>
    ''' Takes doctor, party and invoice-type choices from a selection dialog and reads matching Sale
    ''' and/or Transferout lines in the date range. It prices each line's commission from the
    ''' doctor's commission rules, then fills myform.dg with rows grouped as doctor, party, product,
    ''' followed by doctor totals and a grand total.
    ''' </summary>
    Public Sub ar_DoctorSalesCommissionParty(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        pmsConnectionString = constring
        Dim pmsConnection As New OleDbConnection
        pmsOpenConnection(pmsConnection)
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable
        Dim dt_CDeal As DataTable
        Dim dr_Main As DataRow = Nothing
        Dim arr_RptLegend As New ArrayList
        Dim s_Doctor As String = ""
        Dim s_Party As String = ""
        Dim s_Sql As String = ""
        Dim s_Where As String
        Dim s_PrevDoc As String = ""
        Dim s_PrevParty As String = ""
        Dim s_PrevProd As String = ""
        Dim i_Prog As Integer
        Dim d_Amt, d_Qty, sar_ComPer, sar_ComAmt, d_Comm As Double
        Dim d_DrTot(2), d_GTot(2) As Double
        Dim s_Key() As String = {"Pno", "Company", "Gno"}
        ' The conditions are tried in this order, so a product rule beats a company rule, which
        ' beats a group rule, which beats the general rule. s_Key names the sale-row column bound
        ' to each of the first three conditions; the fourth takes no extra parameter.
        Dim s_Cond() As String = {"Commissiondetail.Pno1 = ?", "Commissiondetail.Company = ?", "Commissiondetail.Gno = ?", "Commissiondetail.Company = 0 And Commissiondetail.Pno1 = 0 And Commissiondetail.Gno Is Null"}

        ' Opens the selection dialog with three lists: doctors, parties that appear in Sale or
        ' Transferout, and the invoice types SALE and TRANSFEROUT.
        JK_LoadCusparty("Select PNAME,SNO From Doctor ORDER BY PNAME", 0, "DOCTOR NAME, D NO", "3000,1000", "1,1", 1, pmsConnection, 0, "", "", "Select Distinct Party.Pname As Party,PARTY.PCODE From Sale INNER JOIN Party On Sale.Pcode = Party.Pcode UNION Select Distinct Party.Pname As Party,PARTY.PCODE From Transferout INNER JOIN Party On Transferout.Pcode = Party.Pcode Order By Party", 0, "PARTY NAME, PCODE", "3000,1000", "1,1", 1, pmsConnection, "|SL|SALE,TRANSFEROUT", 1, "SELECT INVOICE TYPE", "2000", "1", 1, pmsConnection, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Invoice Type Doctor Or Party Wise Selection")
        If SK_FrmCusparty.JK_Close = True Then pmsConnection.Close() : Exit Sub
        ' Ticking both type rows, or neither, gives 3 (both tables). Only row 0 gives 1 (Sale
        ' only), and only row 1 gives 2 (Transferout only).
        If SK_FrmCusparty.DataGridView3.Rows(0).Cells(0).Value = True Then
            i_Prog = IIf(SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True, 3, 1)
        Else
            i_Prog = IIf(SK_FrmCusparty.DataGridView3.Rows(1).Cells(0).Value = True, 2, 3)
        End If
        ' Builds a comma list from column 2 of each ticked row. An empty list adds no filter
        ' later, so all doctors or parties are included.
        For i As Integer = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then s_Doctor = s_Doctor & IIf(s_Doctor = "", "", ",") & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
        Next
        For i As Integer = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then s_Party = s_Party & IIf(s_Party = "", "", ",") & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
        Next
        SK_FrmCusparty.Close()

        myform.lblGSTR.text = "Doctor Sales Commission (Product) From : " & Format(CDate(P_Dt1), "dd/MM/yy") & " To " & Format(CDate(P_Dt2), "dd/MM/yy")
        myform.text = "Doctor Wise Sales Commission(Product)"
        myform.show()
        JK_ShowProgressbar("Doctor Sales Commission", "Preparing...", myform, 0, 0, "")
        ' A True result from the progress check ends the report before any data is read.
        If JK_ReSetProgressbar("Doctor Sales Commission", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub

        ' OleDb binds "?" by position, so the parameters must be added in the order their
        ' placeholders appear in the text: doctor codes, party codes, then the two dates. This
        ' repeats for each table that joins the UNION ALL.
        For Each s_Tbl As String In New String() {"Sale", "Transferout"}
            If (s_Tbl = "Sale" And i_Prog = 2) Or (s_Tbl = "Transferout" And i_Prog = 1) Then Continue For
            s_Where = ""
            If s_Doctor <> "" Then s_Where = "Doctor.Sno In (" & AddCodeListParameters(cmd, s_Doctor) & ") And "
            If s_Party <> "" Then s_Where = s_Where & "Party.Pcode In (" & AddCodeListParameters(cmd, s_Party) & ") And "
            cmd.Parameters.AddWithValue("?", CDate(P_Dt1))
            cmd.Parameters.AddWithValue("?", CDate(P_Dt2))
            If s_Sql <> "" Then s_Sql = s_Sql & " UNION ALL "
            ' Amount is rate times quantity less discount; for example, rate 10, quantity 3 and
            ' discount 5 give 25. The detail table name is the header table name with "detail"
            ' appended.
            s_Sql = s_Sql & "Select Doctor.Sno As Dno,Doctor.Pname As Doctor,Party.Pname As Party,Product.Pname As Product,Product.Pno1 As Pno,Product.Company As Company,Product.Groupname As Gno," & s_Tbl & ".Invdate As Invdate," & s_Tbl & "detail.Quantity As Qty," & s_Tbl & "detail.Rate * " & s_Tbl & "detail.Quantity - " & s_Tbl & "detail.Discount As Amount From (((" & s_Tbl & " INNER JOIN " & s_Tbl & "detail On " & s_Tbl & ".Invno = " & s_Tbl & "detail.Invno) INNER JOIN Doctor On " & s_Tbl & ".Doctorno = Doctor.Sno) INNER JOIN Party On " & s_Tbl & ".Pcode = Party.Pcode) INNER JOIN Product On " & s_Tbl & "detail.Pno1 = Product.Pno1 Where " & s_Where & s_Tbl & ".Invdate Between ? And ?"
        Next
        ' The grouping loop below finds breaks by comparing each row with the previous one, so
        ' this order is required. Because the groups are keyed on names, rows that share a name
        ' fall into one group.
        cmd.CommandText = s_Sql & " Order By Doctor,Party,Product"
        cmd.Connection = pmsConnection
        da.SelectCommand = cmd
        da.Fill(dt)

        dtMain = Nothing
        dtMain = New DataTable
        ' Every column is text, so totals are stored already formatted and must be read back with
        ' Val before adding.
        dtMain.Columns.Add(New DataColumn("DOCTOR / PARTY / PRODUCT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("AMOUNT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("COMMISSION", GetType(String)))
        ' A blank first row sits above the first doctor heading.
        dtMain.Rows.Add(dtMain.NewRow)
        For i_Row As Integer = 0 To dt.Rows.Count - 1
            If JK_ReSetProgressbar("Doctor Sales Commission", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub
            d_Qty = Val(dt.Rows(i_Row)("Qty").ToString)
            d_Amt = Val(dt.Rows(i_Row)("Amount").ToString)
            sar_ComPer = 0
            sar_ComAmt = 0
            ' Looks for rules of this doctor whose date range covers the invoice date, and stops
            ' at the first condition that returns a row, taking only that row. For example, with
            ' no product rule but a company rule, k = 1 supplies the rates.
            For k As Integer = 0 To 3
                dt_CDeal = New DataTable
                da.SelectCommand = New OleDbCommand("Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission INNER JOIN Commissiondetail On Commission.Sno = Commissiondetail.Sno Where Commission.Doctor = ? And Commission.Fromdate <= ? And Commission.Todate >= ? And " & s_Cond(k), pmsConnection)
                da.SelectCommand.Parameters.AddWithValue("?", dt.Rows(i_Row)("Dno"))
                da.SelectCommand.Parameters.AddWithValue("?", dt.Rows(i_Row)("Invdate"))
                da.SelectCommand.Parameters.AddWithValue("?", dt.Rows(i_Row)("Invdate"))
                If k < 3 Then da.SelectCommand.Parameters.AddWithValue("?", dt.Rows(i_Row)(s_Key(k)))
                da.Fill(dt_CDeal)
                If dt_CDeal.Rows.Count > 0 Then
                    sar_ComPer = Val(dt_CDeal.Rows(0)("Comper").ToString)
                    sar_ComAmt = Val(dt_CDeal.Rows(0)("ComAmt").ToString)
                    Exit For
                End If
            Next
            ' A percentage is used only when both the amount and the rate are positive; otherwise
            ' quantity times the fixed amount is used. For example, amount 25 at 4 gives 1.00,
            ' while quantity 3 at a fixed 2 gives 6.
            If d_Amt > 0 And sar_ComPer > 0 Then
                d_Comm = d_Amt * sar_ComPer / 100
            Else
                d_Comm = d_Qty * sar_ComAmt
            End If
            ' Lines that earn no commission are dropped completely: they add nothing to quantity
            ' or amount totals and open no heading.
            If d_Comm = 0 Then Continue For

            ' A change of doctor first writes the previous doctor's total row and a blank row,
            ' then a new heading. It also resets the party, so the first party is always shown,
            ' and clears the doctor totals.
            If dt.Rows(i_Row)("Doctor").ToString <> s_PrevDoc Then
                If s_PrevDoc <> "" Then
                    dr_Main = dtMain.NewRow
                    dtMain.Rows.Add(dr_Main)
                    dr_Main(0) = "DOCTOR TOTAL :"
                    dr_Main(1) = d_DrTot(0)
                    dr_Main(2) = Format(d_DrTot(1), "########0.00")
                    dr_Main(3) = Format(d_DrTot(2), "########0.00")
                    ' Each legend entry is "B:" or "Y:" followed by a row index in dtMain, and
                    ' that index matches the grid row once dtMain is bound.
                    arr_RptLegend.Add("B:" & dtMain.Rows.Count - 1)
                    dtMain.Rows.Add(dtMain.NewRow)
                End If
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main(0) = dt.Rows(i_Row)("Doctor")
                arr_RptLegend.Add("Y:" & dtMain.Rows.Count - 1)
                s_PrevDoc = dt.Rows(i_Row)("Doctor").ToString
                s_PrevParty = ""
                d_DrTot = New Double(2) {}
            End If
            ' Clearing s_PrevProd makes the first product under each party start a fresh row, even
            ' if its name matches the last product of the previous party.
            If dt.Rows(i_Row)("Party").ToString <> s_PrevParty Then
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main(0) = dt.Rows(i_Row)("Party")
                arr_RptLegend.Add("B:" & dtMain.Rows.Count - 1)
                s_PrevParty = dt.Rows(i_Row)("Party").ToString
                s_PrevProd = ""
            End If
            ' Consecutive lines for the same product add into the same row, because dr_Main still
            ' points to that product row.
            If dt.Rows(i_Row)("Product").ToString <> s_PrevProd Then
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main(0) = dt.Rows(i_Row)("Product")
                s_PrevProd = dt.Rows(i_Row)("Product").ToString
            End If
            ' An empty cell gives Val 0, so a new product row starts from zero.
            dr_Main(1) = Val(dr_Main(1).ToString) + d_Qty
            dr_Main(2) = Format(Val(dr_Main(2).ToString) + d_Amt, "########0.00")
            dr_Main(3) = Format(Val(dr_Main(3).ToString) + d_Comm, "########0.00")
            d_DrTot(0) += d_Qty : d_DrTot(1) += d_Amt : d_DrTot(2) += d_Comm
            d_GTot(0) += d_Qty : d_GTot(1) += d_Amt : d_GTot(2) += d_Comm
        Next
        ' The loop writes a doctor total only when the doctor changes, so the last doctor's total
        ' is written here. If no line earned commission, only the blank row and the grand total
        ' appear.
        If s_PrevDoc <> "" Then
            dr_Main = dtMain.NewRow
            dtMain.Rows.Add(dr_Main)
            dr_Main(0) = "DOCTOR TOTAL :"
            dr_Main(1) = d_DrTot(0)
            dr_Main(2) = Format(d_DrTot(1), "########0.00")
            dr_Main(3) = Format(d_DrTot(2), "########0.00")
            arr_RptLegend.Add("B:" & dtMain.Rows.Count - 1)
        End If
        dtMain.Rows.Add(dtMain.NewRow)
        dr_Main = dtMain.NewRow
        dtMain.Rows.Add(dr_Main)
        dr_Main(0) = "G TOTAL :"
        dr_Main(1) = d_GTot(0)
        dr_Main(2) = Format(d_GTot(1), "########0.00")
        dr_Main(3) = Format(d_GTot(2), "########0.00")
        arr_RptLegend.Add("Y:" & dtMain.Rows.Count - 1)

        ' The data source is cleared before dtMain is assigned, so the grid rebinds and rebuilds
        ' its columns.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 250
        For i_Col As Integer = 1 To 3
            myform.dg.Columns(i_Col).Width = 100
            myform.dg.Columns(i_Col).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(i_Col).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        ' "Y" rows get a yellow first cell; every other entry gets a bold first cell.
        For Each s_Lg As String In arr_RptLegend
            If s_Lg.Substring(0, 1) = "Y" Then
                myform.dg.Rows(CInt(s_Lg.Substring(2))).Cells(0).Style.BackColor = Color.Yellow
            Else
                myform.dg.Rows(CInt(s_Lg.Substring(2))).Cells(0).Style.Font = New Font("Tahoma", 8, FontStyle.Bold)
            End If
        Next
        JK_CloseProgressbar()
        da.Dispose()
        pmsConnection.Close()
    End Sub

End Class
