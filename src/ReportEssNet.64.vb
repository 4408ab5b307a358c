Imports System.Data.OleDb

Imports QuareNex.mdlCommon
Imports QuareNex.mdlConstants
Imports QuareNex.mdlMain


Imports QuareNex.frmPara

Imports QuareNex.clspreviewasrtf

Partial Public Class ReportEssNet

  
    Function ar_ShortListProdAllUptoDate(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        On Error Resume Next
        pmsConnectionString = constring
        Dim con As New OleDbConnection
        pmsOpenConnection(con)


        Dim al As New Collections.Specialized.ListDictionary
        Dim dg As New System.Windows.Forms.DataGrid
        myform.dg.datasource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim edt2 As Date
        edt2 = Nothing
        Dim sdt2 As Date
        sdt2 = Nothing
        Dim bycancel As Boolean = False


        ' Cancelling leaves the history stack untouched and the function returns Nothing.
        Call Sk_CallDateDialog(bycancel)
        If bycancel = True Then
            Exit Function
        End If

        P_Dt1 = Format$(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format$(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so this increment is visible to the caller only through the
        ' returned dictionary.
        DispStack = DispStack + 1
        ' Row layout is title, connection string, formatted start and end dates, then raw start
        ' and end dates, so the report can be rebuilt later.
        disprecord(DispStack, 0) = "Short List-Current|PMS|" & 5
        disprecord(DispStack, 1) = constring
        disprecord(DispStack, 2) = CStr(P_Dt1)
        disprecord(DispStack, 3) = CStr(P_Dt2)
        disprecord(DispStack, 4) = CStr(cdt1)
        disprecord(DispStack, 5) = CStr(cdt2)

        arShortListProdAllUptoDate(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, loginoperator, "", "", 0)

        ' Key "1" holds the new stack depth and key "2" holds the records.
        al.Clear()
        al.Add("1", DispStack)
        al.Add("2", disprecord)
        con.Close()
        Return al
    End Function

  
End Class
