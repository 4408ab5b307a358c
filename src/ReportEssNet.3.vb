' Builds the product stock-ledger report by walking the user through a chain of selection dialogs
' and then handing the choices to StockLedgerProduct. It asks for a date range, then shows one
' multi-list dialog of products, transacting parties and packing agencies, and reads the ticked
' rows back from SK_FrmCusparty's grids into comma-joined code lists. Depending on the
' stock-by-company checkbox and on whether any party code was ticked, a second dialog narrows the
' choice to products, products with batches, or batches alone. The final lists are pushed onto the
' DispRecord history at slot DispStack and returned together with it through the shared retval11
' collection. DecimalUpto24Num is a separate helper that formats a number to two, three or four
' decimals.
Imports System.Data.OleDb

Partial Public Class ReportEssNet
#Region "Format Upto 4"
    ''' <summary>
    ''' The decimalupto value of row 0 picks the mask: 4 gives four places, 3 gives three, anything
    ''' else two, so 12.5 becomes 12.5000, 12.500 or 12.50. The # placeholders drop unneeded leading
    ''' digits, while the 0 before the point keeps one integer digit, so 0.5 prints as 0.50, not
    ''' .50.
    ''' </summary>
    Function DecimalUpto24Num(ByVal target)
        On Error Resume Next
        Dim retval As Object
        Dim dtsr As New DataTable
        dtsr.Rows.Clear()
        dtsr.Clear()
        Dim elemid As Integer
        elemid = 0
        If dtsr.Rows().Item(elemid).Item("decimalupto") = 4 Then
            retval = Format(target, "########0.0000")
        ElseIf dtsr.Rows().Item(elemid).Item("decimalupto") = 3 Then
            retval = Format(target, "########0.000")
        Else
            retval = Format(target, "########0.00")
        End If
        Return retval
    End Function
