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

    Public Function SK_DoctorSalesCommissionParty(ByVal myform As Object, ByVal constring As String,
UseReportDateUniv As Object, cddt1 As Date, cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String,
 Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Any failing statement is skipped and execution continues, so a failed connection or
        ' report build still returns the updated stack.
        On Error Resume Next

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

        Call Sk_CallDateDialog(Cancelled)
        ' On cancel the function returns Nothing and the stack is left unchanged.
        If Cancelled = True Then
            Exit Function
        End If

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so callers get the new depth only through key "1" of the
        ' returned dictionary.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Special Report Refby Commission(Product)" & "|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        Call ar_DoctorSalesCommissionParty(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        aRecords.Clear()

        ' Key "1" holds the new stack depth and key "2" holds the record array.
        aRecords.Add("1", DispStack)
        aRecords.Add("2", DispRecord)

        ' Maintain opencount of connection
        conn.Close()


        Return aRecords

    End Function

End Class
