' Runs the company-wise supplier list. It asks for a date range through the shared date dialog,
' then records the report and its dates as a new entry on the display stack. The work is then
' handed to ar_CompanyWiseSupplierList. The stack counter and record array are returned in a
' ListDictionary under keys "1" and "2".
Imports QuareNex.mdlCommon
Imports QuareNex.Sk_Modcommon
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Collections.Specialized

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Partial Public Class ReportEssNet

    '====================================================
    '===== Company Wise Supplier List ===================
    '====================================================
    Public Function SK_CompanyWiseSupplierList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object,
                                                ByVal cddt1 As Date, ByVal cddt2 As Date,
                                                 ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Any failing step is skipped and execution continues, so the dictionary is still returned
        ' after a failed open or report call.
        On Error Resume Next

        pmsConnectionString = constring
        Dim ret As Object
        Dim cnYTry As OleDbConnection = New OleDbConnection
        pmsOpenConnection(cnYTry)

        Dim output As ListDictionary = New ListDictionary

        Dim localCdt1 As Date = Nothing
        Dim localCdt2 As Date = Nothing

        Dim dgYTry As DataGrid = New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim cancelevent As Boolean = False
        Call JK_ModCommonForAll.Sk_CallDateDialog(cancelevent)
        ' On cancel, only the connection is closed, and ret, never assigned, is returned as
        ' Nothing.
        If cancelevent Then
            cnYTry.Close()
            Return ret
        End If

        ' The chosen dates are kept as yyyy/MM/dd text for the report query.
        JK_ModCommonForAll.P_Dt1 = Format(JK_ModCommonForAll.cdt1, "yyyy/MM/dd")
        JK_ModCommonForAll.P_Dt2 = Format(JK_ModCommonForAll.cdt2, "yyyy/MM/dd")

        ' The counter is advanced first, so the new entry fills the next row, columns 0 to 6; that
        ' row must exist in DispRecord's first dimension.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Company Wise Supplier List|PMS|" & "5"
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(JK_ModCommonForAll.P_Dt1)
        DispRecord(DispStack, 4) = CStr(JK_ModCommonForAll.P_Dt2)
        DispRecord(DispStack, 5) = CStr(JK_ModCommonForAll.cdt1)
        DispRecord(DispStack, 6) = CStr(JK_ModCommonForAll.cdt2)

        ' The report gets the dialog dates as text but the caller's cddt1 and cddt2 unchanged.
        Call ar_CompanyWiseSupplierList(myform, constring, CStr(JK_ModCommonForAll.P_Dt1), CStr(JK_ModCommonForAll.P_Dt2), cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        output.Clear()
        output.Add("1", DispStack)
        output.Add("2", DispRecord)
        cnYTry.Close()
        Return output

    End Function

End Class
