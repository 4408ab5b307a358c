Imports Microsoft.Office.Interop

Partial Public Class ReportEssNet

    Public Function SK_DoctorSaleTransferReport(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        On Error Resume Next
        pmsConnectionString = constring
        Dim returnVal As Object
        Dim Cn As New OleDb.OleDbConnection
        pmsOpenConnection(Cn)
        myform.SplitContainer1.Panel2.Visible = False
        myform.SplitContainer1.Panel1.Dock = DockStyle.Fill

        Dim oDg As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim RetDict As New Collections.Specialized.ListDictionary

        Dim dt1 As Date = Nothing ' MainDate1
        Dim dt2 As Date = Nothing ' MainDate2

        Dim MyCancel As Boolean = False
        Call Sk_CallDateDialog(MyCancel)
        ' Cancelling returns Nothing instead of a dictionary, and DispRecord is left unchanged.
        If MyCancel = True Then Return returnVal

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed by value, so the caller sees the new depth only through key "1" of
        ' the returned dictionary. DispRecord must already have a row at this index.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Special Report Reff By Summary|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        Call ar_DoctorSaleTransferReport(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)
        ' Key "1" holds the new stack depth and key "2" holds the record array.
        RetDict.Clear()
        RetDict.Add("1", DispStack)
        RetDict.Add("2", DispRecord)

        Cn.Close()

        Return RetDict
    End Function

End Class
