' Runs the "Regular Customer" report by asking for a date range, then party-wise or product-wise,
' then the parties and referrers or the products to include, and finally calling the matching
' report routine. Every dialog goes through JK_LoadCusparty, and each answer is read back from the
' shared SK_FrmCusparty form. The same open OleDb connection is used for all queries and is closed
' on every exit path. On success, one entry is pushed onto the caller's DispStack/DispRecord
' display stack and both are returned in a ListDictionary.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Collections.Specialized
Imports MainApplication.RMessageBox
Imports MainApplication.RInputBox
Imports QuareNex.JK_ReportDesigner
Imports MainApplication.JK_MySqlClient.JK_MysqlClient
Imports System.Linq
Imports QuareNex.JK_MySqlClient.JK_MysqlClient
Imports excel = Microsoft.Office.Interop.Excel
Partial Public Class ReportEssNet
#Region "Regular Customer"
    Function AS_regularcustomerreport_Main_160911(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Errors do not stop the routine; a failing statement is skipped and execution continues
        ' with the next one.
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As OleDb.OleDbConnection = New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim listMain As ListDictionary = New ListDictionary
        Dim DG As New DataGrid
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim x As Date = New Date
        Dim sdt As Date = New Date
        Dim sqlstr As String = String.Empty
        Dim cancel As Boolean = False
        Dim cap, sp, sq, sr, ss, st, su, sv As String
        Dim choice As Integer = 1
        ' Cancelling the date dialog ends the function before anything is pushed, so it returns
        ' Nothing.
        Sk_CallDateDialog(cancel)
        If cancel = True Then cn.Close() : Exit Function
        ' The filters below use cdt1 and cdt2; the cddt1/cddt2 parameters are only passed on to
        ' the report routines.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")
        Dim JK_BaseName As Object = myform
        ' Offers a two-row choice list, with party-wise first and product-wise second.
        sp = "|SL|PARTY WISE,PRODUCT WISE"
        cap = "Select Party Or Product Wise"
        st = "3600"
        ss = "1"
        sqlstr = "Please Select Either Party Wise Or Product Wise "
        JK_LoadCusparty(sp, 1, cap, st, ss, 2, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", sqlstr)
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Function
        ' The choice is read from the checkbox in cell 0 of the first row, so a ticked first row
        ' means party-wise (choice 1) and anything else means product-wise (choice 2).
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            choice = 1
        Else
            choice = 2
        End If
        If choice = 1 Then
            ' Access date literals go between # marks in month/day/year order, so a range of 5 to
            ' 20 March becomes #03/05/yyyy# to #03/20/yyyy#.
            sp = "SELECT DISTINCT party.pname, party.pcode FROM (RegularCust LEFT OUTER JOIN party ON RegularCust.Pcode = party.pcode) where regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & "# and #" & Format(cdt2, "MM/dd/yyyy") & "# order by party.pname"
            cap = "PARTY NAME,CODE"
            st = "200,200"
            ss = "1"
            sv = "SELECT DISTINCT Doctor.Pname, Doctor.sno FROM (RegularCust LEFT OUTER JOIN Doctor ON RegularCust.Doctorno = Doctor.sno) where regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & "# and #" & Format(cdt2, "MM/dd/yyyy") & "# order by doctor.pname"
            sr = "REFER BY,CODE"
            su = "200,200"
            sq = "1"
            sqlstr = "Party / Refer By Selection"

            ' Opens one form with two grids: parties in DataGridView1 and referrers from the sv
            ' query in DataGridView2.
            JK_LoadCusparty(sp, 0, cap, st, ss, 1, cn, 1, "", "", sv, 0, sr, su, sq, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", sqlstr)
            If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Function
            Dim party As String = AS_GetItemFromGridCustomeDelimetion_060311(SK_FrmCusparty.DataGridView1, 2, ",")
            Dim refby As String = AS_GetItemFromGridCustomeDelimetion_060311(SK_FrmCusparty.DataGridView2, 2, ",")
            ' Both lists must give a value, or the report ends without a result.
            If party = "" Then cn.Close() : Exit Function
            If refby = "" Then cn.Close() : Exit Function
            SK_FrmCusparty.Close()
            ' DispStack is passed by value, so the caller sees the new count only through the
            ' returned dictionary. The array is a reference, so the row written here is visible to
            ' the caller directly.
            DispStack += 1
            ' Slot 0 holds the title tagged with "|PMS|5". Slots 3-6 hold the formatted dates and
            ' the raw dates as strings.
            DispRecord(DispStack, 0) = "Regular Customer Report [ Party Wise ]" & "|PMS|" & 5
            DispRecord(DispStack, 1) = myform
            DispRecord(DispStack, 2) = constring
            DispRecord(DispStack, 3) = CStr(P_Dt1)
            DispRecord(DispStack, 4) = CStr(P_Dt2)
            DispRecord(DispStack, 5) = CStr(cdt1)
            DispRecord(DispStack, 6) = CStr(cdt2)
            AS_RegularCustomerReport_PartyWise_160911(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, refby, party, LoginOperator, "", "", 0)
        Else
            sp = "SELECT distinct product.pname, party.pname, product.groupname, product.unit,str(product.pack1) +'X'+ str(product.pack2) as packing, product.pno1 FROM ((product RIGHT JOIN RegularCustdetail ON product.pno1 = RegularCustdetail.Pno1) RIGHT JOIN RegularCust ON RegularCustdetail.Sno = RegularCust.Sno) LEFT JOIN party ON product.company = party.pcode where regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & "# and #" & Format(cdt2, "MM/dd/yyyy") & "# order by product.pname"
            cap = "PRODUCT NAME,COMPANY,GROUP,UNIT,PACKING,CODE"
            st = "200,200"
            ss = "1"
            sqlstr = "Product Wise Selection"
            JK_LoadCusparty(sp, 0, cap, st, ss, 1, cn, 1, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", sqlstr)
            If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Function
            ' Column 6 is the last column of the product query, which holds product.pno1.
            Dim product As String = AS_GetItemFromGridCustomeDelimetion_060311(SK_FrmCusparty.DataGridView1, 6, ",")
            If product = "" Then cn.Close() : Exit Function
            DispStack += 1
            DispRecord(DispStack, 0) = "Regular Customer Report [ Product Wise ]" & "|PMS|" & 5
            DispRecord(DispStack, 1) = myform
            DispRecord(DispStack, 2) = constring
            DispRecord(DispStack, 3) = CStr(P_Dt1)
            DispRecord(DispStack, 4) = CStr(P_Dt2)
            DispRecord(DispStack, 5) = CStr(cdt1)
            DispRecord(DispStack, 6) = CStr(cdt2)
            AS_RegularCustomerReport_ProductWise_160911(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, product, LoginOperator, "", "", 0)
        End If
        ' The dictionary returns key "1" as the new stack depth and key "2" as the record array.
        listMain.Clear()
        listMain.Add("1", DispStack)
        listMain.Add("2", DispRecord)
        cn.Close()
        Return listMain
    End Function
#End Region

End Class ' Partial Class
