' Builds a supplier-wise product report on the caller's form. It clears the form's grid and label,
' runs a date dialog, and stores the form, connection string and date range as a new row of
' DispRecord. It then hands the work to ar_SupplierWiseProductReport_210320. It returns the new
' stack index and the array in a ListDictionary, or Nothing when CltsToParty comes back True.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class ReportEssNet


    Function SK_SupplierWiseProductReport_280809(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")

        ' With On Error Resume Next, a failing step, such as opening the connection or a grid call
        ' on myform, is skipped silently and the rest still runs.
        On Error Resume Next
        pmsConnectionString = constring

        Dim ReturnValue As Object = Nothing

        Dim oleDbConnection1 As New System.Data.OleDb.OleDbConnection
        pmsOpenConnection(oleDbConnection1)

        Dim col As New System.Collections.Specialized.ListDictionary

        Dim Dgrid As New System.Windows.Forms.DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()


        myform.lblGSTR.text = ""

        Dim LocalDt1 As Date = Nothing
        Dim LocalDt2 As Date = Nothing
        Dim CltsToParty As Boolean = False
        Sk_CallDateDialog(CltsToParty)

        If CltsToParty = True Then
            oleDbConnection1.Close()
            Return ReturnValue
        End If

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack arrives ByVal, so the caller sees the new index only through key "1" of the
        ' returned collection.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Supplier Report-Supplier Summary|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_SupplierWiseProductReport_210320(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        col.Clear()
        col.Add("1", DispStack)
        col.Add("2", DispRecord)

        oleDbConnection1.Close()
        Return col

    End Function


End Class
