' Runs the customers-with-no-billing report: it clears the form's grid, asks for a date range,
' pushes the run onto the undo stack, then passes the formatted dates and a fresh dtMain to
' ar_NonTransactedParty. DispStack is passed by value, so the caller gets the new stack index and
' record array only from the returned dictionary, under keys "1" and "2".
Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports QuareNex.JK_ModCommonForAll
Partial Public Class ReportEssNet
    Function NK_NON_TRANSACTEDPARTY_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As DateTime, ByVal cddt2 As DateTime, ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' A failing statement is skipped and execution carries on, so the dictionary is still
        ' returned after errors.
        On Error Resume Next
        pmsConnectionString = constring
        Dim dcn As New OleDb.OleDbConnection
        pmsOpenConnection(dcn)
        Dim DspRes As New ListDictionary()
        Dim dgmain As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim FromDate As DateTime
        FromDate = Nothing
        Dim ToDate As DateTime
        ToDate = Nothing


        Dim Cancel As Boolean = False
        Sk_CallDateDialog(Cancel)
        ' On cancel, the function returns Nothing and pushes no undo entry.
        If Cancel = True Then dcn.Close() : Exit Function
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")



        dtMain = New DataTable
        dtMain.TableName = "SaleTable"

        ' The new row holds pipe-joined title, source and a code in slot 0, then the form, the
        ' connection string and both date forms.
        DispStack = DispStack + 1

        '======================START-INITIALIZE THE ARRAY FOR MANAGING UNDO STACK=========================
        DispRecord(DispStack, 0) = "Customer With No Billing" _
                                  & "|" & "PMS" _
                                  & "|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        '======================END-INITIALIZE THE ARRAY FOR MANAGING UNDO STACK=========================

        ar_NonTransactedParty(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        DspRes.Clear()
        DspRes.Add("1", DispStack)
        DspRes.Add("2", DispRecord)
        dcn.Close()
        Return DspRes
    End Function
End Class
