Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportEssNet
    ''' <summary>
    ''' Builds a grid listing, for each company and product, up to P_Nbest suppliers ranked by
    ''' margin percentage. Each cell reads "Supplier [MRP-net-margin%]". Source rows come from
    ''' purchases, transfers-in or both, picked by P_Rtype within cddt1 to cddt2. The table is bound
    ''' to myform.dg, and company header rows are styled from aryta.
    ''' </summary>
    Public Sub SK_SupplierWisePurNetSummarySub(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal P_Nbest As Double, ByVal P_Rtype As Integer, ByVal P_Sl As Integer, ByVal P_TCOMP As String, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' While this is in effect, any runtime error in a statement is passed over and execution
        ' moves on to the next statement instead of leaving the method.
        On Error Resume Next
        Dim conn As New OleDb.OleDbConnection
        conn.ConnectionString = constring
        conn.Open()
        Dim da As New OleDb.OleDbDataAdapter
        Dim dtsub As New DataTable
        Dim dtdt As New DataTable
        Dim dsub As DataRow
        Dim dsubtot As DataRow
        Dim strsql As String = String.Empty
        Dim strsql1 As String
        Dim strsql2 As String
        Dim strsql3 As String
        Dim i, sno As Integer

        Dim sup As String = ""
        Dim ocomp As String = ""
        Dim oprd As String = ""
        Dim oimpr As String = ""
        Dim spsup As String = ""
        Dim sppro As String = ""
        Dim CMP As String = ""
        Dim strExpense As String = "", strTSupplier As String = ""
        Dim prdval As Double
        Dim suppval As Double
        Dim newval As Double
        Dim cells As Double
        Dim n As Double
        Dim vitm As Integer, hitm As Integer
        Dim hfont As Font
        Dim aryta As New ArrayList
        Dim lctnm As String = "", firm1 As String = ""
        Dim mprt As Double
        Dim vchno As String = "", vchdt As String = ""
        Dim FilterString As String = ""
        Dim pr1 As Double
        Dim pp2 As String = "", ar2 As String

        myform.lblGSTR.text = "Supplier Wise Pur Net Summary Report From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
        myform.text = "Supplier Wise Purchase Net Summary"
        myform.show()

        ' Only the local parameter is replaced, because dtMain is ByVal. The caller sees the new
        ' table only through myform.dg.DataSource.
        dtMain = Nothing
        dtMain = New DataTable

        ' Column 0 holds company headers and product names. Columns 1 to P_Nbest each hold one
        ' ranked supplier entry.
        dtMain.Columns.Add(New DataColumn("COMPANY/PRODUCT NAME", GetType(String)))
        sno = 0
        ' For example, P_Nbest = 3 gives SUPPLIER1 to SUPPLIER3, so the table has four columns in
        ' all.
        Do Until sno = P_Nbest
            dtMain.Columns.Add(New DataColumn("SUPPLIER" & (sno + 1) & "  [MRP - P.NET - MARGIN %]"))
            sno = sno + 1
        Loop

        ' pp2 and ar2 are correlated subqueries. They give the largest MRP-minus-net-rate gap for
        ' the outer row's product and supplier, from purchases and from transfers-in respectively,
        ' within the same date range.
        pp2 = "Select Max(Purchasedetail.Mrp - Purchasedetail.Netrate) From Purchase INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno Where Purchasedetail.Pno1 = Product.Pno1 And Purchase.Pcode = Party.Pcode And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null And Purchase.Sdate Between ? And ?"
        ar2 = "Select Max(Transferindetail.Mrp - Transferindetail.Netrate) From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno Where Transferindetail.Pno1 = Product.Pno1 And Transferin.Pcode = Party.Pcode And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null And Transferin.Sdate Between ? And ?"
        ' This leg has no date placeholder, so it adds no parameters. Its filter admits only
        ' products whose Pno1 evaluates to zero.
        strsql1 = "SELECT Distinct party_1.pname As Company , product.pname As Product, party.pname As Supplier, Last(Purchase.Invno) As Invno,Last(purchasedetail.netrate) As Netrate, Last(purchasedetail.mrp) As Mrp,(Last(purchasedetail.mrp)-Last(purchasedetail.netrate)) As Pnet FROM (((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1) INNER JOIN party AS party_1 ON product.company = party_1.pcode Where Val(Product.Pno1) = '0' GROUP BY party_1.pname, product.pname, party.pname,Purchase.Invno,purchasedetail.netrate, purchasedetail.mrp"
        ' P_TCOMP is pasted into IN (...) as it stands, so it must already be a comma-separated
        ' list of quoted company names. A row is kept only when its gap is at least both the
        ' purchase maximum and the transfer maximum, with 0 used when a maximum is null.
        strsql2 = "SELECT Distinct party_1.pname As Company, product.pname As Product, party.pname As Supplier, Last(Purchase.Invno) As Invno,Last(purchasedetail.netrate) As Netrate, Last(purchasedetail.mrp) As Mrp,(Last(purchasedetail.mrp)-Last(purchasedetail.netrate)) As Pnet FROM (((purchase INNER JOIN purchasedetail ON purchase.sno = purchasedetail.sno) INNER JOIN party ON purchase.pcode = party.pcode) INNER JOIN product ON purchasedetail.pno1 = product.pno1) INNER JOIN party AS party_1 ON product.company = party_1.pcode " &
                    "Where ltrim(rtrim(party_1.pname)) In (" & P_TCOMP & ") And (Purchasedetail.Mrp - Purchasedetail.Netrate) >= (iif((" & pp2 & ")<>null,(" & pp2 & "),0)) And (Purchasedetail.Mrp - Purchasedetail.Netrate) >= (iif((" & ar2 & ")<>null,(" & ar2 & "),0)) And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null And Purchase.Pcode Is Not Null And Purchase.Sdate Between ? And ? GROUP BY party_1.pname, product.pname, party.pname,Purchase.Invno, purchasedetail.netrate, purchasedetail.mrp"
        ' Same shape as strsql2 but over transfers-in. It embeds pp2 and ar2 twice each, so it
        ' carries five date placeholders, just as strsql2 does.
        strsql3 = "SELECT Distinct party_1.pname As Company,product.pname As Product,party.pname As Supplier,Last(Transferin.Invno) As Invno,Last(Transferindetail.netrate) As Netrate,Last(Transferindetail.mrp) As Mrp,(Last(Transferindetail.mrp)-Last(Transferindetail.netrate)) As Pnet FROM (((Transferin INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno) INNER JOIN party ON Transferin.pcode = party.pcode) INNER JOIN product ON Transferindetail.pno1 = product.pno1) INNER JOIN party AS party_1 ON product.company = party_1.pcode " &
                  " Where ltrim(rtrim(party_1.pname)) In (" & P_TCOMP & ") And (Transferindetail.Mrp - Transferindetail.Netrate) >= (iif((" & pp2 & ")<>null,(" & pp2 & "),0)) And (Transferindetail.Mrp - Transferindetail.Netrate) >= (iif((" & ar2 & ")<>null,(" & ar2 & "),0)) And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null And Transferin.Pcode Is Not Null And Transferin.Sdate Between ? And ? GROUP BY party_1.pname, product.pname, party.pname,Transferin.Invno, Transferindetail.netrate, Transferindetail.mrp"
        ' Type 1 uses purchases, 2 uses transfers-in and 3 uses both. Any other value leaves
        ' strsql empty. Rows come out sorted so each company, then product, then supplier is
        ' contiguous, with Pnet ascending inside a supplier.
        If P_Rtype = 1 Then
            strsql = strsql1 & " UNION " & strsql2 & " Order By Company,Product,Supplier,Pnet"
        ElseIf P_Rtype = 2 Then
            strsql = strsql1 & " UNION " & strsql3 & " Order By Company,Product,Supplier,Pnet"
        ElseIf P_Rtype = 3 Then
            strsql = strsql1 & " UNION " & strsql2 & " UNION " & strsql3 & " Order By Company,Product,Supplier,Pnet"
        End If

        ' OleDb placeholders are positional, so the date pairs must be added in text order. UBound
        ' of the split counts occurrences: type 1 or 2 has 5 pairs (10 parameters), and type 3 has
        ' 10 pairs (20 parameters).
        da = New OleDb.OleDbDataAdapter(strsql, conn)
        ' Each "Between ? And ?" in strsql, pp2 and ar2 included, takes the period's first and last day.
        For k As Integer = 1 To UBound(Split(strsql, "Between ? And ?"))
            da.SelectCommand.Parameters.AddWithValue("?", cddt1)
            da.SelectCommand.Parameters.AddWithValue("?", cddt2)
        Next
        da.Fill(dtsub)
        Dim rows As Integer = dtsub.Rows.Count
        ' The progress bar stays open for the whole build and is closed at the end of the method.
        JK_ShowProgressbar("Supplier Wise Purchase Net Report", "Preparing...", myform, 0, 0, "")
        i = 0

        Dim Rws As Integer = 0
        If rows > 0 Then
            For Each dsub In dtsub.Rows
                ' Rows with MRP of zero or less are skipped. This also guarantees the margin
                ' division below never divides by zero.
                If dsub("Mrp") > 0 Then
                    oimpr = dsub("Company")
                    ' A new company starts a group. Every branch below adds a blank separator row
                    ' exactly when vitm > 0, and vitm counts the previous company's product rows.
                    ' So the first company gets no separator.
                    If oimpr <> ocomp Then
                        If hitm = 1 Then
                            If vitm = 1 Then
                                Rws = dtMain.Rows.Count
                                dsubtot = dtMain.NewRow
                                dtMain.Rows.Add(dsubtot)
                            End If
                            If vitm > 1 Then
                                Rws = dtMain.Rows.Count
                                dsubtot = dtMain.NewRow
                                dtMain.Rows.Add(dsubtot)
                            End If
                        Else
                            If vitm > 0 Then
                                Rws = dtMain.Rows.Count
                                dsubtot = dtMain.NewRow
                                dtMain.Rows.Add(dsubtot)
                                i = i + 1
                            End If
                        End If
                        ' The first header added becomes row 0. Its columns 1 onward double as
                        ' scratch storage for the current product's ranked margins.
                        Rws = dtMain.Rows.Count
                        dsubtot = dtMain.NewRow
                        dtMain.Rows.Add(dsubtot)
                        dtMain.Rows(Rws).Item(0) = dsub("Company")
                        ' Each entry has the form "row:column:style". The row index is taken at
                        ' insertion time and matches the grid row once dtMain is bound.
                        aryta.Add((dtMain.Rows.Count - 1).ToString & ":0:BY")
                        ' hitm = 2 makes the next product check add a fresh row, so the product
                        ' never overwrites the company header.
                        vitm = 0 : oprd = "" : sup = "" : spsup = "" : sppro = "" : hitm = 2
                        For l As Integer = 1 To dtMain.Columns.Count - 1
                            dtMain.Rows(Rws).Item(l) = ""
                        Next
                    End If
                    ocomp = dsub("Company")
                    oprd = dsub("Product")
                    ' A new product gets its own row. Its name goes in column 0 and its supplier
                    ' cells are emptied. Its ranking slots in row 0 are reset to 0 so that earlier
                    ' products' margins cannot push it out.
                    If oprd <> sup Then
                        If hitm > 0 Then
                            Rws = dtMain.Rows.Count
                            dsubtot = dtMain.NewRow
                            dtMain.Rows.Add(dsubtot)
                            vitm = vitm + 1
                        End If
                        dtMain.Rows(Rws).Item(0) = dsub("Product")
                        For m As Integer = 1 To dtMain.Columns.Count - 1
                            dtMain.Rows(0).Item(m) = 0
                            dtMain.Rows(Rws).Item(m) = ""
                        Next
                        ' sno counts how many ranking slots are filled for this product, capped at
                        ' P_Nbest.
                        sno = 0 : spsup = "" : sppro = "" : hitm = 0
                    End If
                    spsup = dsub("Supplier")
                    ' Suppliers are compared ignoring case and surrounding spaces. Only the first
                    ' row of a run for the same supplier is ranked, which is its smallest Pnet
                    ' given the sort order.
                    If LTrim(RTrim(UCase(spsup))) <> LTrim(RTrim(UCase(sppro))) Then
                        hitm = hitm + 1
                        ' By default the entry goes into the next free slot. Once all P_Nbest
                        ' slots are used it is dropped (n = 0) unless it beats a stored margin
                        ' below.
                        If Val(sno) < Val(P_Nbest) Then
                            n = sno + 1
                        Else
                            n = 0
                        End If
                        pr1 = 0
                        ' Format returns text rounded to two decimals, and assigning it to a
                        ' Double converts it back. Concatenated later, whole values appear without
                        ' decimals, for example "120" rather than "120.00".
                        prdval = Format(dsub("Netrate"), "########0.00")
                        mprt = Format(dsub("Mrp"), "########0.00")
                        newval = Val(mprt) - Val(prdval)
                        newval = Format(Val(newval), "########0.00")
                        ' Worked example: MRP 120 and net rate 90 give a gap of 30 and a margin of
                        ' 30 / 120 * 100 = 25.00. A gap of zero or less is stored as the margin
                        ' itself.
                        If Val(newval) > 0 Then
                            pr1 = Val(newval) / Val(mprt) * 100
                            pr1 = Format(Val(pr1), "########0.00")
                        Else
                            pr1 = newval
                        End If

                        ' Row 0 keeps margins in descending order. The first slot holding a
                        ' smaller margin is where the new entry goes, and the slots after it shift
                        ' right. Empty slots hold 0, so a positive margin always lands in a slot
                        ' while any remain.
                        For l As Integer = 1 To dtMain.Columns.Count - 1
                            suppval = 0
                            suppval = dtMain.Rows(0).Item(l)
                            If Val(suppval) < Val(pr1) Then
                                cells = Val(P_Nbest)
                                ' The shift runs from the right end down to l, moving both the
                                ' text row and the margin row. The value in the last slot falls
                                ' off. For example, with stored [25, 10, 0], a new 15 gives [25,
                                ' 15, 10].
                                For intrc As Double = cells To l Step -1
                                    If intrc < Val(P_Nbest) Then
                                        dtMain.Rows(Rws).Item(CInt(intrc + 1)) = dtMain.Rows(Rws).Item(CInt(intrc))
                                        dtMain.Rows(0).Item(CInt(intrc + 1)) = dtMain.Rows(0).Item(CInt(intrc))
                                    End If
                                Next
                                n = l
                                Exit For
                            End If
                        Next
                        ' n stays 0 only when every slot is full and no stored margin is lower, so
                        ' the supplier is left out.
                        If Val(n) > 0 Then
                            dtMain.Rows(Rws).Item(CInt(n)) = dsub("Supplier") & " [" & mprt & "-" & prdval & "-" & pr1 & "]"
                            dtMain.Rows(0).Item(CInt(n)) = Val(pr1)
                        End If
                        If Val(sno) < Val(P_Nbest) Then
                            sno = sno + 1
                        End If
                    End If
                    sppro = dsub("Supplier")
                    sup = dsub("Product")
                End If
            Next
        End If
        ' Once every row is placed, the scratch margins are wiped from row 0 so the first company
        ' header shows only its name.
        For i = 1 To dtMain.Columns.Count - 1
            dtMain.Rows(0).Item(i) = ""
        Next
        ' A trailing empty row is appended after the last product.
        dsubtot = dtMain.NewRow
        dtMain.Rows.Add(dsubtot)
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 220
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim st As String(), Tr As Integer, Tc As Integer
        Dim h As Integer
        ' Style codes are BY (bold with yellow background), B (bold only), Y (yellow only) and I
        ' (italic). This method only records BY, for company headers.
        For h = 0 To aryta.Count - 1
            st = aryta.Item(h).ToString.Split(":")
            Tr = Val(st(0))
            Tc = Val(st(1))
            If st(2) = "BY" Then
                hfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Tr).Cells(Tc).Style.font = hfont
                myform.dg.Rows(Tr).Cells(Tc).Style.backcolor = Color.Yellow
            ElseIf st(2) = "B" Then
                hfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Tr).Cells(Tc).Style.font = hfont
            ElseIf st(2) = "Y" Then
                myform.dg.Rows(Tr).Cells(Tc).Style.backcolor = Color.Yellow
            ElseIf st(2) = "I" Then
                hfont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(Tr).Cells(Tc).Style.font = hfont
            End If
        Next
        dtsub.Dispose()
        ' The connection is closed only after the grid has been filled and styled, since the data
        ' no longer depends on it.
        conn.Close()
        SK_FrmCusparty.Close()
        ' This only clears the local reference. The form stays open, showing the bound grid.
        myform = Nothing
        JK_CloseProgressbar()

    End Sub
    
End Class
