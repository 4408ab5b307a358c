' Runs the setup for the stock-ledger report. It asks for a date range, then takes the user
' through one or two selection dialogs built from SQL over an OleDb connection, and turns the
' checked grid rows into comma-separated code and name lists. Those lists and the dates are stored
' as a new entry in the DispRecord stack and passed to StockLedgerProduct, which fills the form's
' grid. Each early exit closes the connection and returns Nothing, so a caller must treat Nothing
' as a cancelled report. QuoteSqlText wraps text values before they join an IN list.
Imports System.Drawing.Printing

Imports ExcelExport2
Imports ExcelItems
Imports ExcelHeaderFooter
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Returns Nothing when the user cancels or a selection grid has a single row. Otherwise it
    ''' returns retval11 holding the new stack index and DispRecord. cddt1 and cddt2 are ByRef so
    ''' the caller gets back the chosen range.
    ''' </summary>
    Function StockLedgerProduct_MAIN_WithFormat10122020(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByRef cddt1 As Date, ByRef cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' A runtime error moves execution on to the next statement, so a failed read leaves its
        ' variable at its previous value and the method carries on with it.
        On Error Resume Next
        Dim clsObj As New clsPmsErrorLog
        ' pmsOpenConnection opens cn from pmsConnectionString, so this assignment has to come
        ' first.
        pmsConnectionString = constring
        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)

        Dim query As String
        Dim strQuery2 As String
        Dim string1 As String
        Dim strHeadingCaption As String
        Dim strHeadingWidth2 As String
        Dim strHeadingAlignment As String
        Dim strHeadingAlignment2 As String
        Dim strHeadingWidth As String
        Dim strHeadingCaption2 As String
        Dim strComboQuery As String
        Dim strComboHeading As String
        Dim strComboWidth As String
        Dim strComboAlignment As String
        Dim strQueryLabelText As String
        Dim ProductName As String = ""
        Dim strPartyCode As String = ""
        Dim strCompanyCode As String
        Dim DateFrom As String
        Dim DateTo As String
        Dim s As Integer
        Dim i As Integer
        Dim p As Integer
        Dim shoowbatch As Integer
        Dim i1 As Integer
        Dim t As Integer
        ' The target grid loses its data source, rows and columns before any dialog appears, so a
        ' cancelled run leaves it blank rather than showing the previous report.
        myform.dg.DataSource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        Dim CallBackScreen As Boolean = False

        ' CallBackScreen comes back True when the date step is abandoned. The dates below are read
        ' from cdt1 and cdt2 only after this call.
        Call Sk_CallDateDialog(CallBackScreen)

        If CallBackScreen = True Then cn.Close() : Return Nothing
        ' The yyyy/MM/dd text is placed between # marks in the queries below, which is the Access
        ' date literal form. The same text is also stored in the stack entry.
        DateFrom = Format(cdt1, "yyyy/MM/dd")
        DateTo = Format(cdt2, "yyyy/MM/dd")

        cddt1 = cdt1
        cddt2 = cdt2

        ' The three query sets below describe the grids handed to JK_LoadCusparty: products,
        ' parties, and parties with account type 2. Each caption, width and alignment string is
        ' comma-separated, with one entry per column.
        strComboQuery = "SELECT pname,pcode from party where accounttype=2 order by pname"
        strComboWidth = "1,1"
        strComboHeading = "4000,1000"
        strComboAlignment = "SELECT COMPANY,CODE"

        query = "SELECT product.pname As Product,party.pname As Company,product.groupname As Grp,Product.pno1 As Pno1, product.pno As Pno FROM product LEFT JOIN party ON product.company = party.pcode Order By Product.Pname"
        strHeadingCaption = "PRODUCT NAME,COMPANY,GROUP,NO,CODE"
        strHeadingWidth = "3500,3500,2000,1000,1000"
        strHeadingAlignment = "1,1,1,1,1"

        strQuery2 = "SELECT 'BLANK' AS PNAME,0 AS PCODE FROM PARTY UNION SELECT PARTY.PNAME,PARTY.PCODE FROM PARTY WHERE PARTY.ACCOUNTTYPE IN(1,2,30) ORDER BY PNAME"
        string1 = "select pcode from purchase where purchase.sdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from credit where credit.creditdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union  " _
                  & " select pcode from transferin where sdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from hold where invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & "select pcode from surplus where surplus.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & "select pcode from transferout where transferout.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from sale where sale.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from [sample] where [sample].invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from debit  where debit.creditdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from breakage where breakage.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from shortage where shortage.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from replacein where replacein.creditdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from replaceout where replaceout.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from release where release.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from pack where pack.invdate between # " & DateFrom & "# and # " & DateTo & "#" _
                  & " union " _
                  & " select pcode from challan where challan.invdate between # " & DateFrom & "# and # " & DateTo & "# "
        ' Lists parties with any transaction in the range. The UNION over sixteen tables yields
        ' each pcode once. The right join keeps a pcode even when no party row matches, and its
        ' name is then null. This replaces the earlier value of strQuery2.
        strQuery2 = " select  party.pname, pquery.pcode from party right join (" & string1 & ") as pquery on party.pcode=pquery.pcode order by party.pname"
        strHeadingWidth2 = "3000,1000"
        strHeadingCaption2 = "SELECT PARTY,PCODE"
        strHeadingAlignment2 = "1,1"

        strQueryLabelText = "Select Product / Party / Company Wise"
        Call JK_LoadCusparty(query, 0, strHeadingCaption, strHeadingWidth, strHeadingAlignment, 1,
                           cn, 0, "", "SHOW BATCH SELECTION", strQuery2, 0, strHeadingCaption2, strHeadingWidth2, strHeadingAlignment2,
                           1, cn, strComboQuery, 0, strComboAlignment, strComboHeading, strComboWidth, 1,
                           cn, "INCLUDE OP QTY IN [IN TOTAL]", 1, "", "3000", "1", 1,
                           cn, "", 0, 0, 0, 0, 0, 0, 0, "", strQueryLabelText)
        ' JK_Close being True means the selection was closed without confirming, so the report
        ' ends here.
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Function

        If SK_FrmCusparty.DataGridView1.Rows.Count = 1 Then
            shoowbatch = 0
            If SK_FrmCusparty.DataGridView4.Rows(1).Cells(0).Value = True Then shoowbatch = 1
        End If

        ' A grid with a single row is taken to have nothing to choose, and the report ends.
        s = 0
        If SK_FrmCusparty.DataGridView1.Rows.Count = 1 Then
            cn.Close()
            Return Nothing
        End If
        ' Checked rows contribute column 4 to strPartyCode, so checking the rows holding 12 and 40
        ' gives "12,40". The batch query later filters PNO1 by this list.
        For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
            If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                If strPartyCode = "" Then
                    strPartyCode = SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                Else
                    strPartyCode = strPartyCode & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                End If
                p = p + 1
                s = s + 1
            End If
        Next
        ' When no row was checked, every row's column 4 is taken, so leaving the grid untouched
        ' means all of them.
        If s = 0 Then
            For i1 = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If strPartyCode = "" Then
                    strPartyCode = SK_FrmCusparty.DataGridView1.Rows(i1).Cells(4).Value
                Else
                    strPartyCode = strPartyCode & "," & SK_FrmCusparty.DataGridView1.Rows(i1).Cells(4).Value
                End If
                p = p + 1
            Next
        End If
        strCompanyCode = ""
        s = 0
        If SK_FrmCusparty.DataGridView2.Rows.Count = 1 Then
            cn.Close()
            Return Nothing
        End If

        ' Unlike the first grid, this one has no all-rows fallback: if no row is checked,
        ' strCompanyCode stays empty.
        For t = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(t).Cells(0).Value = True Then
                If strCompanyCode = "" Then
                    strCompanyCode = SK_FrmCusparty.DataGridView2.Rows(t).Cells(2).Value
                Else
                    strCompanyCode = strCompanyCode & "," & SK_FrmCusparty.DataGridView2.Rows(t).Cells(2).Value
                End If
                p = p + 1
                s = s + 1
            End If
        Next
        Dim myval As Integer
        ' Check1 selects the batch-wise path (myval 1); otherwise the product-only path runs.
        If SK_FrmCusparty.Check1.Checked = True Then myval = 1 Else myval = 0
        ' The report needs at least one product code. Without one it ends before any company or
        ' batch step.
        If strPartyCode = "" Then
            cn.Close()
            Return Nothing
        End If
        Dim mybatch As Integer = 0
        Dim newcmpcode As String = ""
        ' Checked rows of the third grid give company codes from column 2. Any check sets mybatch
        ' to 1, which switches to a product list limited to those companies.
        For z = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows(z).Cells(0).Value = True Then
                If newcmpcode = "" Then
                    newcmpcode = SK_FrmCusparty.DataGridView3.Rows(z).Cells(2).Value
                Else
                    newcmpcode = newcmpcode & "," & SK_FrmCusparty.DataGridView3.Rows(z).Cells(2).Value
                End If
                mybatch = 1
            End If
        Next


        ' Four cases follow from myval and mybatch. With both at 0 no further dialog appears, and
        ' the first selection stands.
        If myval = 1 Then
            If mybatch = 1 Then
                ' Joins product rows to stock, giving one row per product and batch, and DISTINCT
                ' drops repeats. The Packing column is built as pack1 X pack2.
                query = "SELECT DISTINCT product.pname, stock.batchno, str(product.pack1) + ' X ' + str(product.pack2) as Packing, product.groupname,product.pno1 FROM product LEFT JOIN stock ON product.pno1 = stock.pno1 where product.company in (" & newcmpcode & ") order by product.pname"

                strHeadingCaption = "SELECT PRODUCT,BATCH NO,PACKING,GROUP,CODE"
                strHeadingWidth = "3500,2500,1500,2000,1000"
                strHeadingAlignment = "1,1,1,1,1"
                strQueryLabelText = "Select Product Wise Report"

                Call JK_LoadCusparty(query, 0, strHeadingCaption, strHeadingWidth, strHeadingAlignment, 1,
                                   cn, 1, "", "", "", 0, "", "", "",
                                   0, Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strQueryLabelText)

                ' Cancelling this second dialog, or getting an empty list from it, ends the report
                ' just as in the first.
                If SK_FrmCusparty.JK_Close = True Then cn.Close() : Return Nothing

                If SK_FrmCusparty.DataGridView1.Rows.Count = 1 Then
                    cn.Close()
                    Return Nothing
                End If

                ' strPartyCode is rebuilt from this dialog, so the first dialog's product choice
                ' is discarded. Column 2 goes through QuoteSqlText into ProductName, and column 5
                ' goes into strPartyCode.
                strPartyCode = ""
                For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                    If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                        If ProductName = "" Then
                            ProductName = QuoteSqlText(SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value)
                        Else
                            ProductName = ProductName & "," & QuoteSqlText(SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value)
                        End If
                        If strPartyCode = "" Then
                            strPartyCode = SK_FrmCusparty.DataGridView1.Rows(i).Cells(5).Value
                        Else
                            strPartyCode = strPartyCode & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(5).Value
                        End If
                    End If
                Next
            Else

                'list batch nos
                query = "SELECT stock.batchno AS [BATCH] " & _
               " FROM STOCK WHERE PNO1 IN(" & strPartyCode & ")" & _
               " UNION SELECT breakagedetail.batchno AS [BATCH] FROM breakagedetail WHERE PNO1 IN(" & strPartyCode & ")" & _
               " UNION SELECT creditdetail.batchno AS [BATCH] FROM creditdetail WHERE PNO1 IN(" & strPartyCode & ")" & _
               " UNION SELECT salesreturndetail.batchno AS [BATCH] FROM salesreturndetail WHERE PNO1 IN(" & strPartyCode & ")" & _
               " UNION SELECT toutreturndetail.batchno AS [BATCH] FROM  toutreturndetail WHERE PNO1 IN(" & strPartyCode & ")" & _
                " ORDER BY [BATCH]"

                strHeadingCaption = "SELECT BATCH"
                strHeadingWidth = "3000"
                strHeadingAlignment = "1"
                strQueryLabelText = "Select Batch Wise Report"

                ' Batch numbers come from stock and four detail tables, filtered by the product
                ' list from the first dialog. UNION gives each batch once, sorted by the ORDER BY.
                Call JK_LoadCusparty(query, 0, strHeadingCaption, strHeadingWidth, strHeadingAlignment, 1,
                                   cn, 0, "", "", "", 0, "", "", "",
                                   0, Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strQueryLabelText)

                If SK_FrmCusparty.JK_Close = True Then cn.Close() : Return Nothing
                If SK_FrmCusparty.DataGridView1.Rows.Count = 1 Then
                    cn.Close()
                    Return Nothing
                End If
                ' Checked batches from column 1 are quoted and joined, so A1 and B'2 give
                ' 'A1','B''2'. strPartyCode keeps the first dialog's list on this path.
                s = 0
                For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                    If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                        If ProductName = "" Then
                            ProductName = QuoteSqlText(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value)
                        Else
                            ProductName = ProductName & "," & QuoteSqlText(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value)
                        End If
                        p = p + 1
                        s = s + 1
                    End If
                Next

            End If

        Else
            If mybatch = 1 Then
                ' This is the same company-limited product list but without the stock join, so it
                ' has one row per product and no batch column.
                query = "SELECT product.pname, str(product.pack1) + ' X ' + str(product.pack2) as Packing, product.groupname,product.pno1 FROM product  where product.company in (" & newcmpcode & ") order by product.pname"
                strHeadingCaption = "SELECT PRODUCT,PACKING,GROUP,CODE"
                strHeadingWidth = "3500,1500,2000,1000"
                strHeadingAlignment = "1,1,1,1"
                strQueryLabelText = "Select Product Wise Report"

                Call JK_LoadCusparty(query, 0, strHeadingCaption, strHeadingWidth, strHeadingAlignment, 1,
                                   cn, 1, "", "", "", 0, "", "", "",
                                   0, Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, "", "", "", 0,
                                   Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strQueryLabelText)

                If SK_FrmCusparty.JK_Close = True Then cn.Close() : Return Nothing
                ' Clearing the list here means only products checked in this dialog are reported.
                ' Checking none leads to the message below.
                strPartyCode = ""
                If SK_FrmCusparty.DataGridView1.Rows.Count = 1 Then
                    cn.Close()
                    Return Nothing
                End If

                For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                    If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                        If strPartyCode = "" Then
                            strPartyCode = SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                        Else
                            strPartyCode = strPartyCode & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                        End If
                    End If
                Next
            End If
            ' If the list is empty here, the message asks the user to pick a product, and the
            ' selection form is closed before the report ends.
            If strPartyCode = "" Then
                MsgBox("Please Select Product !", vbInformation)
                SK_FrmCusparty.Close()
                cn.Close()
                Return Nothing

            End If
        End If

        ' The new entry sits one index above the caller's top. Column 0 holds a tag text, column 1
        ' the grid itself, and columns 2 to 11 the inputs StockLedgerProduct receives, so the
        ' entry records exactly what the report was built from.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "STOCK REPORT STOCK LEDGER|PMS|" & CStr(5)
        DispRecord(DispStack, 1) = myform.dg
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = DateFrom
        DispRecord(DispStack, 4) = DateTo
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        DispRecord(DispStack, 7) = strPartyCode
        DispRecord(DispStack, 8) = strCompanyCode
        DispRecord(DispStack, 9) = ProductName
        DispRecord(DispStack, 10) = CStr(mybatch)
        DispRecord(DispStack, 11) = CStr(shoowbatch)

        ' Builds the report from the same values just stored, passing the caller's operator, menu
        ' path, legend and letter format straight through.
        StockLedgerProduct(myform, constring, DateFrom, DateTo, cdt1, cdt2, strPartyCode, strCompanyCode, ProductName, mybatch, shoowbatch, LoginOperator, RptMenuPath, RptLegend, letterformat)

        ' retval11 is cleared first so that only this run's two entries are returned.
        retval11.Clear()

        retval11.Add("1", DispStack)
        retval11.Add("2", DispRecord)
        cn.Close()
        Return retval11

    End Function

    ''' <summary>
    ''' Wraps a value in single quotes and doubles each embedded quote, so it's becomes 'it''s'.
    ''' Convert.ToString turns non-string values such as numbers into text first.
    ''' </summary>
    Private Function QuoteSqlText(ByVal value As Object) As String
        Return "'" & Convert.ToString(value).Replace("'", "''") & "'"
    End Function
End Class
