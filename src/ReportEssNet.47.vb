' Pushes a net purchase report entry onto a caller-supplied display stack, fills myform through
' ar_SupplierWisePurNet, and returns the new stack depth and record array in a ListDictionary.
Partial Public Class ReportEssNet

    Function Sk_SupplierWisePurNet(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Errors skip to the next statement, so DispResult is still returned if a step fails.
        On Error Resume Next
        pmsConnectionString = constring

        Dim OConn As New System.Data.OleDb.OleDbConnection
        pmsOpenConnection(OConn)

        Dim DispResult As New System.Collections.Specialized.ListDictionary
        Dim ogrid As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim dDate1 As Date = Nothing
        Dim dDate2 As Date = Nothing

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is ByVal, so the caller only sees the new depth through key "1"; an entry
        ' depth of 0 fills row 1.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Purchase Net Detail|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_SupplierWisePurNet(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)


        DispResult.Clear()
        DispResult.Add("1", DispStack)
        DispResult.Add("2", DispRecord)

        OConn.Close()
        Return DispResult
    End Function


End Class
