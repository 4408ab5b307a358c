' Builds the short-list report for a date range and records the run in a display stack. It clears
' the form's grid and label, shows the date dialog, formats cdt1 and cdt2 into P_Dt1 and P_Dt2,
' and passes them to arShortListProdAllUptoDate.
Imports QuareNex.JK_ModCommonForAll
Imports QuareNex.mdlCommon
Imports Microsoft.Office.Interop

Partial Public Class ReportEssNet

    Public Function ar_ShortListProdAllUptoDate_G150221(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Under On Error Resume Next, a failing step is skipped and the next line runs.
        On Error Resume Next
        pmsConnectionString = constring
        Dim prg As Object = Nothing
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)

        Dim DicCollections As New Collections.Specialized.ListDictionary
        Dim dg As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim DtFrom As Date = Nothing, DtTo As Date = Nothing, ChangeFlag As Boolean = False

        Dim Flg As Boolean = False

        Call Sk_CallDateDialog(Flg)
        ' A true Flg after the dialog returns Nothing, and no stack entry is written.
        If Flg = True Then cn.Close() : Return prg

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed by value, so its increment stays local (for example, 3 becomes 4),
        ' but rows written into the disprecord array reach the caller.
        DispStack += 1 : disprecord(DispStack, 0) = "Short List-Current|PMS|" & CStr(5) : disprecord(DispStack, 1) = constring : disprecord(DispStack, 2) = CStr(P_Dt1) : disprecord(DispStack, 3) = CStr(P_Dt2) : disprecord(DispStack, 4) = CStr(cdt1) : disprecord(DispStack, 5) = CStr(cdt2)
        arShortListProdAllUptoDate(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cdt1, cdt2, dtMain, loginoperator, "", "", 0)

        With DicCollections
            .Clear()
            .Add("1", DispStack)
            .Add("2", disprecord)
        End With

        cn.Close()

        ' The caller gets the new stack counter under key "1" and the array under key "2".
        Return DicCollections

    End Function


End Class
