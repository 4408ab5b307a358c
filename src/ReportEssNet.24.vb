' Builds the company-wise short list report. A date dialog and a company picker come first, and
' the chosen company codes are joined into one comma list. The request's parameters are then
' stored in the next display-stack row and passed to ar_ShortListProdCompany. The result is a
' ListDictionary holding the new stack index and the record array; the function returns Nothing if
' the user cancels or no companies are listed.
Imports System.Data.OleDb
Imports System.Collections.Specialized
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class ReportEssNet

    Function ar_ShortListProdCompany_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' On Error Resume Next
        pmsConnectionString = constring
        ar_ShortListProdCompany_Main = Nothing

        ' pmsConnectionString is set from constring just before this connection is handed to
        ' pmsOpenConnection, and cnmaster refers to the same connection object.
        Dim cnpms As New OleDbConnection
        pmsOpenConnection(cnpms)
        Dim cnmaster As OleDbConnection
        cnmaster = cnpms

        Dim FreezeCol As New ListDictionary
        Dim gstdgreport As New DataGrid
        ' The form's grid and label are cleared before any dialog, so a cancelled run still leaves
        ' them empty.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim cFDate As New Date
        Dim cTDate As New Date
        Dim stDate As String, enDate As String
        Dim rptname As String = String.Empty, rptHead As String = String.Empty, RptWid As String = String.Empty, RptAlign As String = String.Empty, rptTitle As String = String.Empty
        Dim companyType As Integer
        Dim companyrecords As Integer
        Dim cust_str As String

        Dim CancelF As Boolean = False
        Call Sk_CallDateDialog(CancelF)
        If CancelF = True Then
            cnpms.Close()
            Exit Function
        End If
        ' The range comes from cdt1 and cdt2, not from the cddt1 and cddt2 parameters, formatted
        ' as yyyy/MM/dd strings.
        stDate = Format(cdt1, "yyyy/MM/dd")
        enDate = Format(cdt2, "yyyy/MM/dd")
        P_Dt1 = stDate
        P_Dt2 = enDate
        rptname = "SELECT pname,pcode from party where accounttype=2 order by pname" : rptHead = "4000,1000" : RptWid = "COMPANY ,CODE"
        RptAlign = "1,1" : rptTitle = "Company Wise Selection"
        Call JK_LoadCusparty(rptname, 0, RptWid, rptHead, RptAlign, 1, cnpms, 0, "", "With Batch", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", rptTitle)
        ' Closing the picker or getting an empty list ends the run with no report, after the
        ' connection is closed.
        If SK_FrmCusparty.JK_Close = True Then
            cnpms.Close()
            Exit Function
        End If
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then
            cnpms.Close()
            Exit Function
        End If
        Dim totYes As Integer, selDetectYes As Integer
        totYes = 0
        selDetectYes = 0
        ' The check box state is stored as -1 or 0, the worker's cbox values.
        If SK_FrmCusparty.Check1.Checked = True Then totYes = -1 Else totYes = 0


        ' The code in cell 2 of each row whose tick in cell 0 is set is added to the list. For
        ' example, ticked rows A1 and B7 give "A1,B7".
        For i = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                If cust_str = "" Then
                    cust_str = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    cust_str = cust_str & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If
                selDetectYes = 1
            End If
        Next
        ' If nothing was ticked, every listed code is used, so an empty selection means all
        ' companies while selDetectYes stays 0.
        If selDetectYes = 0 Then
            For i = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                If cust_str = "" Then
                    cust_str = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    cust_str = cust_str & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If

            Next
        End If
        Call SK_FrmCusparty.Close()
        ' The stack index moves up by one before its row is filled, and slot 2 of that row is left
        ' unset.
        DispStack = DispStack + 1
        disprecord(DispStack, 0) = "Short List-Company Wise" & "|" & "PMS" & "|" & CStr(5)
        disprecord(DispStack, 1) = constring

        disprecord(DispStack, 3) = stDate
        disprecord(DispStack, 4) = enDate
        disprecord(DispStack, 5) = CStr(cdt1)
        disprecord(DispStack, 6) = CStr(cdt2)

        disprecord(DispStack, 7) = CStr(totYes)
        disprecord(DispStack, 8) = CStr(selDetectYes)
        disprecord(DispStack, 9) = cust_str
        ar_ShortListProdCompany(myform, constring, stDate, enDate, cdt1, cdt2, totYes, selDetectYes, cust_str, dtMain, loginoperator, "", "", 0)

        ' Callers read the stack index under key "1" and the record array under key "2".
        FreezeCol.Clear()
        FreezeCol.Add("1", DispStack)
        FreezeCol.Add("2", disprecord)
        cnpms.Close()
        Return FreezeCol
    End Function
End Class
