Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Double
Imports System.Data.OleDb
Imports System.Collections.Specialized


Partial Public Class ReportEssNet

    ''' <summary>
    ''' Builds a report of stock split into whole packs and loose units. The function clears the
    ''' form's grid and label and writes a navigation record into the caller's disprecord array at a
    ''' new stack depth. It then calls ar_StockReportForLooseQty_030620, which queries stock, fills
    ''' and binds the grid itself, and highlights heading cells. The function returns a
    ''' ListDictionary with the new depth under "1" and the array under "2".
    ''' </summary>
    Public Function Sk_StockReportForLooseQty_100210(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cdt1 As Date, ByVal cdt2 As Date, _
                                         ByVal DispStack As Object, ByVal disprecord(,) As Object, ByVal loginoperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        ' Any failing statement is skipped and execution continues, so the dictionary is still
        ' returned when the connection or query fails.
        On Error Resume Next

        pmsConnectionString = constring

        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)

        Dim dct As New ListDictionary
        Dim dg1 As DataGrid = New DataGrid

        myform.dg.Rows.Clear() : myform.dg.Columns.Clear() : myform.lblGSTR.text = ""

        ' DispStack is passed ByVal, so the new depth reaches callers only through key "1";
        ' disprecord rows are written into the caller's array.
        DispStack += 1
        ' If DispStack is past the first bound of disprecord, these writes fail silently under On
        ' Error Resume Next.
        disprecord(DispStack, 0) = "Stock Report All Loose Qty|PMS|" & 5
        disprecord(DispStack, 1) = constring
        ' Column 2 is never written here.
        disprecord(DispStack, 3) = CStr(P_Dt1)
        disprecord(DispStack, 4) = CStr(P_Dt2)
        disprecord(DispStack, 5) = CStr(cdt1)
        disprecord(DispStack, 6) = CStr(cdt2)


        ' dtMain goes in ByVal, so the new table the Sub assigns to its own parameter never
        ' reaches this variable; the grid is the only output.
        ar_StockReportForLooseQty_030620(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, dtMain, loginoperator)

        dct.Clear()
        ' Callers read the incremented depth back from key "1" to keep their stack in step.
        dct.Add("1", DispStack)
        dct.Add("2", disprecord)
        cn.Close() : Return dct

    End Function

    ''' <summary>
    ''' Reads stock totals and fills myform.dg with a heading row per company, one row per product,
    ''' and a closing grand total row.
    ''' </summary>
    Public Sub ar_StockReportForLooseQty_030620(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)
        Dim da As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim arr As New ArrayList
        Dim prevComp As String = ""
        Dim qty As Double
        Dim tot As Integer = 0

        myform.lblGSTR.text = "Stock Report All Loose Qty"
        myform.text = "Stock Report All Loose Qty"
        myform.show()
        JK_ShowProgressbar("Stock Report All Loose Qty", "Preparing...", myform, 0, 0, "")
        ' A True result closes the connection and leaves before the query, so nothing is bound to
        ' the grid.
        If JK_ReSetProgressbar("Stock Report All Loose Qty", "Preparing...", 0, 0, "", -1) Then cn.Close() : Exit Sub

        ' HAVING drops products whose stock nets to zero. ORDER BY party name keeps each company's
        ' rows together, which the heading check below relies on; LEFT JOIN keeps products with no
        ' matching party.
        da.SelectCommand = New OleDb.OleDbCommand("SELECT product.pno1 As Pno1,product.pname As Product,Ltrim(rtrim(Str(product.pack1))) + ' X ' + ltrim(Rtrim(Str(product.pack2))) As Packing,product.pack2 As Pack2,party.pname As Company,Sum(Stock.Quantity) As CurQty FROM (product LEFT JOIN party ON product.company = party.pcode) INNER JOIN Stock On Product.Pno1 = Stock.Pno1 GROUP BY product.pno1,product.pname,product.pack1,product.pack2,party.pname HAVING Sum(Stock.Quantity) <> 0 ORDER BY party.pname,product.pname", cn)
        da.Fill(dt)

        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New DataColumn("QTY (STRIP)", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LOOSE QTY", GetType(String)))
        ' The blank first row takes grid row 0, so the first heading is row 1.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        For i As Integer = 0 To dt.Rows.Count - 1
            If JK_ReSetProgressbar("Stock Report All Loose Qty", "Preparing...", 0, 0, "", -1) Then cn.Close() : Exit Sub
            ' The i = 0 test forces a heading even when the first company name is empty and so
            ' equals prevComp.
            If i = 0 OrElse dt.Rows(i)("Company").ToString <> prevComp Then
                dr = dtMain.NewRow : dtMain.Rows.Add(dr)
                dr(1) = dt.Rows(i)("Company").ToString
                ' Entry format is "row:column:Y"; only the first two fields are read when
                ' colouring.
                arr.Add(dtMain.Rows.Count - 1 & ":1:Y")
                prevComp = dt.Rows(i)("Company").ToString
            End If
            qty = CDbl(dt.Rows(i)("CurQty"))
            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(0) = dt.Rows(i)("Pno1")
            dr(1) = dt.Rows(i)("Product")
            dr(2) = dt.Rows(i)("Packing")
            dr(3) = Fix(qty)
            ' Example: CurQty 3.5 and Pack2 10 give 3 strips and 0.5 × 10 = "5" loose; -2.3 gives
            ' -2 and "-3". Format rounds floating noise such as 3.0000000000000004, and a
            ' non-numeric Pack2 makes Val return 0.
            dr(4) = Format((qty - Fix(qty)) * Val(dt.Rows(i)("Pack2").ToString), "########0")
            ' tot counts product rows, not quantities.
            tot = tot + 1
        Next
        ' A blank separator row always precedes the total, even when no products are listed.
        dr = dtMain.NewRow : dtMain.Rows.Add(dr)
        If tot > 0 Then
            dr = dtMain.NewRow : dtMain.Rows.Add(dr)
            dr(1) = "G Total : " & tot
            arr.Add(dtMain.Rows.Count - 1 & ":1:Y")
        End If

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 250
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        For j As Integer = 0 To arr.Count - 1
            Dim cinfo() As String = arr(j).ToString.Split(":")
            ' Row indices were taken from dtMain.Rows.Count - 1 as rows were added, so they match
            ' grid rows only while the bound order is unchanged.
            myform.dg.Rows(Val(cinfo(0))).Cells(Val(cinfo(1))).Style.backcolor = Color.Yellow
        Next
        JK_CloseProgressbar()
        da.Dispose()
        cn.Close()
    End Sub


End Class
