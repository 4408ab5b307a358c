Imports QuareNex.clsGarlaToCore
Imports System.Data.OleDb
Imports QuareNex.clsEss

Partial Public Class ReportEssNet

    'Document  List Of Schemes  WiUi
    Public Function SchemeList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "")
        ' A failing step is skipped, and the dictionary is still returned.
        On Error Resume Next

        Dim mycnn As New System.Data.OleDb.OleDbConnection
        mycnn.ConnectionString = constring
        mycnn.Open()


        Dim LD As New Collections.Specialized.ListDictionary
        Dim DG As New System.Windows.Forms.DataGrid

        ' Clear the grid before the fill, so no rows from an earlier report remain.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""

        ' Advance first, so this report's entry goes into the next row of DispRecord.
        DispStack = DispStack + 1
        ' The entry key joins the title, the code "PMS" and the number 3 with "|", giving "List Of
        ' Scheme|PMS|3".
        DispRecord(DispStack, 0) = "List Of Scheme" & "|" & "PMS|" & 3
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(cdt1)
        DispRecord(DispStack, 4) = CStr(cdt2)

        ' The sub does the query and fills the grid on myform; this function only records the
        ' report in DispRecord and returns the stack data.
        SchemeListSub(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        LD.Clear()
        ' DispStack is passed ByVal, so the caller sees the new depth only through key "1"; key
        ' "2" carries the record array.
        LD.Add("1", DispStack)
        LD.Add("2", DispRecord)

        mycnn.Close()
        ' The caller gets a ListDictionary with key "1" for the new depth and key "2" for the
        ' record array.
        SchemeList = LD
    End Function

    ''' <summary>
    ''' The sub opens its own connection and reads only stock rows with a positive scheme. It copies
    ''' them into a fresh table under display headers, adds a total row and binds that table to the
    ''' grid.
    ''' </summary>
    Sub SchemeListSub(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        Dim ocn1 As New OleDbConnection
        ocn1.ConnectionString = constring
        ocn1.Open()
        Dim ds As New DataTable
        Dim ad As New OleDbDataAdapter
        Dim nr As DataRow
        Dim i As Integer

        myform.lblGSTR.Text = "LIST OF SCHEME"
        myform.text = "Listing Scheme"
        myform.Show()

        JK_ShowProgressbar("List Of Scheme", "Preparing...", myform, 0, 0, "")
        ' When JK_ReSetProgressbar returns True, the sub closes its connection and exits before
        ' any query runs.
        If JK_ReSetProgressbar("List Of Scheme", "Preparing...", 0, 0, "", -1) Then ocn1.Close() : Exit Sub

        ' Appending '' lets Val read a Null scheme as 0, so such rows are dropped. The left join
        ' keeps products whose company has no party row, with a Null company name.
        ad.SelectCommand = New OleDbCommand("select product.pname as PRODUCTNAME,party.pname as COMPANYNAME,stock.batchno as BATCHNO,stock.scheme as SCHEME from (stock inner join product on stock.pno1=product.pno1) left join party on product.company=party.pcode where Val(stock.scheme & '') > 0 order by product.pname,stock.batchno", ocn1)
        ad.Fill(ds)

        dtMain = Nothing
        ' dtMain is ByVal, so the new table is bound to the grid here and never reaches the
        ' caller.
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("COMPANY NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("BATCH NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        For i = 0 To ds.Rows.Count - 1
            ' The cancel check runs on every row, so the user can stop partway through a long
            ' copy.
            If JK_ReSetProgressbar("List Of Scheme", "Preparing...", 0, 0, "", -1) Then ocn1.Close() : Exit Sub
            nr = dtMain.NewRow
            ' The row is added before it is filled, which works because nr still refers to the
            ' added row.
            dtMain.Rows.Add(nr)
            nr(0) = ds.Rows(i).Item("PRODUCTNAME")
            nr(1) = ds.Rows(i).Item("COMPANYNAME")
            nr(2) = ds.Rows(i).Item("BATCHNO")
            nr(3) = ds.Rows(i).Item("SCHEME")
        Next
        ' One blank separator row, then the total row. For 5 data rows the table holds 7 rows, and
        ' the last reads "Total : 5".
        nr = dtMain.NewRow
        dtMain.Rows.Add(nr)
        nr = dtMain.NewRow
        dtMain.Rows.Add(nr)
        ' With no data rows, only two blank rows are shown and no total is written.
        If ds.Rows.Count > 0 Then nr(0) = "Total : " & ds.Rows.Count

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' The widths go by index, so they follow the column order set when dtMain was built.
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        ' For 5 data rows the yellow cell is row index 6, the total row.
        If ds.Rows.Count > 0 Then myform.dg.Rows(dtMain.Rows.Count - 1).Cells(0).Style.BackColor = Color.Yellow

        JK_CloseProgressbar()
        ad.Dispose()
        ocn1.Close()
    End Sub
End Class
