' Runs a product-wise referral sale report. It clears the form's grid, asks for a date range,
' records the call on the caller's display stack, fills the report and returns the new stack depth
' and records as a ListDictionary.
Imports QuareNex.EssPmsConst
Imports QuareNex.mdlPmsVariable
Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports QuareNex.mdlCommon
Imports QuareNex.JK_ModCommonForAll
Imports QuareNex.ModCommonCode
Imports VB = Microsoft.VisualBasic


Partial Public Class ReportEssNet
    Function SK_DoctorSaleProductWise_MAIN(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Any runtime error below is ignored and execution goes on with the next statement.
        On Error Resume Next
        pmsConnectionString = constring
        Dim conn As New OleDbConnection
        pmsOpenConnection(conn)
        Dim lstParam As New ListDictionary
        Dim dg As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim pDt1 As Date = Nothing
        Dim pDt2 As Date = Nothing
        Dim ssts As Boolean = False
        ' If the dialog call sets ssts to True, the function closes the connection and returns
        ' without adding a stack entry.
        Call Sk_CallDateDialog(ssts)
        If ssts = True Then
            conn.Close()
            Exit Function
        End If
        ' The dates become year/month/day strings with slashes.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ' DispStack is passed by value, so callers see the new depth only through key "1" of the
        ' returned list.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Reff By Report-Product Wise|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        Call ar_DoctorSaleProductWise_210320(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cdt1, cdt2, dtMain, LoginOperator, "", "", 0)
        lstParam.Clear()
        lstParam.Add("1", DispStack)
        lstParam.Add("2", DispRecord)
        conn.Close()
        SK_DoctorSaleProductWise_MAIN = lstParam

    End Function
End Class
