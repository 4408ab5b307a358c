' Builds regular-customer reports for a caller-supplied form that exposes a dg grid and an lblGSTR
' label. ListofRegularCustomer reads RegularCust rows in a date range through OleDb, copies them
' into a six-column DataTable and binds that table to the grid. MonthlyRegCustMissing_Main first
' runs a date dialog and an invoice-type picker. It then records the report in the caller's
' dispRecord array, hands off to MonthlyRegCustMissing and returns the stack position and array in
' a ListDictionary. Both routines run under On Error Resume Next, so a failing statement is
' skipped and execution carries on.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility ' Add Ref Task.ToolBar 
Imports Microsoft.Office.Interop
'-------16/03/2010
Imports System.Drawing
Imports System.Drawing.Printing
Imports QuareNex.mdlGlobalConstants
Imports QuareNex.mdlGlobalVariables

Partial Public Class ReportEssNet


#Region "ALL Pending List"


    '-------------------18/11/2009

#End Region

#Region "Regular CUstomer "
    ''' <summary>
    ''' P_Dt1 and P_Dt2 are spliced between # marks in the SQL, so they must already be date text
    ''' such as "2010/03/05". PD picks the query shape, and dtMain is replaced by a new table inside
    ''' the routine.
    ''' </summary>
    Public Sub ListofRegularCustomer(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal PD As Boolean, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        ' ------cddt1 and cddt2 include in sub 
        Dim Doctor1 As Object
        Dim con As New OleDbConnection
        con.ConnectionString = constring
        con.Open()
        Dim i, j As Integer
        Dim da As New OleDbDataAdapter
        Dim dr As DataRow
        Dim ds2 As New DataTable
        '-----------------23/06/2008
        myform.lblGSTR.Text = "List of Regular Customer From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")


        '-----------15/09/2009
        myform.text = "List of Regular Customer"

        myform.Show()
        JK_ShowProgressbar("List of Regular Customer ", "Preparing...", myform, 0, 0, "")
        ' When this call returns True, the routine closes the connection and leaves before any
        ' query runs.
        If JK_ReSetProgressbar("List of Regular Customer", "Preparing...", 0, 0, "", -1) = True Then
            con.Close()
            Exit Sub
        End If

        dtMain = Nothing
        dtMain = New DataTable
        Dim cmdstr As String = String.Empty
        ' With PD True the query has no product join, giving one row per RegularCust record.
        ' Otherwise the detail and product joins repeat the customer once per product line. Both
        ' shapes sort by Doctor.Pname, then Party.Pname.
        If PD = True Then
            cmdstr = "SELECT RegularCust.Sno As Sno,RegularCust.Sdate As Sdate,party.pname As Party,Party.address1 As Add1,Party.Address2 As Add2,Party.City As City,Party.Phone1 As Ph1, RegularCust.Remarks As Remarks " _
             & "FROM (RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) left JOIN party ON RegularCust.Pcode = party.pcode Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
              & " Order By Doctor.Pname,Party.Pname"
        Else
            cmdstr = "SELECT RegularCust.Sno As Sno,RegularCust.Sdate As Sdate,party.pname As Party,Party.address1 As Add1,Party.Address2 As Add2,Party.City As City,Party.Phone1 As Ph1, RegularCust.Remarks As Remarks,product.pname as Product  " _
              & "FROM (((RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) left join regularcustDetail on RegularCust.sno= regularcustDetail.sno)left join product on regularcustDetail.pno1 = product.pno1) left JOIN party On RegularCust.Pcode = party.pcode " _
              & "Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Doctor.Pname,Party.Pname"
        End If

        da.SelectCommand = New OleDbCommand(cmdstr, con)
        ' Fill loads the whole result into ds2 at once, and the loop below reads only from this
        ' copy.
        da.Fill(ds2)
        dtMain = Nothing
        dtMain = New DataTable

        ' The grid columns come from this table, so the widths and alignments set below depend on
        ' these six columns staying in this order.
        dtMain.Columns.Add(New DataColumn("CUSTOMER NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("ADDRESS", GetType(String)))
        dtMain.Columns.Add(New DataColumn("CITY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PHONE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PRODUCT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REMARKS", GetType(String)))
        ' An empty row is placed before the data, and another after it, so the grid always shows
        ' at least two rows, even for an empty range.
        dr = dtMain.NewRow()
        dtMain.Rows.Add(dr)
        For i = 0 To ds2.Rows.Count - 1
            ' The row is added before it is filled; dr still refers to the added row, so the
            ' assignments below land in the table.
            dr = dtMain.NewRow()
            dtMain.Rows.Add(dr)

            dr.Item(0) = ds2.Rows(i).Item("Party")
            ' The ADDRESS column takes only Add1, and Add2 from the query is not copied.
            dr.Item(1) = ds2.Rows(i).Item("Add1")
            dr.Item(2) = ds2.Rows(i).Item("City")
            dr.Item(3) = ds2.Rows(i).Item("Ph1")
            dr.Item(4) = ds2.Rows(i).Item("product")
            ' A null Remarks value is left unassigned, so that cell stays empty.
            If IsDBNull(ds2.Rows(i).Item("Remarks")) Then

            Else

                dr.Item(5) = ds2.Rows(i).Item("Remarks")
            End If

        Next
        dr = dtMain.NewRow()
        dtMain.Rows.Add(dr)

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        ' Indexes 0 to 5 match the six columns added above, in the same order.
        myform.dg.Columns(0).Width = 150
        myform.dg.Columns(1).Width = 180
        myform.dg.Columns(2).Width = 180
        myform.dg.Columns(3).Width = 180
        myform.dg.Columns(4).Width = 180
        myform.dg.Columns(5).Width = 200
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        JK_CloseProgressbar()
        dtMain.Dispose()

        da.Dispose()
        con.Close()
    End Sub
    ''' <summary>
    ''' The function has no As clause, so it returns Object. Each early Exit Function returns
    ''' Nothing, and the normal path returns the ListDictionary built at the end.
    ''' </summary>
    Public Function MonthlyRegCustMissing_Main(ByVal myform As Object, _
                    ByVal constring As String, _
                    ByVal UseReportDateUniv As Object, _
                    ByVal cddt1 As DateTime, _
                    ByVal cddt2 As DateTime, _
                    ByVal DispStack As Object, _
                    ByVal dispRecord(,) As Object, _
                    ByVal LoginOperator As String, _
                    Optional ByVal RptMenuPath As String = "", _
                    Optional ByVal RptLegend As String = "")

        On Error Resume Next

        ' The connection string is stored in pmsConnectionString before pmsOpenConnection runs.
        pmsConnectionString = constring

        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)

        Dim RtrnStack As Object

        Dim ALL As New Collections.Specialized.ListDictionary
        Dim dg As New DataGrid

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        myform.lblGSTR.text = ""


        Dim dt1 As DateTime = Nothing
        Dim dt2 As DateTime = Nothing

        Dim blnUseReportDateUniv As Boolean = False

        ' If the dialog call leaves the flag True, the function closes the connection and returns
        ' Nothing without building the report.
        Sk_CallDateDialog(blnUseReportDateUniv)
        If blnUseReportDateUniv = True Then
            cn.Close()
            Exit Function
        End If


        ' These values are not declared in the function. For 5 March 2010 the format gives
        ' "2010/03/05", the form the # literals in the report SQL take.
        P_Dt1 = Format(CDt1, "yyyy/MM/dd")
        P_Dt2 = Format(CDt2, "yyyy/MM/dd")

        Dim P_OrderBy, P_Layout, P_Width, P_RecType As Object

        ' The text after "|SL|" lists the two choices the picker shows, SALE and TRANSFEROUT, in
        ' that order. Grid rows 0 and 1 are read by that order below.
        P_OrderBy = "|SL|SALE,TRANSFEROUT"
        P_Layout = "SELECT INVOICE TYPE "
        P_Width = "2000"
        P_RecType = "1"
        Dim P_Title = "Select Invoice Type Report"


        JK_LoadCusparty(P_OrderBy, 1, P_Layout, P_Width, P_RecType, 1, _
                          RtrnStack, 0, "", "Client", "CType", 0, "", "", "", 0, Nothing, "M", 0, "", "", "", 0, Nothing, "C", 0, "", "", "", 0, Nothing, "I", 0, 0, 0, 0, 0, 0, 0, _
                          "", P_Title)

        ' If the picker form reports JK_Close, the function closes the connection and returns
        ' Nothing.
        If SK_FrmCusparty.JK_Close Then cn.Close() : Exit Function

        ' 2 TRNOUT ONLY
        ' 3 SL AND TRNOUT
        ' 1 SL ONLY

        Dim ChkInvType As Integer


        ' Row 0 is SALE and row 1 is TRANSFEROUT. Both ticked gives 3, and SALE alone gives 1.
        ' TRANSFEROUT alone gives 2, and neither ticked also falls back to 3.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                ChkInvType = 3
            Else
                ChkInvType = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                ChkInvType = 2
            Else
                ChkInvType = 3
            End If
        End If

        ' DispStack is passed ByVal, so the caller sees the new position only through the returned
        ' dictionary. Writes into dispRecord do reach the caller's array, because arrays are
        ' reference types.
        DispStack = DispStack + 1
        ' Slot 0 holds a pipe-separated title, then slots 1 to 6 hold the form, the connection
        ' string and both date pairs as text.
        dispRecord(DispStack, 0) = "Monthly Regular Customer Missing List|PMS|" & 3
        dispRecord(DispStack, 1) = myform
        dispRecord(DispStack, 2) = constring
        dispRecord(DispStack, 3) = CStr(P_Dt1)
        dispRecord(DispStack, 4) = CStr(P_Dt2)
        dispRecord(DispStack, 5) = CStr(CDt1)
        dispRecord(DispStack, 6) = CStr(CDt2)

        ' The invoice-type code chosen above is passed on together with both date forms.
        MonthlyRegCustMissing(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, ChkInvType, dtMain, LoginOperator, "", "", 0)

        ALL.Clear()
        ' Key "1" carries the new stack index and key "2" the filled array; Clear runs first so
        ' these are the only two entries.
        ALL.Add("1", DispStack)
        ALL.Add("2", dispRecord)
        cn.Close()
        Return ALL

    End Function
#End Region
End Class
