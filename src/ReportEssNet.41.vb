' Runs the supplier-wise product list report: it opens a connection, clears the form's grid, asks
' for a date range and stops if the user cancels. Otherwise it records the report in the next
' DispRecord row, passes the dates to ar_SupplierWiseProductList, and returns the updated stack
' position and table in a ListDictionary.
Imports Microsoft.Office.Interop
Imports System.Collections.Specialized
Imports System.Data.OleDb

Partial Public Class ReportEssNet

#Region "Supplier Wise Product List"

    Public Function SK_SupplierWiseProductList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Any failing step is skipped silently and execution carries on with the next line.
        On Error Resume Next
        pmsConnectionString = constring
        Dim pmsCon As OleDbConnection = New OleDbConnection
        pmsOpenConnection(pmsCon)
        myform.SplitContainer1.Panel2.Visible = False
        Dim dicParams As New ListDictionary
        Dim dg As New System.Windows.Forms.DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim P_Dt11 As Date = Nothing
        Dim P_Dt22 As Date = Nothing
        Dim cancel As Boolean = False
        Sk_CallDateDialog(cancel)
        ' On cancel the connection is closed and the function returns Nothing.
        If cancel = True Then
            pmsCon.Close()
            Exit Function
        End If
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ''Start Single Report Open in Single Form

        DispStack = DispStack + 1
        ' Columns 0 to 6 of the new row hold the report key, form, connection string and both date
        ' pairs.
        DispRecord(DispStack, 0) = "Supplier Wise Product List" & "|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_SupplierWiseProductList(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        ' DispStack was passed ByVal, so its increment reaches the caller only through key "1".
        dicParams.Clear()
        dicParams.Add("1", DispStack)
        dicParams.Add("2", DispRecord)
        pmsCon.Close()
        Return dicParams
    End Function
#End Region
End Class
