Imports QuareNex.clsGarlaToCore
Imports System.Data.OleDb
Imports QuareNex.clsEss

Partial Public Class ReportEssNet

    'Document  List Of Schemes  WiUi
    Public Function SchemeList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' A failing step is skipped, and the dictionary is still returned.
        On Error Resume Next

        Dim mycnn As New System.Data.OleDb.OleDbConnection
        mycnn.ConnectionString = constring
        mycnn.Open()


        Dim LD As New Collections.Specialized.ListDictionary
        Dim DG As New System.Windows.Forms.DataGrid

        ' Clear the grid before the fill, so no rows from an earlier report remain.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        ' Advance first, so this report's entry goes into the next row of DispRecord.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "List Of Scheme" & "|" & "PMS|" & 3
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(cdt1)
        DispRecord(DispStack, 4) = CStr(cdt2)

        SchemeListSub(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        LD.Clear()
        ' DispStack is passed ByVal, so the caller sees the new depth only through key "1"; key
        ' "2" carries the record array.
        LD.Add("1", DispStack)
        LD.Add("2", DispRecord)

        mycnn.Close()
        SchemeList = LD
    End Function
End Class
