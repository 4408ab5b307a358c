Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.compatibility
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
        ' The shared pmsConnectionString is set before pmsOpenConnection is called, because that
        ' call receives only the connection object and no connection string of its own.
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

        ' The period strings come from the module-level cdt1 and cdt2 rather than from the cddt1
        ' and cddt2 parameters, and they are formatted as yyyy/MM/dd text before being stored in
        ' the stack record.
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
        ' dtMain is passed ByVal, so the new table built inside the sub is never seen by this
        ' function; the result reaches the user only through the grid bound on myform.
        ar_ProdCompositionDetail_180320(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0) '180320

        outDict.Clear()
        outDict.Add("1", DispStack)
        outDict.Add("2", DispRecord)
        ' Only EsmCnn is closed here, because the listing sub opens and closes its own connection.
        EsmCnn.Close()
        Return outDict
    End Function

    Public Sub ar_ProdCompositionDetail_180320(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim cmd As New OleDb.OleDbCommand
        Dim da As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim arr As New ArrayList
        Dim compList As String = ""
        Dim prevComp As String = ""
        Dim sSql As String

        ' The picker lists parties of account type 2 with name and code, and the ticked rows are
        ' read back from its grid below.
        JK_LoadCusparty("SELECT pname,pcode from party where accounttype=2 order by pname", 0, "COMPANY ,CODE", "4000,1000", "1,1", 1, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Company Wise Selection")
        ' If the picker was closed instead of confirmed, nothing is listed and the form is left as
        ' the caller cleared it.
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Sub
        ' The codes in cell 2 of ticked rows are joined with commas, so ticking codes 12 and 40
        ' gives "12,40"; if nothing is ticked, compList stays empty and all companies are listed.
        For i As Integer = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                If compList = "" Then
                    compList = SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                Else
                    compList = compList & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value
                End If
            End If
        Next
        SK_FrmCusparty.Close()

        myform.lblGSTR.text = "Listing Product Detail"
        myform.text = "Listing Product Detail"
        myform.show()
        JK_ShowProgressbar("Listing Product Detail", "Preparing...", myform, 0, 0, "")
        ' Whenever JK_ReSetProgressbar returns True, here and inside the loop, the connection is
        ' closed and the sub ends without binding the grid.
        If JK_ReSetProgressbar("Listing Product Detail", "Preparing...", 0, 0, "", -1) Then cn.Close() : Exit Sub

        ' The left joins keep products that have no matching company or unit. Packing is built as
        ' pack1 X pack2, so 10 and 2 give "10 X 2". Sorting by company name first keeps each
        ' company's products together, which the header logic in the loop depends on.
        sSql = "SELECT product.pno1 As Pno1,product.pname As Product,Ltrim(Rtrim(Str(product.pack1))) + ' X ' + Ltrim(Rtrim(Str(product.pack2))) As Packing,unit.subhead1 As Unit,product.groupname As Groupname,product.mfg As Mfg,product.Mrp As Mrp,product.Minimum As MinQty,product.Maximum As MaxQty,product.PURCHASETAX As Ptax,product.ScheduleH As SchH,party.pname As Company FROM (product LEFT JOIN party ON product.company = party.pcode) LEFT JOIN unit ON product.unit = unit.unitno"
        ' The code list and cmd are both passed to AddCodeListParameters, and the text it returns
        ' becomes the In list.
        If compList <> "" Then sSql = sSql & " Where product.company In (" & AddCodeListParameters(cmd, compList) & ")"
        cmd.CommandText = sSql & " Order By party.pname,product.pname"
        cmd.Connection = cn
        da.SelectCommand = cmd
        da.Fill(dt)

        dtMain = Nothing
        dtMain = New DataTable
        ' Every column is String, and dr(0) to dr(10) below fill these columns by their position
        ' in this order.
        For Each colName As String In New String() {"NO", "PRODUCT NAME", "PACKING", "UNIT", "GROUP", "MFG", "MRP", "MIN QTY", "MAX QTY", "TAX %", "SCH H"}
            dtMain.Columns.Add(New DataColumn(colName, GetType(String)))
        Next
        ' A blank first row sits above the first company header.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        For i As Integer = 0 To dt.Rows.Count - 1
            If JK_ReSetProgressbar("Listing Product Detail", "Preparing...", 0, 0, "", -1) Then cn.Close() : Exit Sub
            ' Because i = 0 is tested first, the first group always gets a header, even when its
            ' company is empty and so equals the initial prevComp. For companies A, A, B the
            ' result is header A, two products, header B, one product.
            If i = 0 OrElse dt.Rows(i)("Company").ToString <> prevComp Then
                dr = dtMain.NewRow : dtMain.Rows.Add(dr)
                dr(1) = dt.Rows(i)("Company").ToString
                ' Rows.Count - 1 is the index of the header row just added, and that index is kept
                ' for yellow highlighting.
                arr.Add(dtMain.Rows.Count - 1)
                prevComp = dt.Rows(i)("Company").ToString
            End If
            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(0) = dt.Rows(i)("Pno1")
            dr(1) = dt.Rows(i)("Product")
            dr(2) = dt.Rows(i)("Packing")
            dr(3) = dt.Rows(i)("Unit")
            dr(4) = dt.Rows(i)("Groupname")
            dr(5) = dt.Rows(i)("Mfg")
            ' The MRP is shown with two decimals, so 5 becomes "5.00".
            dr(6) = Format(dt.Rows(i)("Mrp"), "########0.00")
            dr(7) = dt.Rows(i)("MinQty")
            dr(8) = dt.Rows(i)("MaxQty")
            dr(9) = dt.Rows(i)("Ptax")
            dr(10) = IIf(dt.Rows(i)("SchH") = True, "YES", "")
        Next
        ' A blank separator row is added. The total row counts only the queried products, not the
        ' header rows, and it is skipped when the query returns no rows.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        If dt.Rows.Count > 0 Then
            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(1) = "Total : " & dt.Rows.Count
            arr.Add(dtMain.Rows.Count - 1)
        End If

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Widths and alignment are set by column index, so they depend on the column order set
        ' above. Columns 6 to 9 are MRP, MIN QTY, MAX QTY and TAX %.
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 250
        myform.dg.Columns(5).Width = 150
        For c As Integer = 6 To 9
            myform.dg.Columns(c).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(c).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        ' Each saved index marks a company header or the total row, and it is applied to the grid
        ' rows bound from dtMain.
        For Each r As Integer In arr
            myform.dg.Rows(r).Cells(1).Style.backcolor = Color.Yellow
        Next
        JK_CloseProgressbar()
        da.Dispose()
        cn.Close()
    End Sub

End Class
