' Two report helpers. The first joins one column's cell texts from a DataGridView using a
' caller-chosen delimiter. The second asks for a date range, records the report's parameters in a
' caller-supplied navigation stack, fills the form with the purchase order daily wanting report,
' and returns the updated stack. Both run under On Error Resume Next, so a failing step is skipped
' silently rather than stopping the call.
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Collections.Specialized
Imports System.Drawing.Font
Imports System.Data.Odbc
Imports Excel = Microsoft.Office.Interop.Excel
Partial Public Class ReportEssNet
    Public Function AS_GetItemFromGridCustomeDelimetion_060311(ByVal GridName As System.Windows.Forms.DataGridView, ByVal Col As Integer, ByVal Delimeter As String) As String
        On Error Resume Next
        Dim DispCount As Integer
        Dim DispValue As String
        Dim k As Integer
        Dim RamChecked As Boolean
        RamChecked = False
        DispValue = ""
        ' Column 0 is treated as a checkbox, and the scan stops at the first checked row.
        For DispCount = 0 To GridName.Rows.Count - 1
            If GridName.Rows(DispCount).Cells(0).Value = True Then
                RamChecked = True
                Exit For
            End If
        Next
        ' With no row checked, every row is joined. For rows A, B and C with delimiter ",", the
        ' result is "A,B,C". An empty grid gives "".
        If RamChecked = False Then
            For k = 0 To GridName.Rows.Count - 1
                If DispValue = "" Then
                    DispValue = Trim(GridName.Rows(k).Cells(Col).Value.ToString)
                Else
                    DispValue = DispValue & Delimeter & Trim(GridName.Rows(k).Cells(Col).Value.ToString)
                End If
            Next k
            GoTo ValueReturn
        End If
        ' When some rows are checked, only those are joined. If only B is checked, the result is
        ' "B".
        For k = 0 To GridName.Rows.Count - 1
            If GridName.Rows(k).Cells(0).Value = True Then
                If DispValue = "" Then
                    DispValue = Trim(GridName.Rows(k).Cells(Col).Value.ToString)
                Else
                    DispValue = DispValue & Delimeter & Trim(GridName.Rows(k).Cells(Col).Value.ToString)
                End If
            End If
        Next k
ValueReturn:
        AS_GetItemFromGridCustomeDelimetion_060311 = DispValue
    End Function
    Public Function Sk_PurOrderReport_130609(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As DateTime, ByVal cddt2 As DateTime, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next
        pmsConnectionString = constring
        Dim LUPListv4 As New ListDictionary
        Dim DG1 As New DataGrid
        Dim cn As New OleDbConnection
        Dim Dtf As DateTime
        Dim DTT As DateTime
        pmsOpenConnection(cn)
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Cancel As Boolean = False
        Sk_CallDateDialog(Cancel)
        ' On cancel the function returns Nothing and pushes nothing onto the stack.
        If Cancel = True Then
            Sk_PurOrderReport_130609 = Nothing
            cn.Close()
            Exit Function
        End If
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        ' DispStack is passed ByVal, so the new depth reaches the caller only through key "1" of
        ' the result. DispRecord's elements are written into the caller's own array.
        DispStack = DispStack + 1
        ' Slot 0 holds a pipe-joined title, module and number. Slots 1–6 hold the form, the
        ' connection string, the yyyy/MM/dd dates and the raw dates.
        DispRecord(DispStack, 0) = "Purchase Order Daily Wanting" & "|" & "PMS" & "|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ar_PurOrderDailyWanting_020620_G21022022(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cddt1, cddt2, dtMain, LoginOperator, "", "", 0)
        LUPListv4.Clear()
        LUPListv4.Add("1", DispStack)
        LUPListv4.Add("2", DispRecord)
        cn.Close()
        Sk_PurOrderReport_130609 = LUPListv4
    End Function


End Class
