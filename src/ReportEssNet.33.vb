' Runs the product prescription register report: it stores the connection string globally, opens a
' connection, clears the form's grid and label, and asks for a date range. It then logs the run,
' pushes the report's arguments onto the caller's display stack and builds the report, returning
' the stack depth and array in a ListDictionary.
Imports System.Data.OleDb
Imports System.Windows.Forms.Application
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports XlBorderWeight = Microsoft.Office.Interop.Excel.XlBorderWeight
Imports Interaction = Microsoft.VisualBasic.Interaction
Imports QuareNex.mdlCommon
Partial Public Class ReportEssNet

#Region "Public Declarations"


#End Region


    Function ar_ProductPrescriptionRegister_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' Any failing statement is skipped, so the function still reaches its return.
        On Error Resume Next
        pmsConnectionString = constring

        Dim DBCon As New OleDbConnection
        pmsOpenConnection(DBCon)

        Dim DispRecordStack As New ListDictionary
        Dim DataGrid1 As New DataGrid
        myform.dg.Rows.clear
        myform.dg.Columns.clear
        myform.lblGSTR.text = ""
        Dim dt1 As Date
        Dim dt2 As Date
        Dim dialogcancel As Boolean = False
        Sk_CallDateDialog(dialogcancel)
        ' On cancel the push and report are skipped, and the stack goes back unchanged.
        If dialogcancel = True Then GoTo ExitRoutine
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        Call UpdateDispDbTable(constring, LoginOperator, "Product Verification", P_Dt1, P_Dt2, DispStack)

        ' Example: if DispStack arrives as 3, row 4 gets the seven values and 4 is returned under
        ' key "1".
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Shedual H1 Register" & "|" & "PMS" & "|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = P_Dt1
        DispRecord(DispStack, 4) = P_Dt2
        DispRecord(DispStack, 5) = cdt1
        DispRecord(DispStack, 6) = cdt2
        ar_ProductPrescriptionRegister(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator)
ExitRoutine:

        DispRecordStack.Clear()
        DispRecordStack.Add("1", DispStack)
        DispRecordStack.Add("2", DispRecord)

        DBCon.Close()

        Return DispRecordStack

    End Function
End Class
