' Clears the form's grid and GSTR label, calls Sk_CallDateDialog, pushes an entry for this report
' onto a caller-supplied display stack, and passes formatted dates to
' ar_DoctorSalePartyBillWise_200320. The new stack depth and record array go back in a
' ListDictionary under keys "1" and "2".
Imports QuareNex.mdlCommon
Imports QuareNex.JK_ModCommonForAll

Partial Public Class ReportEssNet

    Function SK_DoctorSalePartyBillWise_MAIN(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, cddt1 As Date, cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional RptMenuPath As String = "", Optional RptLegend As String = "")
        ' Any runtime error below is skipped and execution continues with the next statement, so a
        ' failure part-way still reaches the return.
        On Error Resume Next
        pmsConnectionString = constring
        Dim cnn As New System.Data.OleDb.OleDbConnection
        pmsOpenConnection(cnn)
        Dim RetData As New System.Collections.Specialized.ListDictionary
        Dim tmDg As New Windows.Forms.DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim CustName As String
        '------------------------------
        Dim dt1 As Date
        Dim dt2 As Date

        Dim OnlyStock As Boolean = False

        ' OnlyStock is passed by reference; if it comes back True, the function returns Nothing
        ' before anything is pushed.
        Sk_CallDateDialog(OnlyStock)
        '-------------------------
        If OnlyStock = True Then
            cnn.Close()
            Return Nothing
        End If
        '-------------------------------------------------
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        '-------------------------
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Reff By Report-Bill Wise" & "|" & "PMS" & "|" & CStr(5)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_DoctorSalePartyBillWise_200320(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, LoginOperator, "", "", 0)

        RetData.Clear()
        RetData.Add("1", DispStack)
        RetData.Add("2", DispRecord)
        cnn.Close()
        Return RetData
    End Function

End Class
