' Builds the doctor-wise regular-customer report and records it on the caller's display stack so
' it can be reopened. The form's grid is cleared, a date dialog runs, and
' ar_DoctorWiseRegCustDetail fills the report from the chosen dates. The function returns the new
' stack depth and record array in a ListDictionary.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop

Partial Public Class ReportEssNet



    Function SK_DoctorWiseRegCustDetail(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal Dispstack As Object, ByVal Disprecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal Letterformat As Integer = 0) As Object
        ' Any failing statement is skipped and execution continues.
        On Error Resume Next

        pmsConnectionString = constring
        Dim OcnRep As New OleDb.OleDbConnection

        Call pmsOpenConnection(OcnRep)

        Dim SendList As New Collections.Specialized.ListDictionary

        Dim dtFrom, dtTo As Date
        Dim dg As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim DlgResult As Boolean = False
        ' A True flag closes the connection and returns Nothing before any stack entry is made.
        Sk_CallDateDialog(DlgResult)
        If DlgResult = True Then
            OcnRep.Close()
            Exit Function
        End If


        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' The new row keeps the title tag, form, connection string, formatted dates and raw dates
        ' in columns 0 to 6.
        Dispstack += 1

        Disprecord(Dispstack, 0) = "Regular Customer Reff By|PMS|" & 5
        Disprecord(Dispstack, 1) = myform
        Disprecord(Dispstack, 2) = constring
        Disprecord(Dispstack, 3) = CStr(P_Dt1)
        Disprecord(Dispstack, 4) = CStr(P_Dt2)


        Disprecord(Dispstack, 5) = CStr(cdt1)
        Disprecord(Dispstack, 6) = CStr(cdt2)
        ar_DoctorWiseRegCustDetail(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtmain, LoginOperator, "", "", 0)
        SendList.Clear()
        ' The caller reads the depth under key "1" and the records under key "2".
        SendList.Add("1", Dispstack)
        SendList.Add("2", Disprecord)

        OcnRep.Close()
        SK_DoctorWiseRegCustDetail = SendList
    End Function

End Class
