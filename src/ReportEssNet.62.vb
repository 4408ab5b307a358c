' Prepares the form's grid for a supplier and product purchase report and asks for a date range
' through a dialog. It then pushes an entry describing this report onto the caller's display stack
' and passes the dates to ar_SupplierProductWisePurchase. The new stack depth and the records are
' returned under keys "1" and "2".
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportEssNet

    Public Function SK_SupplierProductWisePurchase_250909(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object

        ' Any failing statement is skipped and execution continues with the next line.
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim resultList As New System.Collections.Specialized.ListDictionary

        myform.dg.datasource = Nothing

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim dt1 As Date = Nothing
        Dim dt2 As Date = Nothing

        Dim BCancel As Boolean = False
        Sk_CallDateDialog(BCancel)
        ' Cancelling returns Nothing and adds no stack entry.
        If BCancel Then
            cn.Close()
            Exit Function
        End If

        P_Dt1 = VB.Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = VB.Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so the caller sees the increment only through key "1".
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Purchase Margin Comparison|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_SupplierProductWisePurchase(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        resultList.Clear()
        resultList.Add("1", DispStack)
        resultList.Add("2", DispRecord)

        cn.Close()
        Return resultList
    End Function

End Class
