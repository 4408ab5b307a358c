Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Double
Imports System.Data.OleDb
Imports System.Collections.Specialized


Partial Public Class ReportEssNet

    Public Function Sk_StockReportForLooseQty_100210(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cdt1 As Date, ByVal cdt2 As Date, _
                                         ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Any failing statement is skipped and execution continues, so the dictionary is still
        ' returned when the connection or query fails.
        On Error Resume Next

        pmsConnectionString = constring

        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)

        Dim dct As New ListDictionary
        Dim dg1 As DataGrid = New DataGrid

        myform.dg.Rows.Clear() : myform.dg.Columns.Clear() : myform.lblGSTR.text = ""

        ' DispStack is passed ByVal, so the new depth reaches callers only through key "1";
        ' disprecord rows are written into the caller's array.
        DispStack += 1
        disprecord(DispStack, 0) = "Stock Report All Loose Qty|PMS|" & 5
        disprecord(DispStack, 1) = constring
        ' Column 2 is never written here.
        disprecord(DispStack, 3) = CStr(P_Dt1)
        disprecord(DispStack, 4) = CStr(P_Dt2)
        disprecord(DispStack, 5) = CStr(cdt1)
        disprecord(DispStack, 6) = CStr(cdt2)


        ar_StockReportForLooseQty_030620(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, loginoperator)

        dct.Clear()
        dct.Add("1", DispStack)
        dct.Add("2", disprecord)
        cn.Close() : Return dct

    End Function


End Class
