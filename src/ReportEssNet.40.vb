Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports AxMSHierarchicalFlexGridLib
Imports Microsoft.Office.Interop
Partial Public Class ReportEssNet
    'Completed
    '180320  Clones 100210 for VelviRia Net Version
    ''' <summary>
    ''' Returns a ListDictionary where key "1" holds the incremented stack depth and key "2" holds
    ''' the record array.
    ''' </summary>
    Public Function Sk_ProdCompositionDetail_100210(ByVal myform As Object, ByVal constring As String, _
 ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, _
 ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String _
, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")

        ' Any failing step is skipped and execution continues, so the dictionary is still returned
        ' and the connection still closed.
        On Error Resume Next
        pmsConnectionString = constring
        Dim EsmReturn As Object = Nothing
        Dim EsmCnn As New OleDb.OleDbConnection

        pmsOpenConnection(EsmCnn)

        Dim outDict As New Collections.Specialized.ListDictionary
        Dim dg As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Dt1 As Date = Nothing, Dt2 As Date = Nothing

        Dim skipListing As Boolean = False
        If skipListing Then Return EsmReturn

        JK_ModCommonForAll.P_Dt1 = Format(JK_ModCommonForAll.cdt1, "yyyy/MM/dd")
        JK_ModCommonForAll.P_Dt2 = Format(JK_ModCommonForAll.cdt2, "yyyy/MM/dd")

        ' DispStack is passed ByVal, so the caller sees the new depth only through key "1" of the
        ' result.
        DispStack = DispStack + 1
        ' Columns 1 to 6 store the form, connection string and dates, so this entry can be rerun
        ' from the stack.
        DispRecord(DispStack, 0) = "Listing Product Detail|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ar_ProdCompositionDetail_180320(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0) '180320

        outDict.Clear()
        outDict.Add("1", DispStack)
        outDict.Add("2", DispRecord)
        EsmCnn.Close()
        Return outDict
    End Function

End Class