#End Region
    ''' <summary>
    ''' myform must expose a grid named dg, which is cleared before the dialogs run. cddt1 and cddt2
    ''' are ByRef so the caller receives the chosen dates. The return value is retval11, holding the
    ''' new stack index under key "1" and the history under key "2".
    ''' </summary>
    Function StockLedgerProduct_MAIN(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByRef cddt1 As Date, ByRef cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord As Object, ByVal LoginOperator As String, _
Optional ByVal RptMenuPath As String = "" _
 , Optional ByVal RptLegend As String = "" _
 , Optional ByVal letterformat As Integer = 0 _
)  'constring = con string , cdt1, cdt2 = date range
        ' From here on a failing statement is skipped rather than raised, so a cell read that
        ' fails leaves its target string unchanged and the method carries on with whatever was
        ' collected.
        On Error Resume Next
        Dim clspms As New clsPmsErrorLog
        mdlCommon.pmsConnectionString = constring
        Dim CN As OleDbConnection = New OleDbConnection
        Call mdlCommon.pmsOpenConnection(CN)
        Dim caption As String '                      'field names
        Dim ColWidth As String '                     'their col width
        Dim Hidden As String '                       '1/0=notHidden/hidden
        Dim SqlString As String '                    'main query str
        Dim Title As String '                        'caption titles
        Dim SqlString1, SqlString2, SqlString3 As String
        Dim cnt, cntBill As Integer
        Dim tmp2 As String
        Dim strpartyname As String = ""
        Dim strpartycode As String = ""
        Dim strbatchno As String = ""
        Dim SearchNewFind As Integer
        Dim ShowPackAgency As String
        Dim abc As Integer = 0
        Dim codecompany, AddConstraintPackingAgency As String

        ' The grid is emptied before the date dialog, so an earlier report is not left on screen
        ' if the user cancels.
        myform.dg.DataSource = Nothing
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        Dim cancled As Boolean = False
        ' The dialog sets cancled through its ByRef argument, and every exit path below closes CN
        ' before leaving.
        Call JK_ModCommonForAll.Sk_CallDateDialog(cancled)
        If cancled = True Then
            CN.Close()
            Exit Function
        End If
        Dim SdateString, EdateString, bselection As String
        ' The yyyy/MM/dd text is placed between # delimiters in the queries below, matching the
        ' Access-style date literals used with OleDb.
        SdateString = Format(JK_ModCommonForAll.cdt1, "yyyy/MM/dd")
        EdateString = Format(JK_ModCommonForAll.cdt2, "yyyy/MM/dd")
        cddt1 = JK_ModCommonForAll.cdt1
        cddt2 = JK_ModCommonForAll.cdt2


        ' for packingagency

        SqlString3 = "SELECT pname,pcode from party where accounttype=2 order by pname"
        ShowPackAgency = "1,1"
        Dim ColWidth1 As String = "4000,1000"
        codecompany = "SELECT COMPANY,CODE"
        '************************************************************

        ' for product


        SqlString = "SELECT product.pname As Product,party.pname As Company,product.groupname As Grp,Product.pno1 As Pno1, product.pno As Pno FROM product LEFT JOIN party ON product.company = party.pcode Order By Product.Pname"
        Title = "PRODUCT NAME,COMPANY,GROUP,NO,CODE"
        ColWidth = "3500,3500,2000,1000,1000"
        Hidden = "1,1,1,1,1"

        '******************************************************

        ' for party

        SqlString1 = "SELECT 'BLANK' AS PNAME,0 AS PCODE FROM PARTY UNION SELECT PARTY.PNAME,PARTY.PCODE FROM PARTY WHERE PARTY.ACCOUNTTYPE IN(1,2,30) ORDER BY PNAME"
        ' Collects the party code of every transaction of any kind inside the date range; UNION
        ' removes duplicates, so a party with many bills appears once.
        SqlString2 = "select pcode from purchase where purchase.sdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from credit where credit.creditdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union  " & _
" select pcode from transferin where sdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union  " & _
"select pcode from hold where invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union" & _
" select pcode from surplus where surplus.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
"select pcode from transferout where transferout.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from sale where sale.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from [sample] where [sample].invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from debit  where debit.creditdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from breakage where breakage.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from shortage where shortage.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from replacein where replacein.creditdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from replaceout where replaceout.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from release where release.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from pack where pack.invdate between # " & SdateString & "# and # " & EdateString & "# " & _
"union " & _
" select pcode from challan where challan.invdate between # " & SdateString & "# and # " & EdateString & "# "

        ' Replaces the BLANK-plus-all-parties list above with only the parties active in the
        ' range; the right join keeps a code even when no party row matches, in which case its
        ' name is Null.
        SqlString1 = " select  party.pname, pquery.pcode from party right join (" & SqlString2 & ") as pquery " & _
            "on party.pcode=pquery.pcode order by party.pname" '   'here the queries are sent, and the user is asked to select from these 
        'party names
        '*********************************************************
        Dim ColWidth2 As String = "3000,1000"
        caption = "SELECT PARTY,PCODE"
        Hidden = "1,1"
        bselection = "Select Product / Party / Company Wise"
        ' A single call opens the multi-list dialog: the product query, then the party query, then
        ' the packing-agency query, each followed by its own title, widths and visibility flags.
        ' The ticked rows are read back afterwards from DataGridView1, 2 and 3.
        Call JK_ModCusparty.JK_LoadCusparty(SqlString, 0, Title, ColWidth, Hidden, 2, CN, 0, "", "SHOW BATCH SELECTION", SqlString1, 0, caption, ColWidth2, AddConstraintPackingAgency, 1, CN, SqlString3, 0, codecompany, ColWidth1, ShowPackAgency, 1, CN, "INCLUDE OP QTY IN [IN TOTAL]" _
                                           , 1, strpartyname, "3000", "1", 1, CN, "", 0, 0, 0, 0, 0, 0, 0, "", bselection)
        If SK_FrmCusparty.JK_Close = True Then CN.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then
            CN.Close()
            Exit Function
        End If


        ' all product selection
        SearchNewFind = 0
        If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then

        Else
            ' The value set here is replaced at the reset further down, where only the party grid
            ' decides SearchNewFind.
            If SK_FrmCusparty.DataGridView4.Rows(1).Cells(0).Value = True Then
                SearchNewFind = 1
            End If

        End If

        cntBill = 0
        If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then
            CN.Close()
            Exit Function

        Else
            For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                ' Cells(0) is the tick column, so the query columns shift by one; Cells(4) is
                ' Pno1. Ticking products 12 and 40 gives "12,40", ready for an IN list.
                If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then

                    If strpartyname = "" Then
                        strpartyname = SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                    Else
                        strpartyname = strpartyname & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                    End If
                    cnt = cnt + 1
                    cntBill = cntBill + 1
                End If
            Next i
        End If
        If strpartyname = "" Then
            MsgBox("Sorry, No Product Selected!....Exiting")
            CN.Close()
            Exit Function
        End If


        ' for Company

        tmp2 = ""
        cntBill = 0
        If SK_FrmCusparty.DataGridView2.Rows.Count = 0 Then
            CN.Close()
            Exit Function

        Else
            For i = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then

                    If tmp2 = "" Then
                        ' Cells(2) is the code column of a name,code list, one past the name
                        ' because of the tick column.
                        tmp2 = SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                    Else
                        tmp2 = tmp2 & "," & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                    End If
                    cnt = cnt + 1
                    cntBill = cntBill + 1
                End If
            Next i
        End If

        'code for, in stock by company

        If SK_FrmCusparty.Check1.Checked Then
            ' This overwrites the count made by the loop above, so from here cntBill only records
            ' whether the stock-by-company box is ticked.
            cntBill = 1
        Else
            cntBill = 0
        End If

        If strpartyname = "" Then
            CN.Close()
            Exit Function
        End If
        'code for partcode 

        SearchNewFind = 0
        strpartycode = ""
        ' Builds the company codes used below in product.company IN (...). Ticking any row sets
        ' SearchNewFind, which picks the product-based second dialog over the batch-only one.
        For i = 0 To (SK_FrmCusparty.DataGridView3.Rows.Count - 1)
            If SK_FrmCusparty.DataGridView3.Rows(i).Cells(0).Value = True Then
                If strpartycode = "" Then    ' join by comma
                    strpartycode = SK_FrmCusparty.DataGridView3.Rows(i).Cells(2).Value
                Else
                    strpartycode = strpartycode & "," & SK_FrmCusparty.DataGridView3.Rows(i).Cells(2).Value
                End If
                SearchNewFind = 1    ' after found atleast one value is true then it will go on 

            End If
        Next i
        ''-------> Main Query begins Searching in Party and the product selected in the form :
        If (cntBill = 1) Then
            If SearchNewFind = 1 Then
                ' Lists every product of the ticked companies with each of its stock batches. The
                ' left join keeps products that have no stock row, with an empty batch.
                SqlString = "SELECT DISTINCT " & _
    "product.pname, stock.batchno, str(product.pack1) + ' X ' + str(product.pack2) as Packing, product.groupname,product.pno1 " & _
         "FROM product LEFT JOIN stock ON product.pno1 = stock.pno1 " & _
         "where product.company in (" & strpartycode & ") order by product.pname"
                Title = "SELECT PRODUCT,BATCH NO,PACKING,GROUP,CODE"
                ColWidth = "3500,2500,1500,2000,1000"
                Hidden = "1,1,1,1,1"
                bselection = "Select Product Wise Report"

                Call JK_ModCusparty.JK_LoadCusparty(SqlString, 0, Title, ColWidth, Hidden, 1, CN, 1, "", "", "", 0, "",
                                             "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", bselection)
                If SK_FrmCusparty.JK_Close = True Then CN.Close() : Exit Function
                If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then
                    CN.Close()
                    Exit Function
                End If

                ' Product codes are collected afresh, so the choice made in this dialog replaces
                ' the one from the first dialog.
                strpartyname = ""
                For i = 0 To (SK_FrmCusparty.DataGridView1.Rows.Count - 1)
                    If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                        If strbatchno = "" Then    ' join by comma
                            ' Batch numbers are text, so each is wrapped in quotes: ticking B1 and
                            ' B2 gives 'B1','B2'. Cells(2) is batchno and Cells(5) is pno1 in this
                            ' query's column order.
                            strbatchno = "'" & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value & "'"
                        Else
                            strbatchno = strbatchno & ",'" & SK_FrmCusparty.DataGridView1.Rows(i).Cells(2).Value & "'"
                        End If
                        If strpartyname = "" Then    ' join by comma
                            strpartyname = SK_FrmCusparty.DataGridView1.Rows(i).Cells(5).Value
                        Else
                            strpartyname = strpartyname & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(5).Value
                        End If

                    End If
                Next i
            Else
                ' No company was ticked, so batches are offered for the products chosen in the
                ' first dialog, gathered from stock and four detail tables; UNION lists each batch
                ' once.
                SqlString = "SELECT stock.batchno AS [BATCH]  FROM STOCK WHERE PNO1 IN(" & strpartyname & ") UNION " & _
                    "SELECT breakagedetail.batchno AS [BATCH] FROM breakagedetail WHERE PNO1 IN(" & strpartyname & ") UNION " & _
                    "SELECT creditdetail.batchno AS [BATCH] FROM creditdetail WHERE PNO1 IN(" & strpartyname & ") UNION " & _
                    "SELECT salesreturndetail.batchno AS [BATCH] FROM salesreturndetail WHERE PNO1 IN(" & strpartyname & ") UNION " & _
                    "SELECT toutreturndetail.batchno AS [BATCH] FROM  toutreturndetail WHERE PNO1 IN(" & strpartyname & ") ORDER BY [BATCH]"
                Title = "SELECT BATCH"
                ColWidth = "3000"
                Hidden = "1"
                bselection = "Select Batch Wise Report"
                Call JK_ModCusparty.JK_LoadCusparty(SqlString, 0, Title, ColWidth, Hidden, 1, CN, 0, "", "", "", 0, "",
                                             "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", bselection)
                If SK_FrmCusparty.JK_Close = True Then CN.Close() : Exit Function
                If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then
                    CN.Close()
                    Exit Function
                End If

                cnt = 0
                For i = 0 To (SK_FrmCusparty.DataGridView1.Rows.Count - 1)
                    If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                        If strbatchno = "" Then    ' join by comma
                            ' Here the query has a single column, so the batch sits at Cells(1).
                            strbatchno = "'" & SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "'"
                        Else
                            strbatchno = strbatchno & ",'" & SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "'"
                        End If
                        cnt = cnt + 1
                        ' cntBill starts this loop at 1, so it ends as one more than the number of
                        ' batches ticked; two batches give 3, and that value is what gets stored
                        ' and passed on.
                        cntBill = cntBill + 1
                    End If
                Next i
            End If
        Else
            If SearchNewFind = 1 Then
                ' Without the stock checkbox, products are listed without batches, so pno1 moves
                ' to Cells(4).
                SqlString = "SELECT " & _
    "product.pname, str(product.pack1) + ' X ' + str(product.pack2) as Packing, product.groupname,product.pno1 " & _
     "FROM product  where product.company in (" & strpartycode & ") order by product.pname"
                Title = "SELECT PRODUCT,PACKING,GROUP,CODE"
                ColWidth = "3500,1500,2000,1000"
                Hidden = "1,1,1,1"
                bselection = "Select Product Wise Report"

                Call JK_ModCusparty.JK_LoadCusparty(SqlString, 0, Title, ColWidth, Hidden, 1, CN, 1, "", "", "", 0, "",
                                             "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", bselection)
                If SK_FrmCusparty.JK_Close = True Then CN.Close() : Exit Function

                strpartyname = ""
                If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then
                    CN.Close()
                    Exit Function
                Else
                    For i = 0 To (SK_FrmCusparty.DataGridView1.Rows.Count - 1)
                        If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                            If strpartyname = "" Then    ' join by comma
                                strpartyname = SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                            Else
                                strpartyname = strpartyname & "," & SK_FrmCusparty.DataGridView1.Rows(i).Cells(4).Value
                            End If

                        End If
                    Next i

                End If
            End If
            ' This check is reached only when the stock box is unticked. If no company was ticked,
            ' strpartyname still holds the first dialog's choice and passed the earlier empty
            ' check.
            If strpartyname = "" Then
                MsgBox("Please Select Product !", MsgBoxStyle.Information)
                SK_FrmCusparty.Close()
                CN.Close()
                Exit Function
            End If
        End If

        ' Each run takes the next history slot. Slots 1 to 11 hold exactly the arguments given to
        ' StockLedgerProduct, so the report can be rebuilt from the stored row, and slot 0 holds
        ' its search key.
        DispStack = DispStack + 1
        DispRecord(DispStack, 0) = "STOCK REPORT STOCK LEDGER|PMS|" & 5 ' here the name can be search key
        DispRecord(DispStack, 1) = myform.dg
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = SdateString
        DispRecord(DispStack, 4) = EdateString
        DispRecord(DispStack, 5) = JK_ModCommonForAll.cdt1
        DispRecord(DispStack, 6) = JK_ModCommonForAll.cdt2
        DispRecord(DispStack, 7) = strpartyname
        DispRecord(DispStack, 8) = tmp2
        DispRecord(DispStack, 9) = strbatchno
        DispRecord(DispStack, 10) = cntBill
        DispRecord(DispStack, 11) = abc
        Call StockLedgerProduct(myform, constring, SdateString, EdateString, JK_ModCommonForAll.cdt1, JK_ModCommonForAll.cdt2, strpartyname, tmp2, strbatchno, cntBill, abc, LoginOperator, RptMenuPath, RptLegend, letterformat) 'send the party name
        ' retval11 is cleared before the two entries are added, so no entries from an earlier call
        ' remain in it and Add does not meet the same keys twice.
        retval11.Clear()
        retval11.Add("1", DispStack)
        retval11.Add("2", DispRecord)
        CN.Close()
        Return retval11
    End Function
End Class
