' Builds a supplier-wise purchase net summary report from user choices. It first asks for a date
' range, then opens a party selection form listing the distinct supplier names linked to products,
' with two type checkboxes and a number of best suppliers. The ticked names become a quoted,
' comma-separated list, and the chosen type becomes a code. The report title, form, connection
' string and dates are stored in a new DispRecord slot before SK_SupplierWisePurNetSummarySub is
' called with the selection. The result is a ListDictionary holding the stack position under "1"
' and the record array under "2".
Partial Public Class ReportEssNet

    Function Sk_SupplierWisePurNetSummary(myform As Object, constring As String, UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, DispStack As Object, DispRecord(,) As Object, LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next

        pmsConnectionString = constring

        Dim rptcon As New OleDb.OleDbConnection
        pmsOpenConnection(rptcon)

        Dim rptadp As New OleDb.OleDbDataAdapter
        Dim rptds As New DataTable
        Dim rptds1 As New DataTable
        Dim rptSql As String = String.Empty
        Dim rptHead As String = String.Empty
        Dim rptTabStop As String = String.Empty
        Dim rptAlign As String = String.Empty
        Dim rptTotalCap As String = String.Empty
        Dim rptTotalField As String = String.Empty
        Dim rptGroupCap As String = String.Empty
        Dim rptGroupField As String = String.Empty
        Dim rptFilter As String = String.Empty
        Dim rptTitle As String = String.Empty
        Dim rptOpValue As String = String.Empty
        Dim R As Integer
        Dim C As Integer
        Dim rptComma As String = String.Empty

        Dim rptTotalAmount As Double
        Dim RptBil As New System.Collections.Specialized.ListDictionary


        ' Clears the grid's rows and columns and the GSTR label, so output from an earlier report
        ' is not left on screen.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim cs As Date = Nothing
        Dim ce As Date = Nothing

        Dim Cancel As Boolean = False


        ' The dialog sets Cancel by reference. On cancel the connection is closed and Exit
        ' Function returns Nothing instead of the dictionary.
        Sk_CallDateDialog(Cancel)

        If Cancel = True Then
            rptcon.Close()
            Exit Function
        End If

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")


        Dim rptSql1 As String = ""
        Dim rptHead1 As String = ""
        Dim rptTabStop1 As String = ""
        Dim rptAlign1 As String = ""
        Dim rptTotalCap1 As String = ""
        Dim rptTotalField1 As String = ""
        Dim rptGroupCap1 As String = ""

        Dim rptGroupField1 As String = ""
        Dim rptFilter1 As String = ""
        Dim rptTitle1 As String = ""
        Dim rptOpValue1 As String = ""
        Dim rptSO1 As String = ""
        Dim Barcodewise1 As String = ""

        Dim explbl As String = ""
        Dim explblcap As String = ""


        Dim rptFilter11 As String = ""

        Dim PcodeWise As Integer

        Dim rData As String = ""
        Dim maxno As Double
        Dim Type As Integer


        ' The selection form lists supplier names (Party.Pname) for parties that appear as a
        ' Product.Company code.
        rptSql = "Select Distinct Party.Pname As Company From Product INNER JOIN Party On Product.Company = Party.Pcode Order By Party.Pname"
        rptHead = "PARTY NAME, PCODE"
        rptTabStop = "3000,1000"
        rptAlign = "1,1"

        rptFilter = "|SL|PURCHASE,TRANSFERIN"

        rptFilter11 = "SELECT TYPE"

        rptTitle = "2000"
        rptOpValue = "1"

        ' Seeds the "No. of Best Supplier" box with 5. The value the user leaves there is read
        ' back into maxno after the form closes.
        SK_FrmCusparty.Text1.Text = 5
        rptTitle1 = "Invoice Type Party Wise Selection"

        JK_LoadCusparty(rptSql, 0, rptHead, rptTabStop, rptAlign, 1, rptcon, 0, "No. of Best Supplier", "", rptFilter, 1, rptFilter11, rptTitle, rptOpValue, 1, rptcon, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", rptTitle1)

        ' If the form was closed or offered no parties, the function ends here and returns
        ' Nothing.
        If SK_FrmCusparty.JK_Close = True Then rptcon.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then rptcon.Close() : Exit Function

        maxno = Val(SK_FrmCusparty.Text1.Text)

        ' Type code from the two checkbox rows: only row 0 ticked gives 1, only row 1 ticked gives
        ' 2, and both or neither give 3.
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                Type = 3
            Else
                Type = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                Type = 2
            Else
                Type = 3
            End If
        End If

        ' CheckAllParty stays 0 when no party is ticked, so every listed party is included. If one
        ' or more are ticked it becomes 5, and only the ticked rows are used.
        Dim CheckAllParty As Integer = 0

        For i = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                CheckAllParty = 5
                Exit For
            End If
        Next

        ' Builds an SQL-ready list from column 1 with each single quote doubled. For example,
        ' parties A and O'Neil give 'A','O''Neil'.
        For i = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1

            If CheckAllParty = 0 Or SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then

                If rData = "" Then
                    rData = "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                Else
                    rData = rData & ",'" & Replace(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "", "'", "''") & "'"
                End If

            End If

        Next


        ' DispStack moves to the next slot, and the report identity plus its inputs are written
        ' there. The dates are stored in both the formatted and the raw form.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Supplier Wise Pur Net Summary Report" & "|PMS|" & "5"
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)


        SK_SupplierWisePurNetSummarySub(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cdt1, cdt2, maxno, Type, CheckAllParty, rData, dtMain, LoginOperator, "", "", 0)

        RptBil.Clear()
        ' The caller reads back the advanced stack position and the array through these keys.
        RptBil.Add("1", DispStack)
        RptBil.Add("2", DispRecord)

        rptcon.Close()
        Return RptBil
    End Function

End Class
