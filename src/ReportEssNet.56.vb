' Runs the non-moving supplier report: it clears the form's grid, asks for a date range, pushes an
' entry onto the caller's display stack, then hands the work to ar_NonMovingPartySupp. The new
' stack depth and the record array are handed back together in a ListDictionary.
Imports System.Collections.Specialized
Imports System.Data.OleDb
Imports Excel = Microsoft.Office.Interop.Excel
Imports pl = QuareNex.ReportEssNet
Partial Public Class ReportEssNet

#Region "Non Moving Party-Suplier"

    Public Function Sk_NonMovingPartySupp_100210(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object,
                                                ByVal cddt1 As Date, ByVal cddt2 As Date,
                                                ByVal DispStack As Object, ByVal DispRecord As Object(,),
                                                ByVal LoginOperator As String,
                                                Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Because errors resume, a failure in any step below skips only that statement and the
        ' function keeps going.
        On Error Resume Next
        pmsConnectionString = constring

        Dim pmsCon As OleDbConnection = New OleDbConnection()

        pmsOpenConnection(pmsCon)

        Dim paraDispRecord As ListDictionary = New ListDictionary()
        Dim dgObj As DataGrid = New DataGrid()

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        myform.lblGSTR.text = ""

        Dim dt1 As Date = Nothing
        Dim dt2 As Date = Nothing

        Dim retbln As Boolean = False
        ' When the dialog sets retbln, the connection is closed and the function returns Nothing.
        Call Sk_CallDateDialog(retbln)
        If retbln = True Then
            pmsCon.Close()
            Exit Function
        End If

        P_Dt1 = Format(cdt1, "yyyy/MM/dd")        'PARA CHECK ASON DATE 
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so the raised depth reaches the caller only through the
        ' returned dictionary.
        DispStack += 1
        ' Column 0 packs the title, "PMS" and 5 into one pipe-separated string.
        DispRecord(DispStack, 0) = "Non Moving Party-Suplier" & "|" & "PMS" & "|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        Call ar_NonMovingPartySupp(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator)
        paraDispRecord.Clear()

        ' Key "1" holds the new depth and key "2" the record array.
        paraDispRecord.Add("1", DispStack)
        paraDispRecord.Add("2", DispRecord)

        pmsCon.Close()

        Return paraDispRecord

    End Function

#End Region

End Class
