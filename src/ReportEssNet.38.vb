' Runs the supplier breakage report: it clears the form's grid, asks for a date range, records the
' run on a caller-held display stack and passes the range to ar_BreakageReportParty_190320. The
' new stack depth and the record array are returned in a ListDictionary under keys "1" and "2".
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Partial Public Class ReportEssNet
    Public Function ar_BreakageReportParty_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Any runtime error moves on to the next statement, so a failed step does not stop the
        ' later ones.
        On Error Resume Next
        pmsConnectionString = constring
        Dim Cnmain As New OleDb.OleDbConnection
        pmsOpenConnection(Cnmain)
        Dim ResultList As New System.Collections.Specialized.ListDictionary

        Dim dg As New System.Windows.Forms.DataGrid
        myform.dg.Rows.Clear()

        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim DateDialogCancelled As Boolean = False
        Sk_CallDateDialog(DateDialogCancelled)
        ' On cancel the connection is closed and Nothing is returned, leaving the stack unchanged.
        If DateDialogCancelled Then
            Cnmain.Close()
            Exit Function
        End If
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed by value, so the new depth reaches the caller only through the
        ' returned list, while this row is written straight into the caller's DispRecord array.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Breakage Expiry-Supplier|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ar_BreakageReportParty_190320(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        ResultList.Clear()
        ResultList.Add("1", DispStack)
        ResultList.Add("2", DispRecord)

        Cnmain.Close()
        Return ResultList

    End Function

End Class
