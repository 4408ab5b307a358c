' Builds a supplier directory in the form's grid from an OLE DB database. A selection dialog
' chooses between plain supplier rows and suppliers each followed by the products they supplied.
' Every supplier party is read, and in the product mode each supplier's products are queried from
' purchases, transfer-ins and product-supplier links. Everything is written as text into a
' six-column table that is bound to the grid at the end. Cells to be styled are recorded as
' "row:column:style" strings while rows are added, and applied only after binding, since the grid
' rows exist only then. The one connection opened at the start serves every query and is closed
' before every return.
Imports System.Data.OleDb

Partial Public Class ReportEssNet

    ''' <summary>
    ''' myform is used late-bound and must expose a lblGSTR label and a dg DataGridView. constring
    ''' is the OLE DB connection string for every query here.
    ''' </summary>
    Public Sub SK_ProductSupplierListAll_280809SUB(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' A failing statement is skipped and execution continues with the next one, so a bad field
        ' leaves a cell unset instead of ending the report.
        On Error Resume Next

        Dim cn As New OleDbConnection
        Dim da As OleDbDataAdapter
        Dim ds As New DataTable

        Dim CurrentRow As Integer = 0

        Dim tcnt As Integer
        Dim rctr As Integer
        Dim dtno1 As String
        Dim Prodrow As DataRow
        Dim Prodtable As New DataTable
        Dim Prtyp As Integer
        Dim RcrdCnt As Integer

        Dim PrevCompanyName As String = String.Empty
        Dim tMrp, tNetRate, tItemMargin, tTotItemMargin As Double
        Dim tMrpStr As String
        Dim tFont As Font

        Dim ColorList As New ArrayList

        Dim dd As Object
        dd = myform

        cn.ConnectionString = constring
        cn.Open()
        Dim DA1 As New OleDbDataAdapter
        Dim df2 As New DataTable

        ' Shows the selection dialog; its outcome is read back from SK_FrmCusparty below.
        JK_LoadCusparty("|SL|SUPPLIER LIST ONLY,WITH PRODUCT LIST", 1, "Select Type", "2000", "1", 2, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Supplier List or Product List Selection")
        ' Closing the dialog cancels the report before any query runs.
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Sub
        ' An empty selection grid ends the report without touching the form.
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then cn.Close() : Exit Sub
        ' A checked first row gives the plain supplier list, and Prtyp 0 skips the product block
        ' below. Any other value gives Prtyp 5 and the per-supplier product lists.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            Prtyp = 0
            myform.lblGSTR.text = "List Of Product Suppliers "
        Else
            Prtyp = 5
            myform.lblGSTR.text = "List Of Product Suppliers With Supplied Products List "

        End If

        ' dtMain is passed ByVal, so this new table reaches the screen only through the grid
        ' binding further down, not through the caller's variable.
        dtMain = Nothing : dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NAME", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("ADDRESS", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("CITY", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("PHONE", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("TIN NO", GetType(System.String)))
        dtMain.Columns.Add(New DataColumn("STOCKIST FOR", GetType(System.String)))

        Dim Comp As String = String.Empty
        Dim ts As String = String.Empty
        ' One directory row is produced per supplier party, in name order.
        ts = "Select * From Party Where Supplier = True Order By Pname"
        da = New OleDbDataAdapter(ts, cn)
        da.Fill(ds)
        RcrdCnt = ds.Rows.Count
        JK_ShowProgressbar("List Of Product Suppliers ", "Preparing...", myform, 0, 0, "")
        ' Leading blank row as a spacer; a matching blank row is appended after the loop.
        Prodrow = dtMain.NewRow
        dtMain.Rows.Add(Prodrow)
        rctr = 0
        If RcrdCnt > 0 Then
            Dim K As Integer
            Dim INRow As Integer
            For CurrentRow = 0 To ds.Rows.Count - 1
                ' A True result stops the report with the connection closed and nothing bound to
                ' the grid.
                If JK_ReSetProgressbar("List Of Product Suppliers", "Preparing...", 0, 0, "", -1) = True Then cn.Close() : Exit Sub
                Prodrow = dtMain.NewRow
                dtMain.Rows.Add(Prodrow)
                If Not IsDBNull(Val(ds.Rows(CurrentRow).Item("Pcode"))) Then
                    ' The supplier's code is kept as text for the product queries below.
                    dtno1 = ds.Rows(CurrentRow).Item("Pcode")
                Else
                    dtno1 = 0
                End If
                tcnt = tcnt + 1

                Prodrow(0) = ds.Rows(CurrentRow).Item("Pname")
                ' If both address parts are empty the result is ",", which is blanked; if only one
                ' is empty, a leading or trailing comma stays.
                Prodrow(1) = ds.Rows(CurrentRow).Item("Address1") & "," & ds.Rows(CurrentRow).Item("Address2")
                If Prodrow(1).ToString.Trim = "," Then Prodrow(1) = ""
                If Not IsDBNull(ds.Rows(CurrentRow).Item("City").ToString) Then
                    Prodrow(2) = ds.Rows(CurrentRow).Item("City")
                Else
                    Prodrow(2) = 0
                End If
                Prodrow(3) = ds.Rows(CurrentRow).Item("Phone1") & " , " & ds.Rows(CurrentRow).Item("Phone2")
                ' The separator " , " trims to ",", so only the case of both phones being empty is
                ' blanked.
                If Prodrow(3).ToString.Trim = "," Then Prodrow(3) = ""
                If Not IsDBNull(ds.Rows(CurrentRow).Item("bstno").ToString) Then
                    Prodrow(4) = ds.Rows(CurrentRow).Item("bstno")
                Else
                    Prodrow(4) = 0
                End If

                ' Comp is never assigned, so STOCKIST FOR stays an empty string in every row.
                Prodrow(5) = Comp
                If Val(Prtyp) > 0 Then
                    tcnt = tcnt + 1
                    Prodrow = dtMain.NewRow
                    dtMain.Rows.Add(Prodrow)
                    ' The row added and at once removed leaves the table unchanged, so the row
                    ' indexes recorded in ColorList still match the grid.
                    dtMain.Rows.RemoveAt(dtMain.Rows.Count - 1)

                    ' Last() returns the Mrp and Netrate of one row per product and company group.
                    ' Val turns the stored supplier code into a number, and single quotes in dtno1
                    ' are doubled before it is embedded.
                    Dim Sqlstring3 As String = "Select Product.Pname As Product,Party.Pname As Company,Last(Purchasedetail.Mrp) As Mrp,Last(Purchasedetail.Netrate) As Netrate From ((Purchase INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno) INNER JOIN Product On Purchasedetail.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode Where Val(Purchase.Pcode) = '" & Replace(dtno1, "'", "''") & "' Group By Product.Pname,Party.Pname"
                    Dim Sqlstring4 As String = "Select Product.Pname As Product,Party.Pname As Company,Last(Transferindetail.Mrp) As Mrp,Last(Transferindetail.Netrate) As Netrate From ((Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno) INNER JOIN Product On Transferindetail.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode Where Val(Transferin.Pcode) = '" & Replace(dtno1, "'", "''") & "' Group By Product.Pname,Party.Pname"

                    ' A direct product-supplier link contributes the product's own Mrp and a
                    ' literal net rate of 0.
                    Dim Sqlstring5 As String = "Select Product.Pname As Product,Party.Pname As Company,Last(Product.Mrp) As Mrp,'0' As Netrate From (Prodsupplier INNER JOIN Product On Prodsupplier.Pno1 = Product.Pno1) INNER JOIN Party On Product.Company = Party.Pcode Where Val(Prodsupplier.Pcode) = '" & Replace(dtno1, "'", "''") & "' Group By Product.Pname,Party.Pname"
                    ' Links by company, so every product of a company the supplier is linked to is
                    ' listed.
                    Dim Sqlstring6 As String = "Select Product.Pname As Product,Party.Pname As Company,Last(Product.Mrp) As Mrp,'0' As Netrate From (Prodsupplier INNER JOIN Product On Prodsupplier.Company = Product.Company) INNER JOIN Party On Product.Company = Party.Pcode Where Val(Prodsupplier.Pcode) = '" & Replace(dtno1, "'", "''") & "' Group By Product.Pname,Party.Pname"


                    ' UNION drops only rows identical in all four columns, so one product can come
                    ' back several times with different rates. Order By Product keeps those rows
                    ' adjacent for the loop below.
                    Dim sqlstring7 As String = Sqlstring3 & " UNION " & Sqlstring4 & " UNION " & Sqlstring5 & " UNION " & Sqlstring6 & " Order By Product"
                    DA1.SelectCommand = New OleDbCommand(sqlstring7, cn)
                    ' df2 is reused for each supplier; clearing it stops the previous supplier's
                    ' products from carrying over.
                    df2.Clear()
                    DA1.Fill(df2)

                    If df2.Rows.Count > 0 Then
                        Prodrow = dtMain.NewRow
                        dtMain.Rows.Add(Prodrow)

                        ' Each header cell is recorded as bold under the index of the row just
                        ' added.
                        Prodrow(0) = "PRODUCT NAME" : ColorList.Add(dtMain.Rows.Count - 1 & ":" & 0 & ":B")
                        Prodrow(1) = "COMPANY" : ColorList.Add(dtMain.Rows.Count - 1 & ":" & 1 & ":B")
                        Prodrow(2) = "[MRP - P.NET - MARGIN %]" : ColorList.Add(dtMain.Rows.Count - 1 & ":" & 2 & ":B")

                        ' Despite its name, this holds the previous product name, which skips
                        ' repeated rows of the same product.
                        PrevCompanyName = String.Empty
                        For M As Integer = 0 To df2.Rows.Count - 1
                            tMrpStr = df2.Rows(M).Item("Product").ToString
                            ' Only the first row of each product is shown, so which source's rates
                            ' appear depends on the order of the union rows within that product.
                            If tMrpStr <> PrevCompanyName Then
                                Prodrow = dtMain.NewRow
                                dtMain.Rows.Add(Prodrow)
                                Prodrow(0) = df2.Rows(M).Item("Product")
                                If Not IsDBNull(df2.Rows(M).Item("Company").ToString) Then
                                    Prodrow(1) = df2.Rows(M).Item("Company")
                                Else
                                    Prodrow(1) = 0
                                End If
                                If Not IsDBNull(df2.Rows(M).Item("Mrp")) Then
                                    ' tMrp is a Double, so the formatted string is converted back
                                    ' to a number and later prints without fixed decimals, for
                                    ' example 120 rather than 120.00.
                                    tMrp = Format(df2.Rows(M).Item("Mrp"), "########0.00")
                                Else
                                    tMrp = "0.00"
                                End If
                                If Not IsDBNull(df2.Rows(M).Item("Netrate")) Then
                                    tNetRate = Format(df2.Rows(M).Item("Netrate"), "")
                                Else
                                    tNetRate = "0.00"
                                End If
                                ' For example, Mrp 120 and Netrate 90 give a margin of 30, and 30
                                ' / 120 * 100 = 25, shown as "120 - 90 - 25.00%".
                                tItemMargin = Val(tMrp) - Val(tNetRate)
                                If Val(tItemMargin) > 0 Then
                                    If Val(tMrp) > 0 Then
                                        tTotItemMargin = (Val(tItemMargin) / Val(tMrp)) * 100
                                    Else
                                        ' Reached only when Mrp is zero or negative while the net
                                        ' rate is lower still; the net rate is then used as the
                                        ' percentage.
                                        tTotItemMargin = tNetRate
                                    End If
                                Else
                                    ' A net rate equal to or above Mrp shows a 0.00% margin.
                                    tTotItemMargin = "0.00"
                                End If

                                tTotItemMargin = Format(Val(tTotItemMargin), "########0.00")

                                ' A product-supplier row with Mrp 50 and net rate 0 has margin 50,
                                ' shown as "50 - 0 - 100.00%".
                                Prodrow(2) = tMrp & " - " & tNetRate & " - " & Format(Val(tTotItemMargin), "########0.00") & "%"
                            End If
                            PrevCompanyName = df2.Rows(M).Item("Product").ToString
                            tcnt = tcnt + 1
                        Next
                    End If
                    df2.Dispose()
                End If

                tcnt = tcnt + 1
            Next

            Prodrow = dtMain.NewRow
            dtMain.Rows.Add(Prodrow)

            ' Clearing the data source first drops the columns of any previous binding before the
            ' six columns of the new table are generated.
            myform.dg.DataSource = Nothing
            myform.dg.DataSource = dtMain

            myform.dg.Columns(0).Width = 250
            myform.dg.Columns(1).Width = 200
            myform.dg.Columns(2).Width = 200
            myform.dg.Columns(3).Width = 150
            myform.dg.Columns(4).Width = 150
            myform.dg.Columns(5).Width = 150


            myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' TIN NO is the only right-aligned column, and its header is aligned the same way
            ' below.
            myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            ' Each entry is split on ":" into row index, column index and a style code. Only "B"
            ' is recorded in this method, but "BY", "Y" and "I" are also honoured.
            For colr = 0 To ColorList.Count - 1
                Dim strArr() As String
                strArr = ColorList.Item(colr).ToString.Split(":")
                K = CInt(Val(strArr(0)))
                INRow = CInt(Val(strArr(1)))
                If strArr(2) = "BY" Then
                    tFont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(K).Cells(INRow).Style.font = tFont
                    myform.dg.Rows(K).Cells(INRow).Style.backcolor = Color.Yellow
                ElseIf strArr(2) = "B" Then
                    tFont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(K).Cells(INRow).Style.font = tFont
                ElseIf strArr(2) = "Y" Then
                    myform.dg.Rows(K).Cells(INRow).Style.backcolor = Color.Yellow
                ElseIf strArr(2) = "I" Then
                    tFont = New Font("Tahoma", 8, FontStyle.Italic)
                    myform.dg.Rows(K).Cells(INRow).Style.font = tFont
                End If
            Next
        End If

        ' Reached also when there are no suppliers; in that case the grid keeps whatever it showed
        ' before.
        JK_CloseProgressbar()
        dd = Nothing
        cn.Close()

    End Sub

End Class
