' Builds two regular-customer reports on a form's grid, and reaches the form only through late
' binding on an Object. The monthly summary reads every sale line joined to its product and stock.
' It fills a three-column text table with each line's quantity and stock value, appends a yellow
' total row and binds the table to the grid. The list entry point first runs a date dialog and a
' product-detail selection form, and returns Nothing if either is backed out of. It then records
' the run in a display-history array and hands off to ListofRegularCustomer. Both methods run
' under On Error Resume Next, so a failing statement is skipped instead of stopping the report.
Imports System.Data.SqlClient
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.OleDb
Imports System.Math
Imports System.Object
Imports System.Collections.Specialized
Imports System.DateTime
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

#Region "Monthly Summary Of Regular Customer Conjuction"

    ''' <summary>
    ''' dtmain is passed ByVal, so the new table built below replaces only the local reference. The
    ''' caller's table is untouched, and the result reaches the screen only through the grid's
    ''' DataSource.
    ''' </summary>
    Public Sub MonthlySummRegCustConjuction_g(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtmain As DataTable, ByVal loginoperator As String, Optional ByVal RptmenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal Letterformat As Integer = 0)
        ' Any runtime error, such as a failed Fill or a missing form member, skips just that
        ' statement, so the report can come out partial or empty instead of raising.
        On Error Resume Next

        Dim cnn As New OleDbConnection

        pmsConnectionString = constring

        pmsOpenConnection(cnn)
        ' These are Object-typed so late-bound arithmetic works on DataRow values. totqty and
        ' tottaxamt start as Nothing, which adds as zero on the first pass.
        Dim qty, rate, amt, totqty, tottaxamt, totamt As Object
        Dim fontkhed As Font

        ' Holds style requests as "row:column:flag" strings, which are applied only after the grid
        ' is bound, because the cells do not exist before that.
        Dim arrlst As New ArrayList
        Dim cnt As Integer

        Dim dtrow As DataRow

        Dim adptr As New OleDbDataAdapter

        Dim dt As New DataTable
        myform.lblgstr.text = "Monthly Summary Of Regular Customer Conjuction"
        myform.text = "Regular Customer Monthly Summary Conjuction"
        JK_ShowProgressbar("Regular Customer Conjuction", "Preparing...", myform, 0, 0, "")


        Dim strqry As String
        Dim i As Integer
        With myform
            dtmain = Nothing

            dtmain = New DataTable
            dtmain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
            dtmain.Columns.Add(New DataColumn("NO OF QTY", GetType(String)))
            dtmain.Columns.Add(New DataColumn("MRP VALUE", GetType(String)))


            ' Each sale line appears as its own row, even when product, quantity, mrp and stock
            ' quantity are the same.
            strqry = " Select Product.pname as Product, saledetail.quantity as No_of_qty,stock.mrp, stock.quantity  from (((sale left join saledetail on  saledetail.invno = sale.invno) left join product on saledetail.pno1 = product.pno1)LEFT JOIN Stock On Product.Pno1 = Stock.Pno1) order by pname"

            adptr.SelectCommand = New OleDbCommand(strqry, cnn)
            adptr.Fill(dt)
            Dim d, e As Object
            d = dt.Rows.Count
            e = 0
            ' The report is built only when this call returns False; on True the connection is
            ' closed and the grid is left as it was.
            If Not JK_ReSetProgressbar("Regular Customer Conjuction", "Preparing...", 0, 0, "", -1) Then
                If d > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        dtrow = dtmain.NewRow
                        dtmain.Rows.Add(dtrow)
                        dtrow(0) = dt.Rows(i)("Product")
                        ' Nulls become 0, and the value is stored as two-decimal text, so 3
                        ' becomes "3.00". Val turns it back into a number for the running total.
                        qty = Format(If(IsDBNull(dt.Rows(i)("No_of_Qty")), 0, dt.Rows(i)("No_of_Qty")), "########0.00")
                        dtrow(1) = qty
                        totqty = totqty + Val(qty)

                        ' rate holds the stock quantity and amt the MRP, so MRP VALUE is stock
                        ' quantity times MRP: 4 in stock at 12.5 gives "50.00".
                        rate = If(IsDBNull(dt.Rows(i)("quantity")), 0, dt.Rows(i)("quantity"))
                        amt = If(IsDBNull(dt.Rows(i)("mrp")), 0, dt.Rows(i)("mrp"))
                        totamt = rate * amt
                        Dim taxamt = Format(totamt, "########0.00")
                        dtrow(2) = taxamt
                        ' The total adds the rounded text values, so it matches the figures shown
                        ' in the column.
                        tottaxamt = tottaxamt + Val(taxamt)
                        cnt += 1

                    Next

                End If
                ' A trailing row is added even when no sale rows were read, but it is filled and
                ' styled only when cnt is above zero, so an empty result shows one blank row.
                dtrow = dtmain.NewRow
                dtmain.Rows.Add(dtrow)
                If cnt > 0 Then
                    dtrow(0) = "Total : "
                    ' The index is the last row's position: with three sale rows the total is row
                    ' 3, which queues "3:0:Y", "3:1:Y" and "3:2:Y".
                    arrlst.Add(dtmain.Rows.Count - 1 & ":" & 0 & ":" & "Y")
                    dtrow(1) = Format(Val(totqty), "#######0.00")
                    arrlst.Add(dtmain.Rows.Count - 1 & ":" & 1 & ":" & "Y")
                    dtrow(2) = Format(Val(tottaxamt), "########0.00")
                    arrlst.Add(dtmain.Rows.Count - 1 & ":" & 2 & ":" & "Y")

                End If


                ' Detaches any earlier table before binding; the widths and alignments below
                ' assume exactly the three columns of dtmain.
                .dg.DataSource() = Nothing
                .dg.DataSource() = dtmain
                .dg.Columns(0).Width = 200

                .dg.Columns(1).Width = 100

                .dg.Columns(2).Width = 120


                .dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                .dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .dg.Columns.Item(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

                .dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight


                Dim clmnstr() As String
                Dim valcnt As Integer
                Dim rw As Integer
                Dim cel As Integer

                For valcnt = 0 To arrlst.Count - 1
                    clmnstr = arrlst(valcnt).ToString.Split(":")
                    rw = Val(clmnstr(0))
                    cel = Val(clmnstr(1))

                    If clmnstr(2) = "BY" Then
                        'For Balance Rows , bold & back color change
                        fontkhed = New Font("Tahoma", 8, FontStyle.Bold)
                        .dg.Rows(rw).Cells(cel).Style.font = fontkhed
                        .dg.Rows(rw).Cells(cel).Style.backcolor = Color.Yellow

                    ElseIf clmnstr(2) = "B" Then
                        'For only Bold
                        fontkhed = New Font("Tahoma", 8, FontStyle.Bold)
                        .dg.Rows(rw).Cells(cel).Style.font = fontkhed

                    ElseIf clmnstr(2) = "Y" Then
                        'For only back color change
                        .dg.Rows(rw).Cells(cel).Style.backcolor = Color.Yellow
                    ElseIf clmnstr(2) = "I" Then
                        'For only Italic
                        fontkhed = New Font("Tahoma", 8, FontStyle.Italic)
                        .dg.Rows(rw).Cells(cel).Style.font = fontkhed
                    End If
                Next valcnt

                JK_CloseProgressbar()
                cnn.Close()
                ' dt is released once its rows have been copied into dtmain, which is the only
                ' table the grid keeps.
                dt.Dispose()
            Else
                cnn.Close()
            End If
        End With

    End Sub



    ''' <summary>
    ''' Returns Nothing when either dialog is backed out of; otherwise it returns a ListDictionary
    ''' carrying the history index and array.
    ''' </summary>
    Public Function ListofRegularCustomer_Main(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal dispRecord As Object(,), ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next

        pmsConnectionString = constring


        Dim issueflag, recvflag, cn As Object


        Dim cnn As New OleDbConnection
        pmsOpenConnection(cnn)

        Dim reportUserVisinouni As New ListDictionary

        Dim dgMain As New DataGrid

        With myform

            .dg.Rows.Clear()
            .dg.Columns.Clear()
            .lblGSTR.text = ""

            Dim pgdate1, pgDate2 As Date
            pgdate1 = New Date
            pgDate2 = New Date
            Dim cnclicked As Boolean = False
            Sk_CallDateDialog(cnclicked)

            ' When the dialog leaves cnclicked True, the function exits before any history entry
            ' is written.
            If cnclicked Then
                cnn.Close()
                Exit Function
            End If

            ' cdt1 and cdt2 come from outside this method, not from the cddt parameters, and are
            ' turned into four-digit-year year/month/day text.
            P_Dt1 = Format(cdt1, "yyyy/MM/dd")
            P_Dt2 = Format(cdt2, "yyyy/MM/dd")

            Dim hdr1 As String = ""
            Dim hdr2 As String = ""
            Dim hdrval2 As String = ""
            Dim hdrval3 As String = ""
            Dim strcust As String = ""
            hdr1 = "Product Detail"

            hdr2 = "SELECT PRODUCT DETAIL"

            hdrval2 = "2000"


            hdrval3 = "1"
            strcust = "Product Detail Selection"

            ' The selection form's outcome is read afterwards from SK_FrmCusparty's controls, not
            ' from a return value.
            JK_LoadCusparty(hdr1, 1, hdr2, hdrval2, hdrval3, 1,
            cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "",
            "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strcust)

            If SK_FrmCusparty.JK_Close Then
                cnn.Close()
                Exit Function
            Else

                ' Only the first cell of the first grid row decides issueflag; if it is unticked,
                ' issueflag stays Nothing, not 0.
                If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
                    issueflag = 1
                End If

                If SK_FrmCusparty.Check1.Checked = True Then
                    recvflag = True
                Else
                    recvflag = False
                End If

            End If
            ' The new entry goes one slot above the previous top. If that index is past the
            ' array's first dimension, the stores below fail and are skipped.
            DispStack = DispStack + 1

            ' Slot 0 holds a pipe-separated label; slots 1 to 6 keep the form, the connection
            ' string and both date pairs.
            dispRecord(DispStack, 0) = "List of Regular Customer|PMS|" & 3
            dispRecord(DispStack, 1) = myform
            dispRecord(DispStack, 2) = constring
            dispRecord(DispStack, 3) = CStr(P_Dt1)
            dispRecord(DispStack, 4) = CStr(P_Dt2)
            dispRecord(DispStack, 5) = CStr(cdt1)
            dispRecord(DispStack, 6) = CStr(cdt2)


            ' Without the Product Detail tick the list is of customers only, without their products.
            ListofRegularCustomer(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, issueflag <> 1, dtMain, LoginOperator, "", "", 0)

            ' The caller already sees writes to dispRecord because arrays are references, but
            ' DispStack is ByVal, so its new value goes back only under key "1".
            reportUserVisinouni.Clear()
            reportUserVisinouni.Add("1", DispStack)
            reportUserVisinouni.Add("2", dispRecord)
            cnn.Close()
            Return reportUserVisinouni

        End With
    End Function


#End Region

End Class
