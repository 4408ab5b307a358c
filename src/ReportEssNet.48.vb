' Builds a supplier-wise purchase net-rate grid from an OleDb database. A selection dialog
' supplies the chosen company names, the invoice sources (purchase, transfer-in or both) and a
' per-product supplier limit. One UNION query then fetches the detail lines, ordered by company,
' product and net rate. A single pass writes company heading rows, product rows and further
' supplier rows into a string-typed table, recording heading rows in Myarray. After the table is
' bound to the form's grid, Myarray is replayed to colour those rows.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class ReportEssNet
    ''' <summary>
    ''' myform must expose show, text, lblGSTR and a DataGridView named dg; constring opens the
    ''' connection that every query and the dialog use.
    ''' </summary>
    Public Sub ar_SupplierWisePurNet(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' With Resume Next, a failing statement (for example a failed Open or a missing grid row)
        ' is skipped and the next one runs, so later steps may work on empty or partial data.
        On Error Resume Next

        Dim dbconobj As New OleDbConnection
        dbconobj.ConnectionString = constring
        dbconobj.Open()

        Dim cmdm, cmds As String

        Dim daCust1 As New OleDbDataAdapter
        Dim dtCust1 As New DataTable
        Dim dtChitDetail1 As New DataTable

        Dim mRow, mcol As Integer
        Dim dRow As DataRow
        Dim Cpno As String = String.Empty
        Dim DrLs As Drawing.Font
        Dim Myarray As New ArrayList

        Dim xPcode As String = String.Empty
        Dim mcon As String = ""
        Dim vitel As String = ""
        Dim vpcent As String = ""
        Dim vAData As String = ""

        Dim vbColun As String = ""

        Dim vbcap As String = ""
        Dim vbcolsz As String = ""
        Dim vbcoln As String = ""

        Dim myheader As String = ""

        Dim frm123 As Object
        frm123 = myform

        ' Fills the dialog's first grid with one name per company that owns at least one product;
        ' the names chosen there become the IN list of the detail queries.
        mcon = "Select Distinct Party.Pname As Company From Product INNER JOIN Party On Product.Company = Party.Pcode Order By Party.Pname"

        vitel = "PARTY NAME, PCODE"
        vpcent = "3000,1000"
        vAData = "1,1"
        ' Gives the second grid two rows, PURCHASE then TRANSFERIN; the source choice below reads
        ' rows 0 and 1 by position, so this order matters.
        vbColun = "|SL|PURCHASE,TRANSFERIN"
        vbcap = "SELECT TYPE"
        vbcolsz = "2000"
        vbcoln = "1"
        ' Default supplier limit, shown under the "No. of Best Supplier" caption and read back
        ' into MOrder once the dialog returns.
        SK_FrmCusparty.Text1.Text = 5
        xPcode = "Invoice Type Party Wise Selection"
        ' The code that follows reads DataGridView1, DataGridView2 and Text1 of SK_FrmCusparty, so
        ' it relies on those holding the user's choices when this call returns.
        Call JK_LoadCusparty(mcon, 0, vitel, vpcent, vAData, 1, dbconobj, 0, "No. of Best Supplier", "", vbColun, 1, vbcap, vbcolsz, vbcoln, 1, dbconobj, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", xPcode)
        ' When the dialog reports JK_Close, the report stops before any table or grid work.
        If SK_FrmCusparty.JK_Close = True Then dbconobj.Close() : Exit Sub



        ' dtMain is ByVal, so the caller's variable keeps its old reference; the new table reaches
        ' the screen only through the dg binding further down.
        dtMain = Nothing
        dtMain = New DataTable

        ' All twelve columns are String, so numbers are stored already formatted and the column
        ' order here matches the index writes dRow(0)..dRow(11).
        dtMain.Columns.Add(New DataColumn("COMPANY/PRODUCT NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SUPPLIER NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P.NET", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P.RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("M.R.P", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC %", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC AMT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("TAX", GetType(String)))
        dtMain.Columns.Add(New DataColumn("TAX AMT", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("EXCISE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("LOT QTY", GetType(String)))

        ' With no source rows there is nothing to choose between, so the report stops with the
        ' grid untouched.
        If SK_FrmCusparty.DataGridView2.RowCount = 0 Then dbconobj.Close() : Exit Sub

        Dim MOrder As Double
        Dim MOrow As Integer
        ' Val turns non-numeric text into 0; with MOrder 0 only the first supplier row of each
        ' product is written.
        MOrder = Val(SK_FrmCusparty.Text1.Text)

        ' Source choice: PURCHASE only gives 1, TRANSFERIN only gives 2, and both checked or
        ' neither checked gives 3 (both sources).
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                MOrow = 3
            Else
                MOrow = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = True Then
                MOrow = 2
            Else
                MOrow = 3
            End If
        End If

        ' mtrn becomes non-zero when at least one company is ticked; while it stays 0, every
        ' listed company is included.
        Dim mtrn As Integer = 0

        For I As Integer = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(I).Cells(0).Value = True Then
                mtrn = 5
                Exit For
            End If
        Next

        For I As Integer = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If mtrn = 0 Or SK_FrmCusparty.DataGridView1.Rows(I).Cells(0).Value = True Then
                If Cpno = "" Then
                    ' Each name is quoted and its single quotes are doubled, so names A and O'B
                    ' produce 'A','O''B' for the SQL IN list.
                    Cpno = "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(I).Cells(1).Value & "", "'", "''") & "'"
                Else
                    Cpno = Cpno & ",'" & Replace(SK_FrmCusparty.DataGridView1.Rows(I).Cells(1).Value & "", "'", "''") & "'"
                End If
            End If
        Next

        ' The form is shown before the query runs, so the progress bar has a visible owner while
        ' the table is built.
        frm123.show()
        frm123.text = "Purchase Net Detail"

        frm123.lblGSTR.text = "Supplier Wise Purchase Net Detail"

        ' Opens the progress display that JK_ReSetProgressbar polls on each loop pass and
        ' JK_CloseProgressbar ends.
        Call JK_ShowProgressbar("Supplier Wise Purchase Net Detail", "Preparing...", myform)

        Dim mainwhr As String = String.Empty
        Dim strsql5 As String
        Dim strsql3 As String
        Dim strsql4 As String

        ' First branch of every UNION; it keeps only products whose Pno1 evaluates to zero. Its
        ' columns and aliases must stay identical to strsql3 and strsql4 for the UNION and the
        ' ORDER BY aliases to work.
        cmdm = "SELECT party_1.pname As Company , product.pname As Product, party.pname As Supplier, " _
            & "purchasedetail.netrate As Pnet, purchasedetail.purchaserate As Prate, purchasedetail.mrp As Mrp," _
            & " purchasedetail.discountper As Discper, purchasedetail.discountamount As DisAmt," _
            & "purchasedetail.taxper As Taxper,purchasedetail.TAX As TaxAmt, purchasedetail.scheme As Scheme," _
            & " purchasedetail.Excise As Excise, purchasedetail.LotQty As Lot FROM (((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno)" _
            & " INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1) INNER JOIN party AS party_1" _
            & " ON product.company = party_1.pcode Where Val(Product.Pno1) = '0' GROUP BY party_1.pname,product.pname,party.pname,purchasedetail.netrate,purchasedetail.purchaserate" _
            & ",purchasedetail.mrp,purchasedetail.discountper,purchasedetail.discountamount,purchasedetail.Tax,purchasedetail.taxper,purchasedetail.scheme,purchasedetail.Excise,purchasedetail.LotQty"

        ' Purchase detail lines for the chosen companies; the trimmed company name is compared
        ' with the IN list built from the dialog.
        strsql3 = "SELECT party_1.pname As Company , product.pname As Product, party.pname As Supplier, " _
            & "purchasedetail.netrate As Pnet, purchasedetail.purchaserate As Prate, purchasedetail.mrp As Mrp," _
            & " purchasedetail.discountper As Discper, purchasedetail.discountamount As DisAmt, purchasedetail.taxper As Taxper,purchasedetail.TAX As TaxAmt, purchasedetail.scheme As Scheme," _
            & " purchasedetail.Excise As Excise, purchasedetail.LotQty As Lot FROM (((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno)" _
            & " INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1) INNER JOIN party AS party_1" _
            & " ON product.company = party_1.pcode Where ltrim(rtrim(party_1.pname)) In (" + Cpno + ")  GROUP BY party_1.pname,purchasedetail.discountamount,purchasedetail.Tax, product.pname, party.pname,purchasedetail.netrate,purchasedetail.purchaserate" _
            & ",purchasedetail.mrp,purchasedetail.discountper,purchasedetail.taxper,purchasedetail.scheme,purchasedetail.Excise,purchasedetail.LotQty"

        ' Same shape as strsql3 but read from Transferin and Transferindetail, so transfer-in
        ' lines rank alongside purchases.
        strsql4 = "SELECT party_1.pname As Company,product.pname As Product,party.pname As Supplier," _
        & "Transferindetail.netrate As Pnet,Transferindetail.purchaserate As Prate,Transferindetail.mrp As Mrp," _
        & "Transferindetail.discountper As Discper,Transferindetail.discountamount As DisAmt,Transferindetail.taxper As Taxper,Transferindetail.TAX As TaxAmt," _
        & "Transferindetail.scheme As Scheme,Transferindetail.Excise As Excise," _
        & "Transferindetail.LotQty As Lot FROM (((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno)" _
        & " INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1) INNER JOIN party AS party_1" _
        & " ON product.company = party_1.pcode Where ltrim(rtrim(party_1.pname)) In (" + Cpno + ")  GROUP BY party_1.pname,Transferindetail.discountamount,Transferindetail.Tax, product.pname, party.pname," _
        & " Transferindetail.netrate, Transferindetail.purchaserate, Transferindetail.mrp, Transferindetail.discountper, Transferindetail.taxper, Transferindetail.scheme,Transferindetail.Excise,Transferindetail.LotQty"


        ' UNION drops identical rows. Ordering by Pnet ascending puts the lowest net rate first
        ' within each product, so the supplier limit keeps the cheapest rows.
        If MOrow = 1 Then
            mainwhr = cmdm + " UNION " + strsql3 + " Order By Company,Product,Pnet"

        ElseIf MOrow = 2 Then
            mainwhr = cmdm + " UNION " + strsql4 + " Order By Company,Product,Pnet"
        ElseIf MOrow = 3 Then
            mainwhr = cmdm + " UNION " + strsql3 + " UNION " + strsql4 + " Order By Company,Product,Pnet"
        End If


        ' A single Fill brings the whole result into memory; everything after works on dtCust1
        ' only.
        daCust1.SelectCommand = New OleDbCommand(mainwhr, dbconobj)
        daCust1.Fill(dtCust1)

        Dim mcom As String = ""
        Dim mpro As String = ""

        Dim mpro1 As String = ""

        Dim msup As String = ""

        Dim msup1 As String = ""
        Dim mcom2 As String = ""

        Dim Flag As Integer = 0
        Dim Flag1 As Integer = 0

        ' Leading blank row; it stays empty at the top of the grid.
        dRow = dtMain.NewRow
        dtMain.Rows.Add(dRow)


        If dtCust1.Rows.Count > 0 Then

            ' This empty row receives the first company name, so company rows start at index 1.
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            For mRow = 0 To dtCust1.Rows.Count - 1
                mcom = dtCust1.Rows(mRow).Item("Company")
                ' A company change writes the name into the pending empty row and opens a fresh
                ' one. Clearing mpro forces the next step to treat the first product of the
                ' company as new.
                If mcom <> mcom2 Then
                    dRow(0) = dtCust1.Rows(mRow).Item("Company")
                    ' Stores "row:column:style" for this heading cell; the replay loop after
                    ' binding turns it into a yellow background.
                    Myarray.Add(dtMain.Rows.Count - 1 & ":" & "0" & ":" & "Y")
                    dRow = dtMain.NewRow
                    dtMain.Rows.Add(dRow)
                    Flag = 0
                    Flag1 = 0
                    mpro1 = "" : mpro = ""
                    msup = "" : msup1 = ""
                End If
                ' A True result closes the connection and leaves the method before the table is
                ' bound, so the grid keeps its earlier content.
                If JK_ReSetProgressbar("Supplier Wise Purchase Net Detail", "Preparing...") = True Then dbconobj.Close() : Exit Sub
                mcom2 = dtCust1.Rows(mRow).Item("Company")

                mpro1 = dtCust1.Rows(mRow).Item("Product")
                msup = dtCust1.Rows(mRow).Item("Supplier")

                ' First row of a product: the product name goes into column 0 and its first
                ' supplier's figures fill the same row. Flag restarts at 1, counting this supplier
                ' toward the limit.
                If mpro <> mpro1 Then
                    dRow(0) = dtCust1.Rows(mRow).Item("Product")
                    Flag = 0
                    dRow(1) = dtCust1.Rows(mRow).Item("Supplier")
                    ' Two decimals without grouping: 1234.5 becomes "1234.50".
                    dRow(2) = Format(dtCust1.Rows(mRow).Item("Pnet"), "########0.00")
                    dRow(3) = Format(dtCust1.Rows(mRow).Item("Prate"), "########0.00")
                    dRow(4) = Format(dtCust1.Rows(mRow).Item("Mrp"), "########0.00")
                    dRow(5) = Format(dtCust1.Rows(mRow).Item("Discper"), "########0.00")
                    dRow(6) = Format(dtCust1.Rows(mRow).Item("DisAmt"), "########0.00")
                    ' Tax percent and scheme are copied unformatted when present, while the other
                    ' figures are passed through Format.
                    If IsDBNull(dtCust1.Rows(mRow).Item("Taxper")) = False Then
                        dRow(7) = dtCust1.Rows(mRow).Item("Taxper")
                    End If

                    dRow(8) = Format(dtCust1.Rows(mRow).Item("TaxAmt"), "########0.00")
                    If IsDBNull(dtCust1.Rows(mRow).Item("Scheme")) = False Then
                        dRow(9) = dtCust1.Rows(mRow).Item("Scheme")
                    End If
                    If IsDBNull(dtCust1.Rows(mRow).Item("Excise")) = False Then
                        dRow(10) = Format(dtCust1.Rows(mRow).Item("Excise"), "########0.00")
                    End If
                    If IsDBNull(dtCust1.Rows(mRow).Item("Lot")) = False Then
                        dRow(11) = Format(dtCust1.Rows(mRow).Item("Lot"), "########0.00")
                    End If
                    Flag += 1
                    Flag1 += 1
                    dRow = dtMain.NewRow
                    dtMain.Rows.Add(dRow)
                    ' Skips the supplier branch so the row just written is not written again as a
                    ' second supplier.
                    GoTo labl2
                End If

                ' Only a supplier different from the previous row's supplier adds a row;
                ' consecutive lines from the same supplier under one product are dropped and do
                ' not count toward the limit.
                If msup <> msup1 Then
                    ' Caps rows per product at MOrder. With the default 5, the product row plus up
                    ' to four more supplier rows (Flag 1 to 4 pass, 5 stops).
                    If Val(Flag) < Val(MOrder) Then
                        dRow(1) = dtCust1.Rows(mRow).Item("Supplier")

                        dRow(2) = Format(dtCust1.Rows(mRow).Item("Pnet"), "########0.00")

                        dRow(3) = Format(dtCust1.Rows(mRow).Item("Prate"), "########0.00")
                        dRow(4) = Format(dtCust1.Rows(mRow).Item("Mrp"), "########0.00")
                        dRow(5) = Format(dtCust1.Rows(mRow).Item("Discper"), "########0.00")
                        dRow(6) = Format(dtCust1.Rows(mRow).Item("DisAmt"), "########0.00")

                        If IsDBNull(dtCust1.Rows(mRow).Item("Taxper")) = False Then
                            dRow(7) = dtCust1.Rows(mRow).Item("Taxper")
                        End If

                        dRow(8) = Format(dtCust1.Rows(mRow).Item("TaxAmt"), "########0.00")
                        If IsDBNull(dtCust1.Rows(mRow).Item("Scheme")) = False Then
                            dRow(9) = dtCust1.Rows(mRow).Item("Scheme")
                        End If
                        If IsDBNull(dtCust1.Rows(mRow).Item("Excise")) = False Then
                            dRow(10) = Format(dtCust1.Rows(mRow).Item("Excise"), "########0.00")
                        End If
                        If IsDBNull(dtCust1.Rows(mRow).Item("Lot")) = False Then
                            dRow(11) = Format(dtCust1.Rows(mRow).Item("Lot"), "########0.00")
                        End If
                        Flag += 1
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                    End If
                End If
' Both branches meet here to remember this row's product and supplier for the next comparison.
labl2:
                mpro = dtCust1.Rows(mRow).Item("Product")
                msup1 = dtCust1.Rows(mRow).Item("Supplier")
                mcol += 1
            Next mRow
        End If

        ' Every written row is followed by a fresh empty row, so the last row is always that
        ' unused one; it is removed here. With no data, this removes the leading blank row
        ' instead.
        dtMain.Rows.RemoveAt(dtMain.Rows.Count - 1)

        ' One blank row is appended at the bottom, so an empty result still shows a single blank
        ' line.
        dRow = dtMain.NewRow
        dtMain.Rows.Add(dRow)


        ' Clearing DataSource first makes the grid rebuild its columns from the new table.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        ' Column widths and alignments are set by index, which matches the order the columns were
        ' added to dtMain.
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 80
        myform.dg.Columns(3).Width = 80
        myform.dg.Columns(4).Width = 80
        myform.dg.Columns(5).Width = 80
        myform.dg.Columns(6).Width = 80
        myform.dg.Columns(7).Width = 80
        myform.dg.Columns(8).Width = 80
        myform.dg.Columns(9).Width = 80
        myform.dg.Columns(10).Width = 80
        myform.dg.Columns(11).Width = 80

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' The tax column is left-aligned and keeps its default header alignment, since its values
        ' are copied unformatted.
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight


        myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(8).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Dim myval() As String
        Dim vfcol As Integer
        Dim vfrow As Integer


        ' Entries are replayed after binding because grid rows only exist once DataSource is set.
        ' Row indices from dtMain line up with dg rows in the order they were added.
        For i As Integer = 0 To Myarray.Count - 1
            myval = Myarray(i).ToString.Split(":")
            vfcol = Val(myval(0))
            vfrow = Val(myval(1))
            ' Only "Y" entries are added in this method; the first field is the row index and the
            ' second the column index, despite the variable names.
            If myval(2) = "BY" Then
                DrLs = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(vfcol).Cells(vfrow).Style.font = DrLs
                myform.dg.Rows(vfcol).Cells(vfrow).Style.backcolor = Color.Yellow
            ElseIf myval(2) = "B" Then
                DrLs = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(vfcol).Cells(vfrow).Style.font = DrLs
            ElseIf myval(2) = "Y" Then
                myform.dg.Rows(vfcol).Cells(vfrow).Style.backcolor = Color.Yellow
            ElseIf myval(2) = "I" Then
                DrLs = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(vfcol).Cells(vfrow).Style.font = DrLs
            End If
        Next

        ' The selection form is released only on this path. An early Exit Sub above closes the
        ' connection but skips the other steps.
        dtCust1.Dispose()
        dbconobj.Close()
        SK_FrmCusparty.Close()

        ' Drops only this local reference; the form itself stays open with the bound grid.
        frm123 = Nothing


        ' Ends the progress display opened before the query, after the grid is fully styled.
        Call JK_CloseProgressbar()

    End Sub

End Class
