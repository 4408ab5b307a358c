' Collects the choices for a sale and purchase percentage report by party, company and doctor,
' then runs the report and records its inputs on a display stack. After a date dialog step, it
' builds Access-style queries for three groups in the date range: parties with sales or transfers
' out, companies with purchases or transfers in, and doctors on sales or transfers out. One
' selection form shows these lists through JK_LoadCusparty. The ticks in that form's four grids
' become an invoice type and three comma-separated code lists. These are stored in Disprecord and
' passed to ar_ContPERParty.
Imports System.Collections.Specialized
Imports System.Data.OleDb
Partial Public Class ReportEssNet
    ''' <summary>
    ''' Returns a ListDictionary with the new stack top under "1" and Disprecord under "2", or
    ''' Nothing on any early exit. Dispstack is passed by value, so the caller sees the new top only
    ''' through the returned dictionary, while Disprecord's row is written into the caller's own
    ''' array.
    ''' </summary>
    Function ar_ContPERParty_MAIN(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, cddt1 As Date, cddt2 As Date, Dispstack As Object, ByVal Disprecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal Letterformat As Integer = 0)
        ' A failing statement is skipped and the next one runs, so no error reaches the caller;
        ' code added here cannot rely on an exception being raised.
        On Error Resume Next
        pmsConnectionString = constring

        Dim P_Qry1, P_Qry2, P_Qry3, P_Qry4, P_Qry5, P_Qry6, P_Qry7, P_Qry8, P_Qry10, P_Qry11, P_Qry12, P_Qry13, ACaption, P_Qry9 As Object
        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)
        Dim mycurform As New ListDictionary
        Dim dg As New DataGrid
        ' The output grid and label are cleared first, so an early exit below leaves the form
        ' empty rather than showing the previous report.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim Invoicetype As Integer
        Dim sdt1, sdt2 As Date
        sdt1 = Nothing
        sdt2 = Nothing
        Dim CallDateDialog As Boolean = False
        ' A True flag ends the function before any query is built; the connection is closed on
        ' this and every later early exit.
        Sk_CallDateDialog(CallDateDialog)
        If CallDateDialog = True Then cn.Close() : Exit Function

        ' The dates are written as yyyy/MM/dd between # delimiters, the Jet/Access date literal
        ' form, taken from cdt1 and cdt2.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        P_Qry1 = "|SL|SALE, TRANSEROUT,PURCHASE,TRANSFERIN"
        ' The BLANK row with code 0 means the party grid always has at least one row; only
        ' accounttype 1 parties with a sale or transfer out in the range are listed.
        P_Qry2 = "SELECT 'BLANK' AS pname,0 AS pcode FROM party union SELECT DISTINCT party.pname,party.pcode FROM party RIGHT JOIN sale ON sale.pcode=party.pcode WHERE party.accounttype=1 AND SALE.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#  " & " UNION SELECT DISTINCT party.pname,party.pcode FROM party RIGHT JOIN TRANSFEROUT ON transferout.pcode=party.pcode WHERE party.accounttype=1 AND TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#  ORDER BY pname"
        ' Companies are accounttype 2 parties with a purchase or transfer in. There is no BLANK
        ' row here, so an empty result leaves the company grid empty.
        P_Qry3 = "SELECT DISTINCT party.pname,party.pcode FROM party RIGHT JOIN PURCHASE ON PURCHASE.pcode=party.pcode WHERE party.accounttype=2 AND PURCHASE.SDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#  " & " UNION SELECT DISTINCT party.pname,party.pcode FROM party RIGHT JOIN TRANSFERIN ON transferIN.pcode=party.pcode WHERE party.accounttype=2 AND TRANSFERIN.SDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#  ORDER BY party.pname"
        P_Qry4 = ""
        ' The filter is only on the invoice date, so a sale whose doctor number matches no Doctor
        ' row still gives a row with a null name and number.
        P_Qry4 = "SELECT 'BLANK' AS Pname,0 AS sno FROM Doctor UNION SELECT DISTINCT  Doctor.Pname,Doctor.sno FROM Doctor RIGHT JOIN SALE ON SALE.DOCTORNO=DOCTOR.SNO WHERE SALE.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# UNION SELECT DISTINCT Doctor.Pname,Doctor.sno  FROM Doctor RIGHT JOIN TRANSFEROUT ON TRANSFEROUT.DOCTORNO=DOCTOR.SNO WHERE TRANSFEROUT.INVDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "# ORDER BY PNAME"

        P_Qry5 = "SELECT INVOICE TYPE"
        P_Qry6 = "SELECT PARTY NAME, PCODE"
        P_Qry7 = "SELECT COMPANY NAME, PCODE"
        P_Qry8 = "SELECT DOCTOR NAME, NO"
        P_Qry10 = "1"
        P_Qry11 = "1,1"
        P_Qry12 = "3000"
        P_Qry13 = "5000,1000"
        ACaption = "Select Invoice Type Party / Company / Doctor"
        ' The form's grids are read afterwards. DataGridView1 holds invoice types, 2 parties, 3
        ' companies and 4 doctors; column 0 is the tick and column 2 the code.
        JK_LoadCusparty(P_Qry1, 1, P_Qry5, P_Qry12, P_Qry10, 1, cn, 0, "", "", P_Qry2, 0, P_Qry6, P_Qry13, P_Qry11, 1, cn, P_Qry3, 0, P_Qry7, P_Qry13, P_Qry11, 1, cn, P_Qry4, 0, P_Qry8, P_Qry13, P_Qry11, 1, cn, "", 0, 0, 0, 0, 0, 0, 0, "", ACaption)
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then cn.Close() : Exit Function
        ' Rows 0 and 1 of the invoice grid map to a type. Only row 0 ticked gives 1 and only row 1
        ' ticked gives 2. Both ticked or neither ticked gives 3.
        If SK_FrmCusparty.DataGridView1.Rows.Item(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows.Item(1).Cells(0).Value = True Then
                Invoicetype = 3
            Else
                Invoicetype = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows.Item(1).Cells(0).Value = True Then
                Invoicetype = 2
            Else
                Invoicetype = 3
            End If
        End If
        Dim PCode, DoctorNo, CompCode As String
        PCode = ""
        Dim PCnt As Integer = 0

        'party-------------------------------------
        PCnt = 0
        ' A party grid with only the BLANK row (code 0) ends the function. The party loops pass
        ' over the BLANK row wherever it sorts, so it never contributes a code.
        If SK_FrmCusparty.DataGridView2.Rows.Count = 1 Then cn.Close() : Exit Function
        ' Ticked codes are joined with commas in grid order; ticking parties with codes 12 and 40
        ' gives "12,40".
        For K2 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value = 0 Then Continue For
            If SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(0).Value = True Then
                If PCode = "" Then
                    PCode = SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value
                Else
                    PCode = PCode & "," & SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value
                End If
                ' P_Qry9 counts every code added to any of the three lists, while PCnt counts only
                ' ticked rows in the current group.
                P_Qry9 = P_Qry9 + 1
                PCnt = PCnt + 1
            End If
        Next
        ' When no party is ticked, every row but the BLANK one is taken, so an empty selection
        ' means all parties.
        If PCnt = 0 Then
            For K2 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value = 0 Then Continue For
                If PCode = "" Then
                    PCode = SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value
                Else
                    PCode = PCode & "," & SK_FrmCusparty.DataGridView2.Rows.Item(K2).Cells(2).Value
                End If
                P_Qry9 = P_Qry9 + 1
            Next
        End If
        'COMPANY-----------------------------------
        PCnt = 0
        CompCode = ""
        ' With no BLANK row, zero rows means no company had purchases or transfers in the range,
        ' and the function ends.
        If SK_FrmCusparty.DataGridView3.RowCount = 0 Then cn.Close() : Exit Function
        For K2 = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows.Item(K2).Cells(0).Value = True Then
                If CompCode = "" Then
                    CompCode = SK_FrmCusparty.DataGridView3.Rows.Item(K2).Cells(2).Value
                Else
                    CompCode = CompCode & "," & SK_FrmCusparty.DataGridView3.Rows.Item(K2).Cells(2).Value
                End If
                P_Qry9 = P_Qry9 + 1
                PCnt = PCnt + 1
            End If
        Next
        ' When no company is ticked, every company row is taken, so an empty selection means all
        ' companies.
        If PCnt = 0 Then
            For K2 = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
                If CompCode = "" Then
                    CompCode = SK_FrmCusparty.DataGridView3.Rows.Item(K2).Cells(2).Value
                Else
                    CompCode = CompCode & "," & SK_FrmCusparty.DataGridView3.Rows.Item(K2).Cells(2).Value
                End If
                P_Qry9 = P_Qry9 + 1
            Next
        End If
        'DOCTOR-----------------------------
        PCnt = 0
        DoctorNo = ""
        ' There is no early exit for doctors. The doctor loops pass over only the row without a
        ' code (sales whose doctor is not in Doctor), which can't go into the IN list; the BLANK
        ' row's code 0 takes in the sales with doctor number 0.
        For K2 = 0 To SK_FrmCusparty.DataGridView4.Rows.Count - 1
            If IsDBNull(SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value) Then Continue For
            If SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(0).Value = True Then
                If DoctorNo = "" Then
                    DoctorNo = SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value
                Else
                    DoctorNo = DoctorNo & "," & SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value
                End If
                P_Qry9 = P_Qry9 + 1
                PCnt = PCnt + 1
            End If
        Next
        If PCnt = 0 Then
            For K2 = 0 To SK_FrmCusparty.DataGridView4.Rows.Count - 1
                If IsDBNull(SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value) Then Continue For
                If DoctorNo = "" Then
                    ' Here the code is converted with ToString, while the ticked loop above
                    ' concatenates the cell value directly.
                    DoctorNo = SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value.ToString
                Else
                    DoctorNo = DoctorNo & "," & SK_FrmCusparty.DataGridView4.Rows.Item(K2).Cells(2).Value.ToString
                End If
                P_Qry9 = P_Qry9 + 1
            Next
        End If
        ' This pushes a new entry on the display stack. Columns 0 to 10 hold a title tag, the
        ' form, the connection string, four dates, the invoice type and the party, company and
        ' doctor code lists.
        Dispstack = Dispstack + 1
        Disprecord(Dispstack, 0) = "Other Report-Sale Purchase Percentage|PMS|" & 5
        Disprecord(Dispstack, 1) = myform
        Disprecord(Dispstack, 2) = constring
        Disprecord(Dispstack, 3) = CStr(P_Dt1)
        Disprecord(Dispstack, 4) = CStr(P_Dt2)
        Disprecord(Dispstack, 5) = CStr(cdt1)
        Disprecord(Dispstack, 6) = CStr(cdt2)
        Disprecord(Dispstack, 7) = CStr(Invoicetype)
        Disprecord(Dispstack, 8) = PCode
        Disprecord(Dispstack, 9) = CompCode
        Disprecord(Dispstack, 10) = DoctorNo
        ' The report runs with exactly the values just stored in the stack row, together with
        ' dtMain, which is not set in this function.
        ar_ContPERParty(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, Invoicetype, PCode, CompCode, DoctorNo, dtMain, LoginOperator, "", "", 0)
        mycurform.Clear()
        ' The dictionary is built only after the report call, so the caller gets the stack back
        ' once the report has run.
        mycurform.Add("1", Dispstack)
        mycurform.Add("2", Disprecord)
        cn.Close()
        Return mycurform
    End Function
End Class
