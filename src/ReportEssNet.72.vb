Imports Microsoft.Office.Interop

Partial Public Class ReportEssNet

    Public Function SK_DoctorSaleTransferReport(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        On Error Resume Next
        pmsConnectionString = constring
        Dim returnVal As Object
        Dim Cn As New OleDb.OleDbConnection
        pmsOpenConnection(Cn)
        ' Hiding Panel2 and docking Panel1 to fill gives the grid the whole form.
        myform.SplitContainer1.Panel2.Visible = False
        myform.SplitContainer1.Panel1.Dock = DockStyle.Fill

        Dim oDg As New DataGrid
        ' The grid and label are cleared before the date dialog, so a cancelled run leaves them
        ' empty.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim RetDict As New Collections.Specialized.ListDictionary

        Dim dt1 As Date = Nothing ' MainDate1
        Dim dt2 As Date = Nothing ' MainDate2

        Dim MyCancel As Boolean = False
        Call Sk_CallDateDialog(MyCancel)
        ' Cancelling returns Nothing instead of a dictionary, and DispRecord is left unchanged.
        If MyCancel = True Then Cn.Close() : Return returnVal

        ' Report dates are taken from cdt1 and cdt2 and kept as yyyy/MM/dd strings, which the
        ' report routine turns back into dates with CDate.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        ' DispStack is passed by value, so the caller sees the new depth only through key "1" of
        ' the returned dictionary. DispRecord must already have a row at this index.
        DispStack = DispStack + 1
        ' Slot 0 joins a title, a module tag and a number with '|'. Slots 1 to 6 keep the form,
        ' the connection string and both forms of the dates for this depth.
        DispRecord(DispStack, 0) = "Special Report Reff By Summary|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ' dtMain is passed ByVal, so the table built inside replaces only the routine's own copy;
        ' the result reaches the screen through the grid's DataSource.
        Call ar_DoctorSaleTransferReport(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)
        ' Key "1" holds the new stack depth and key "2" holds the record array.
        RetDict.Clear()
        RetDict.Add("1", DispStack)
        RetDict.Add("2", DispRecord)

        Cn.Close()

        Return RetDict
    End Function

    Public Sub ar_DoctorSaleTransferReport(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim cmd As New OleDb.OleDbCommand
        Dim da As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim dR As DataRow = Nothing
        Dim strDoctorno As String = ""
        Dim sWhere As String = ""
        Dim sSql As String = ""
        Dim prevDoctor As String = ""
        Dim c As Integer
        Dim gTot(5) As Double

        JK_LoadCusparty("Select PNAME,SNO From Doctor ORDER BY PNAME", 0, "DOCTOR NAME, D NO", "3000,1000", "1,1", 1, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Doctor Wise Selection")
        ' Closing the picker through JK_Close ends the report before any query runs.
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Sub
        For i As Integer = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                ' Ticked rows (cell 0 True) add their cell 2 to a comma list; ticking doctors 4
                ' and 9 gives "4,9", and ticking none leaves "" so no doctor filter is applied.
                If strDoctorno = "" Then
                    strDoctorno = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    strDoctorno = strDoctorno & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If
            End If
        Next i
        SK_FrmCusparty.Close()

        myform.lblGSTR.text = "Reff By Summary From : " & Format(CDate(P_Dt1), "dd/MM/yy") & " To " & Format(CDate(P_Dt2), "dd/MM/yy")
        myform.text = "Reff By Summary"
        myform.show()
        JK_ShowProgressbar("Reff By Summary", "Preparing...", myform, 0, 0, "")
        ' A True result stops the report and closes the connection; the same check repeats for
        ' every fetched row.
        If JK_ReSetProgressbar("Reff By Summary", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub

        ' OleDb binds ? parameters by position, so each pass must add its values in its own
        ' placeholder order, and the second SELECT's values after the first's.
        For Each sTable As String In New String() {"Sale", "Transferout"}
            sWhere = ""
            If strDoctorno <> "" Then sWhere = "Doctor.Sno In (" & AddCodeListParameters(cmd, strDoctorno) & ") And "
            cmd.Parameters.AddWithValue("?", CDate(P_Dt1))
            cmd.Parameters.AddWithValue("?", CDate(P_Dt2))
            If sSql <> "" Then sSql = sSql & " UNION ALL "
            sSql = sSql & "SELECT Doctor.Pname As Doctor,'" & sTable & "' As Vtype,Count(" & sTable & ".Invno) As Bills,Sum(" & sTable & ".Gross) As Gross FROM " & sTable & " INNER JOIN Doctor ON " & sTable & ".Doctorno = Doctor.Sno Where " & sWhere & sTable & ".Invdate Between ? And ? Group By Doctor.Pname"
        Next
        ' Ordering the combined rows by the Doctor alias keeps each doctor's Sale and Transferout
        ' rows together, which the grouping loop below depends on.
        cmd.CommandText = sSql & " Order By Doctor"
        cmd.Connection = cn
        da.SelectCommand = cmd
        da.Fill(dt)

        dtMain = Nothing
        dtMain = New DataTable
        For Each colName As String In New String() {"REFF BY", "SALE BILLS", "SALE AMT", "TRANSFER BILLS", "TRANSFER AMT", "TOTAL BILLS", "TOTAL AMT"}
            dtMain.Columns.Add(New DataColumn(colName, GetType(String)))
        Next
        dtMain.Rows.Add(dtMain.NewRow)
        ' A new output row starts only when the doctor name changes; rows (A,Sale),
        ' (A,Transferout), (B,Sale) give two output rows.
        For i As Integer = 0 To dt.Rows.Count - 1
            If JK_ReSetProgressbar("Reff By Summary", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub
            If i = 0 OrElse dt.Rows(i)("Doctor").ToString <> prevDoctor Then
                dR = dtMain.NewRow
                dtMain.Rows.Add(dR)
                dR(0) = dt.Rows(i)("Doctor")
                prevDoctor = dt.Rows(i)("Doctor").ToString
            End If
            ' Sale rows fill columns 1 and 2, and Transferout rows fill columns 3 and 4; c picks
            ' the bill-count column and c + 1 the amount.
            c = IIf(dt.Rows(i)("Vtype") = "Sale", 1, 3)
            dR(c) = Val(dR(c).ToString) + Val(dt.Rows(i)("Bills").ToString)
            dR(c + 1) = Format(Val(dR(c + 1).ToString) + Val(dt.Rows(i)("Gross").ToString), "########0.00")
            ' Row totals are recomputed on every input row, so they are complete after the
            ' doctor's last one.
            dR(5) = Val(dR(1).ToString) + Val(dR(3).ToString)
            dR(6) = Format(Val(dR(2).ToString) + Val(dR(4).ToString), "########0.00")
            gTot(c) = gTot(c) + Val(dt.Rows(i)("Bills").ToString)
            gTot(c + 1) = gTot(c + 1) + Val(dt.Rows(i)("Gross").ToString)
        Next
        ' A blank spacer row precedes the grand total, which uses only gTot entries 1 to 4.
        dtMain.Rows.Add(dtMain.NewRow)
        dR = dtMain.NewRow
        dtMain.Rows.Add(dR)
        dR(0) = "G Total :"
        dR(1) = gTot(1)
        dR(2) = Format(gTot(2), "########0.00")
        dR(3) = gTot(3)
        dR(4) = Format(gTot(4), "########0.00")
        dR(5) = gTot(1) + gTot(3)
        dR(6) = Format(gTot(2) + gTot(4), "########0.00")

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 250
        For c = 1 To 6
            myform.dg.Columns(c).Width = 100
            myform.dg.Columns(c).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(c).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        ' The last table row is the grand total, so it is the one highlighted.
        myform.dg.Rows(dtMain.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Yellow
        JK_CloseProgressbar()
        da.Dispose()
        cn.Close()
    End Sub

End Class
