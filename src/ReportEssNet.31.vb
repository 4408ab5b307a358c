' Builds the prescription register detail report: it clears the form's grid and label, gets a date
' range from Sk_CallDateDialog, pushes a display-stack entry, then hands off to
' ar_PrescriptionRegisterDetail. The caller gets back a dictionary holding the new stack position
' and the record array, or Nothing when the dialog sets the cancel flag.
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices

Imports System.IO.File
Imports System.Collections.Specialized


Imports System.Data



Partial Public Class ReportEssNet

#Region "Prescription Register Detail"

    Public Function RG_PrescriptionRegisterDetail_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object

        ' Any runtime error is skipped and execution goes on with the next line.
        On Error Resume Next

        pmsConnectionString = constring

        Dim pmsConnection As New OleDbConnection
        Call pmsOpenConnection(pmsConnection)
        Dim GP1 As New ListDictionary

        myform.dg.DATASOURCE = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        myform.lblGSTR.text = ""

        Dim wkTime1, wkTime2 As Date
        '-----self 20210717
        wkTime1 = Nothing
        wkTime2 = Nothing
        '--------------------

        Dim abx As Boolean = False

        Sk_CallDateDialog(abx)
        ' A True flag abandons the report, closing the connection first.
        If abx = True Then
            pmsConnection.Close()
            Return Nothing
        End If

        ' Dates come from cdt1 and cdt2, not the cddt parameters, formatted year/month/day.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed by value, so the incremented position reaches the caller only
        ' through the returned dictionary.
        DispStack += 1
        DispRecord(DispStack, 0) = "Special Report Prescription Register" & "|PMS|" & 5
        DispRecord(DispStack, 1) = myform

        DispRecord(DispStack, 2) = constring

        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)

        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_PrescriptionRegisterDetail(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator)

        GP1.Clear()
        GP1.Add("1", DispStack) '2. logical message
        GP1.Add("2", DispRecord) '4. dispose recoed() array

        pmsConnection.Close()

        Return GP1

    End Function
#End Region

End Class
