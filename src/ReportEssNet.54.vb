' Holds two report helpers that set mdlCommon.pmsConnectionString from the passed string before
' opening their own OleDb connection. One looks up a text column for the first row whose numeric
' code matches a value. The other runs a date-bounded doctor sales commission report for group or
' company and records it on the caller's display stack. Both run under On Error Resume Next, so a
' failing statement is skipped rather than raised.
Partial Public Class ReportEssNet

#Region "Report Module Declaration"

#End Region

#Region "Report Module "


    Public Function SKP_IntCodeString(ByVal P_Strfield As String, ByVal P_Intfield As String, ByVal P_Intvalue As String, ByVal P_Tblname As String, ByVal constring As String)
        '''' According to Int Value show String Value
        On Error Resume Next
        mdlCommon.pmsConnectionString = constring
        SKP_IntCodeString = Nothing
        Dim CON1 As New OleDb.OleDbConnection
        pmsOpenConnection(CON1)
        Dim DT1 As New DataTable
        Dim DA1 As New OleDb.OleDbDataAdapter
        Dim SqlString As String
        Dim RowsCount As Integer


        ' Val turns the code column into a number before comparing, so a text-stored code is
        ' compared by value. Table and column names are joined into the SQL text, and only the
        ' looked-up value goes through the positional parameter.
        SqlString = "Select " & P_Strfield & "  from " & P_Tblname & " Where Val( " & P_Intfield & " ) = ? "

        DA1.SelectCommand = New OleDb.OleDbCommand(SqlString, CON1)
        ' A Nothing value is sent as an empty string.
        DA1.SelectCommand.Parameters.AddWithValue("?", If(P_Intvalue, ""))
        DA1.Fill(DT1)

        RowsCount = DT1.Rows.Count

        If RowsCount > 0 Then
            ' Only the first column of the first row is returned; with no match the result stays
            ' Nothing.
            SKP_IntCodeString = DT1.Rows(0).Item(0)
        End If

        CON1.Close()

    End Function

#Region "SKP Doctorwise Sales Commission Universal"

#Region "SK Doctor Sales Commission Group (Company"
    Function SK_DoctorSalesCommissionGrpComp(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object,
                                             ByVal cddt1 As Date, ByVal cddt2 As Date,
                                             ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next
        mdlCommon.pmsConnectionString = constring
        SK_DoctorSalesCommissionGrpComp = Nothing
        Dim CON1 As New OleDb.OleDbConnection
        pmsOpenConnection(CON1)
        Dim RECORDINPUT As New Collections.Specialized.ListDictionary
        Dim TLGRID1 As New Windows.Forms.DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""


        Dim dtC1 As Date = Nothing
        Dim dtC2 As Date = Nothing

        Dim cancel As Boolean = False
        Sk_CallDateDialog(cancel)

        ' Cancelling jumps to EventExitSub, which closes the connection and returns Nothing, so no
        ' record is pushed.
        If cancel Then GoTo EventExitSub
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")




        ' DispStack is passed ByVal, so the raised index reaches the caller only through key "1"
        ' of the returned dictionary. Writes into DispRecord's elements are seen by the caller
        ' because arrays are reference types.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "Refby Commission(Group/Company)" & "|" & "PMS" & "|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)

        ar_DoctorSalesCommissionGComp(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, LoginOperator, "", "", 0)


        RECORDINPUT.Clear()
        RECORDINPUT.Add("1", DispStack)
        RECORDINPUT.Add("2", DispRecord)


        CON1.Close()

        ' Returning here keeps the success path from running on into the cancel exit below.
        Return RECORDINPUT
EventExitSub:
        CON1.Close()
        Return Nothing

    End Function


#End Region

#End Region


#End Region

End Class
