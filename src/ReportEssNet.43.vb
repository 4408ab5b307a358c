' Prompts for a date range, pushes this report's title, form, connection string and dates onto the
' caller's display stack, and has ar_SupplierWiseCompanyList fill the form's grid. Cancelling
' closes the connection and returns Nothing; otherwise a ListDictionary returns the new depth
' under "1" and the records under "2".
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Collections.Specialized
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportEssNet
    Public Function SK_SupplierWiseCompanyList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Errors are skipped, so later steps, including closing the connection, still run.
        On Error Resume Next
        pmsConnectionString = constring
        Dim cnetWholeSale1 As New OleDb.OleDbConnection
        pmsOpenConnection(cnetWholeSale1)
        myform.SplitContainer1.Panel2.Visible = False
        Dim DispCriteria As New ListDictionary
        Dim cdtTo As Date
        Dim cdtFrom As Date
        cdtTo = Nothing
        cdtFrom = Nothing
        Dim dg As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Canceled As Boolean = False
        Sk_CallDateDialog(Canceled)
        If Canceled = True Then cnetWholeSale1.Close() : Exit Function
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ' DispStack is ByVal, so callers see the new depth only through key "1".
        DispStack = DispStack + 1
        ' Slot 0 joins the title, "PMS" and 5 with pipes; slots 3 to 6 store the dates as
        ' yyyy/MM/dd text and as plain date strings.
        DispRecord(DispStack, 0) = "Supplier Wise Company List" & "|" & "PMS" & "|" & CStr(5)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ar_SupplierWiseCompanyList(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cdt1, cdt2, dtMain, LoginOperator, "", "", 0)
        DispCriteria.Clear()
        DispCriteria.Add("1", DispStack)
        DispCriteria.Add("2", DispRecord)
        cnetWholeSale1.Close()
        Return DispCriteria
    End Function
End Class
