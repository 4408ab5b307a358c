' Builds a party-wise referral report for the firm. It first takes a date range from a date
' dialog, then a selection dialog with invoice-type checkboxes and a party list. It turns those
' choices into a report mode and comma-separated party code lists. It records the run's parameters
' in a display stack, then passes everything to aRefByReportCompany, which fills dtMain and the
' form's grid.
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports QuareNex.JK_ModCommonForAll
Imports QuareNex.mdlCommon

Partial Public Class ReportEssNet

    Public Function ar_RefByReportCompanyWise(ByVal myform As Object, ByVal constring As String, _
                                 ByVal UseReportDateUniv As Object, _
                                 ByVal cddt1 As Date, ByVal cddt2 As Date, _
                                 ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String,
                           Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object


        ' A failing statement is skipped and the next one runs, so the function carries on after
        ' an error instead of stopping.
        On Error Resume Next

        Dim uprice
        Dim ugid
        Dim s

        Dim SqlGrid1 As String = String.Empty
        Dim SqlGrid2 As String = String.Empty
        Dim VEnable1 As String = String.Empty
        Dim Vwidth1 As String = String.Empty
        Dim VEnable2 As String = String.Empty
        Dim Vwidth2 As String = String.Empty
        Dim sqlcmd As String = String.Empty
        Dim VDToption As String = String.Empty
        Dim VDTEnable As String = String.Empty
        Dim VDTwidth As String = String.Empty
        Dim FrmTitle As String = String.Empty


        ' Shared helpers such as pmsOpenConnection read this module-level string, so it must be
        ' set before the connection opens.
        pmsConnectionString = constring

        Dim dbconn As New System.Data.OleDb.OleDbConnection
        pmsOpenConnection(dbconn)


        Dim tb As New Collections.Specialized.ListDictionary
        Dim dg As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        Dim reporton As Integer
        Dim firstdate As DateTime = Nothing
        Dim seconddate As DateTime = Nothing
        Dim tDateNonUniv As Boolean = False
        Dim VPGRPCD As String = String.Empty

        ' The dialog sets tDateNonUniv to True when no range is accepted; the open connection is
        ' closed before leaving.
        Call Sk_CallDateDialog(tDateNonUniv)
        If tDateNonUniv = True Then dbconn.Close() : Exit Function

        ' The formatted dates come from cdt1 and cdt2, not from the cddt1 and cddt2 parameters.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        dtMain = New DataTable
        dtMain.TableName = "SaleTable"

        ' The two option labels after the header become the first grid's rows, and the party query
        ' fills the second grid.
        SqlGrid1 = "|SL|Distribution, Transferout"
        SqlGrid2 = "SELECT INVOICE TYPE "
        VEnable1 = "1"
        Vwidth1 = "3000"
        sqlcmd = "select party.pname,party.pcode from party where accounttype = 2 and supplier = false order by pname "
        VDToption = "SELECT PARTY TYPE"
        VDTEnable = "1"
        VDTwidth = "3000"
        FrmTitle = "Invoice Type Party Wise Selection"

        Call JK_LoadCusparty(SqlGrid1, 1, SqlGrid2, Vwidth1, VEnable1, 1, dbconn, 0, "", "",
                             sqlcmd, 0, VDToption, VDTwidth, VDTEnable, 1, dbconn, "", 0, "",
                             "", "", 0, Nothing, "", 0, "", "",
                             "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", FrmTitle)

        ' The function ends without a report if the dialog was dismissed or the first grid has no
        ' rows.
        If SK_FrmCusparty.JK_Close = True Then dbconn.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then dbconn.Close() : Exit Function
        ' Row 0 is Distribution and row 1 is Transferout: only Distribution gives 1, only
        ' Transferout gives 2, and both or neither gives 3.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                reporton = 3
            Else
                reporton = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                reporton = 2
            Else
                reporton = 3
            End If
        End If

        ' uprice becomes 5 as soon as any party is ticked; it stays 0 when none are, which means
        ' all parties.
        uprice = 0
        For i As Integer = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then uprice = 5 : Exit For
        Next
        ' With uprice 0 every row is taken, otherwise only ticked ones; ticking parties with codes
        ' A and B gives ugid "A,B".
        For Jvi As Integer = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
            If uprice = 0 Or SK_FrmCusparty.DataGridView2.Rows(Jvi).Cells(0).Value = True Then
                If ugid = "" Then
                    VPGRPCD = "" & SK_FrmCusparty.DataGridView2.Rows(Jvi).Cells(1).Value & ""
                    ugid = "" & SK_FrmCusparty.DataGridView2.Rows(Jvi).Cells(2).Value & ""
                Else
                    VPGRPCD = VPGRPCD & "," & SK_FrmCusparty.DataGridView2.Rows(Jvi).Cells(1).Value & ""
                    ugid = ugid & "," & SK_FrmCusparty.DataGridView2.Rows(Jvi).Cells(2).Value & ""
                End If
            End If
        Next Jvi

        SK_FrmCusparty.Close()
        ' DispStack is passed ByVal, so the increased value reaches the caller only through the
        ' returned dictionary.
        DispStack = DispStack + 1

        ' The row at the new stack position keeps the title, form, connection, dates and choices
        ' used for this run.
        DispRecord(DispStack, 0) = "Reff By Report-Party Wise" + "|PMS|" + CStr(5)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(s)
        DispRecord(DispStack, 7) = CStr(reporton)
        DispRecord(DispStack, 8) = CStr(uprice)
        DispRecord(DispStack, 9) = CStr(ugid)

        ' cddt1 and cddt2 are passed as received, alongside the P_Dt1 and P_Dt2 strings built from
        ' cdt1 and cdt2.
        Call aRefByReportCompany(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, reporton, uprice, ugid, dtMain, LoginOperator, "", "", 0, VPGRPCD)

        tb.Clear()
        ' Chr(49) and Chr(50) are the keys "1" and "2", which hold the updated stack index and the
        ' record array.
        tb.Add(Chr(49), DispStack)
        tb.Add(Chr(50), DispRecord)
        dbconn.Close()
        Return tb
    End Function

End Class
