' Builds a supplier-by-supplier summary for a chosen date range and shows it as a two-column grid
' on myform. JK_LoadCusparty is called first, and the ticks on SK_FrmCusparty's two grids then set
' which source tables count (PrFlag) and which suppliers are covered (str_In). Two product-wide
' tables, dt_C and dt_P, are loaded once and give every supplier's rank per product. Each selected
' supplier with activity then gets a block of dtMain rows: totals, counts of second-to-fifth
' ranks, products only it handles, a best-price product list in column 0 and a single-supplier
' list with margins in column 1. One OleDb connection serves every query, dt_A is cleared after
' each use, and a True result from JK_ReSetProgressbar ends the run early; at the end dtMain is
' bound to the grid and the cells listed in lineary are styled.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    ''' <summary>
    ''' P_Dt1 and P_Dt2 are pasted into every query between # signs, so they must already be date
    ''' text the provider reads as a # date literal. myform is typed Object, so lblGSTR, text, show
    ''' and dg are resolved late, at run time.
    ''' </summary>
    Sub ar_SupplierWiseProductReport_210320(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String _
                                , Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        'MyReport-0333 Supplierwise Product Report (25-03-2021)
        On Error Resume Next
        ' Loop index used only to zero NopAry inside each supplier's block.
        Dim NopIdx As Object
        ' The same open connection runs every query in the method; each early exit closes it
        ' first, and the end of the method disposes it.
        Dim cn As New OleDbConnection
        cn.ConnectionString = constring
        cn.Open()
        Dim Rw As Integer
        ' Receives one row per selected supplier with all its totals; the main loop walks it row
        ' by row.
        Dim dt As New DataTable
        ' Scratch table reused for four queries per supplier; each use ends with Clear, because
        ' Fill appends and Rows.Count is read as a result.
        Dim dt_A As New DataTable
        ' Filled once before the supplier loop and shared by every supplier's ranking pass (lines
        ' with MRP above zero).
        Dim dt_C As New DataTable
        ' Filled once as well, for the ranking pass over lines whose MRP is zero or less.
        Dim dt_P As New DataTable
        Dim da As New OleDbDataAdapter
        Dim dr As DataRow

        Dim Font As Font
        ' Holds "row:column:style" strings that name dtMain cells to style once the grid is bound;
        ' row numbers are dtMain indexes taken as rows are added.
        Dim lineary As New ArrayList
        '------------FORM Definition------------
        Dim Mainstr1 As String
        Dim Mainstr2 As String
        Dim MainUnion As String
        Dim Detailstr1 As String
        Dim Detailstr2 As String
        Dim DetailUnion As String

        ' These first configure the selection form; inside the loop Param0str1, Param2 and Param4
        ' are reused for SQL fragments and product names.
        Dim Param0str1 As String = ""
        Dim Param1 As String = ""
        Dim Param2 As String = ""
        Dim Param3 As String = ""
        Dim Param4 As String = ""
        Dim Param5 As String = ""
        Dim Param6 As String = ""
        Dim Param7 As String = ""

        Dim PrFlag As Integer
        Dim I1, I2, I3, I4, J1 As Integer
        Dim str_In As String = ""
        Dim str1, str2, strm As String
        Dim strNp As String = ""
        Dim strGRs As String = ""
        Dim Mrg As String = ""
        Dim Np As String = ""
        Dim Grs As String = ""
        Dim OS1 As String = ""
        Dim OS2 As String = ""
        Dim OS As String = ""
        Dim SrNo1, SrNo2, SrNo3 As Integer
        Dim sCount1 As String = ""
        Dim mStr1 As String = ""
        Dim mStr2 As String = ""
        Dim mStrM As String = ""
        Dim Db As String
        Dim Pd As String
        Dim NP1 As Double
        Dim NP2 As Double
        Dim GR1 As Integer
        Dim GR2 As Integer
        Dim NOP As Integer
        Dim Frstr As String = ""
        Dim Sscode As String = ""
        Dim NopUnq As String = ""
        Dim Nop1, Nop2, Nop3, Nop4 As Integer
        Dim BestRow, UnqRow As Integer
        Dim Mrp As Double
        Dim Pnet As Double
        Dim iRow As Integer
        Dim iDiff As Double
        ' Serves two roles: the comma list of product codes in the ranking passes, then the margin
        ' text of the unique-product list.
        Dim StrDiff As String = Nothing
        Dim Pparam As String = String.Empty
        Dim iCnt As Integer = 0
        ' Settings for the JK_LoadCusparty call; Param4 selects parties flagged as suppliers
        ' ordered by name, with Param5 supplying matching headings.
        Param0str1 = "|SL|PURCHASE,TRANSFERIN"
        Param1 = "Select"
        Param2 = "1000"
        Param3 = "1"
        Param4 = "Select Pname,pcode From Party Where Supplier = true order by pname"
        Param5 = "Party Name,Pcode"
        Param6 = "2500,1000"
        Param7 = "1"

        If Rw > 0 Then
            For iCnt = 0 To dt.Rows.Count - 1
                Param4 = "Select * From Party Where Supplier = true Order By Pname"
                Param5 = "Party Name,Pcode"
                iCnt = iCnt + 1
            Next
        End If
        Pparam = "Invoice Type Party Wise Selection"
        ' Everything after this reads SK_FrmCusparty's grids, and that form is closed only at the
        ' very end of the method.
        JK_LoadCusparty(Param0str1, 1, Param1, Param2, Param3, 1, cn, 0, "", "", Param4, 0, Param5, Param6, Param7, 1, cn, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", Pparam)

        ' A closed selection form ends the run with no report, after closing the connection.
        If SK_FrmCusparty.JK_Close = True Then cn.Close() : Exit Sub
        ' PrFlag drives every later choice: 1 uses only the Purchase tables, 2 only Transferin, 3
        ' both. Row 0 alone gives 1, row 1 alone gives 2, both or neither give 3.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                PrFlag = 3
            Else
                PrFlag = 1
            End If
        Else
            If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                PrFlag = 2
            Else
                PrFlag = 3
            End If
        End If


        ' sCount1 is used as a flag here. It stays 0 when no supplier is ticked, so the next loop
        ' takes every supplier. It becomes 5 when at least one is ticked, so only ticked ones are
        ' taken.
        sCount1 = 0
        For I1 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(I1).Cells(0).Value = True Then
                sCount1 = 5
                Exit For
            End If
        Next
        ' Each taken supplier's column 2 value is quoted and joined with commas. Example: ticked
        ' rows with codes 12 and 40 give "'12','40'", which becomes the In list of the supplier
        ' query. With no rows in the grid, str_In stays empty.
        For I1 = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If sCount1 = 0 Or SK_FrmCusparty.DataGridView2.Rows(I1).Cells(0).Value = True Then
                If str_In = "" Then
                    str_In = "'" & SK_FrmCusparty.DataGridView2.Rows(I1).Cells(2).Value & "'"
                Else
                    str_In = str_In & ",'" & SK_FrmCusparty.DataGridView2.Rows(I1).Cells(2).Value & "'"
                End If
            End If
        Next
        ' The heading shows the dates held in JK_ModCommonForAll, formatted dd/MM/yy.
        myform.lblGSTR.text = "Supplier Wise Product Report From : " & Format(JK_ModCommonForAll.cdt1, "dd/MM/yy") & " To " & Format(JK_ModCommonForAll.cdt2, "dd/MM/yy")
        myform.text = "Supplier Wise Supplier Summary"
        myform.show()
        JK_ShowProgressbar("Supplier Summary Report", "Preparing...", myform, 0, 0, "")
        ' Each row is one product, supplier and price pair from purchases, with the discount
        ' percent off MRP as Pnet. Example: MRP 100 and net rate 80 give Pnet 20. Lines with a
        ' zero MRP or rate are left out, which also keeps the division away from zero.
        str1 = "SELECT Purchasedetail.pno1 As Pno1, ((Purchasedetail.mrp-Purchasedetail.Netrate)/Purchasedetail.mrp*100) AS Pnet, Purchase.pcode As Pcode FROM Purchase" _
                & " INNER JOIN Purchasedetail ON Purchase.sno = Purchasedetail.sno Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                & " And Purchasedetail.mrp > (0) And Purchasedetail.Netrate > (0)" _
                & " GROUP BY Purchasedetail.pno1, Purchase.pcode, Purchasedetail.mrp, Purchasedetail.netrate"
        str2 = "SELECT Transferindetail.pno1 As Pno1, ((Transferindetail.mrp-Transferindetail.Netrate)/Transferindetail.mrp*100) AS Pnet, Transferin.pcode As Pcode FROM Transferin" _
               & " INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
               & " And Transferindetail.mrp > (0) And Transferindetail.Netrate > (0)" _
               & " GROUP BY Transferindetail.pno1, Transferin.pcode, Transferindetail.mrp, Transferindetail.netrate"
        ' This union always reads both purchase and transfer-in tables, whatever PrFlag is.
        ' Ordering by Pno1, then Pnet descending, puts each product's rows together with the
        ' largest discount first, which the ranking pass needs.
        strm = str1 & " UNION " & str2 & " Order By Pno1,Pnet DESC"
        da.SelectCommand = New OleDbCommand(strm, cn)
        da.Fill(dt_C)

        '*****************************************************Minimum MRP-PNET
        mStr1 = "SELECT Purchasedetail.pno1 As Pno1, Purchasedetail.netrate As Pnet, Purchase.pcode As Pcode FROM Purchase" _
               & " INNER JOIN Purchasedetail ON Purchase.sno = Purchasedetail.sno Where Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
               & " And Purchasedetail.mrp <= (0)" _
               & " GROUP BY Purchasedetail.pno1, Purchasedetail.netrate, Purchase.pcode, Purchasedetail.mrp"
        ' Lines without an MRP cannot give a percent, so these carry the raw net rate as Pnet.
        ' Ordering Pnet ascending puts the lowest rate first in each product group, the mirror of
        ' dt_C's order.
        mStr2 = "SELECT Transferindetail.pno1 As Pno1, Transferindetail.netrate As Pnet, Transferin.pcode As Pcode FROM Transferin" _
                & " INNER JOIN Transferindetail ON Transferin.sno = Transferindetail.sno Where Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                & " And Transferindetail.mrp <= (0)" _
                & " GROUP BY Transferindetail.pno1, Transferindetail.netrate, Transferin.pcode, Transferindetail.mrp"
        mStrM = mStr1 & " UNION " & mStr2 & " Order By Pno1,Pnet"
        da.SelectCommand = New OleDbCommand(mStrM, cn)
        da.Fill(dt_P)

        '**************************************************************************************

        dtMain = Nothing
        ' dtMain is a ByVal parameter, so this new table reaches the screen through the grid
        ' binding at the end, not through the caller's variable.
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("BEST PRODUCT [MRP-PNET]", GetType(String)))
        dtMain.Columns.Add(New DataColumn("UNIQUE PRODUCT [MRP-PNET-MARGIN %]", GetType(String)))

        ' sCount1, strNp, Mrg, Np, Grs and strGRs now hold SQL text. The aliases they get in the
        ' query below do not match the VB variables that later read them: column NP1 is the
        ' purchase line count, and GR1 is the purchase gross sum.
        sCount1 = "Select Count(Purchase.Sno) From Purchase Where Purchase.Pcode = Party.Pcode And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        strNp = "Select Count(Transferin.Sno) From Transferin Where Transferin.Pcode = Party.Pcode And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        Mrg = "Select Count(Purchasedetail.Pno1) From Purchase INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno Where Purchase.Pcode = Party.Pcode And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        Np = "Select Count(Transferindetail.Pno1) From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno Where Transferin.Pcode = Party.Pcode And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        Grs = "Select Sum(Purchase.Gross) From Purchase Where Purchase.Pcode = Party.Pcode And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        strGRs = "Select Sum(Transferin.Gross) From Transferin Where Transferin.Pcode = Party.Pcode And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        Db = "Select Sum(Debit.Gross) From Debit Where Debit.Pcode = Party.Pcode And Debit.Creditdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        Pd = "Select Sum(Voucherdetail.dramount) From Voucherdetail Where Voucherdetail.Pcode = Party.Pcode And Voucherdetail.Mdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        OS1 = "Select Sum(Purchase.Gross - Purchase.Paid) From Purchase Where Purchase.Pcode = Party.Pcode And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        OS2 = "Select Sum(Transferin.Gross - Transferin.Paid) From Transferin Where Transferin.Pcode = Party.Pcode And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
        ' Each scalar subquery is correlated to Party.Pcode, so a single row per supplier carries
        ' every count and sum. A sum over no rows comes back Null and is read as 0 below. Only
        ' parties whose Val(Pcode) appears in str_In are returned, ordered by name.
        OS = "Select Party.Pcode As Pcode,Party.Pname As Party," _
             & "(" & sCount1 & ") As Nb1," _
             & "(" & strNp & ") As Nb2," _
             & "(" & Mrg & ") As NP1," _
             & "(" & Np & ") As NP2," _
             & "(" & Grs & ") As GR1," _
             & "(" & strGRs & ") As GR2," _
             & "(" & Db & ") As Db," _
             & "(" & Pd & ") As Pd," _
             & "(" & OS1 & ") As OS1," _
             & "(" & OS2 & ") As OS2" _
             & " From Party" _
             & " Where Val(Party.Pcode) In " & "(" & str_In & ")" _
             & " Order By Party.Pname"
        da.SelectCommand = New OleDbCommand(OS, cn)
        da.Fill(dt)

        iCnt = 0
        ' An empty first row sits above the first supplier's block.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        If dt.Rows.Count > 0 Then
            For I1 = 0 To dt.Rows.Count - 1
                ' The progress bar is polled for each supplier; when it returns True, the
                ' connection is closed and the method returns before the grid is bound.
                If JK_ReSetProgressbar("Supplier Summary Report", "Preparing...") = True Then cn.Close() : Exit Sub

                NOP = 0
                ' I2 keeps the supplier code for all the per-supplier queries and both ranking
                ' passes; a Null code becomes 0.
                If Not IsDBNull(dt.Rows(I1)("Pcode")) Then
                    I2 = dt.Rows(I1)("Pcode")
                Else
                    I2 = 0
                End If

                If Not IsDBNull(dt.Rows(I1)("Nb1")) Then
                    NP1 = dt.Rows(I1)("Nb1")
                Else
                    NP1 = 0
                End If

                If Not IsDBNull(dt.Rows(I1)("Nb2")) Then
                    NP2 = dt.Rows(I1)("Nb2")
                Else
                    NP2 = 0
                End If

                ' Db and Pd, which held SQL text, now hold this supplier's debit-note and payment
                ' totals, used both in the activity test and in the report rows.
                If Not IsDBNull(dt.Rows(I1)("Db")) Then
                    Db = dt.Rows(I1)("Db")
                Else
                    Db = 0
                End If

                If Not IsDBNull(dt.Rows(I1)("Pd")) Then
                    Pd = dt.Rows(I1)("Pd")
                Else
                    Pd = 0
                End If

                ' NOP adds invoice counts for the chosen sources to the debit and payment totals,
                ' only to test for any activity. Example: PrFlag 3, Nb1 2, Nb2 0, Db 0, Pd 0 gives
                ' NOP 2, so a block is built. All zeros add no rows for this supplier.
                If PrFlag = 1 Then
                    NOP = Val(NP1) + Val(Db) + Val(Pd)
                End If
                If PrFlag = 2 Then
                    NOP = Val(NP2) + Val(Db) + Val(Pd)
                End If
                If PrFlag = 3 Then
                    NOP = Val(NP1) + Val(NP2) + Val(Db) + Val(Pd)
                End If
                If Val(NOP) > 0 Then

                    ' sCount1 now holds the invoice count shown as NO OF PURCHASES.
                    If PrFlag = 1 Then
                        sCount1 = Val(NP1)
                    End If
                    If PrFlag = 2 Then
                        sCount1 = Val(NP2)
                    End If
                    If PrFlag = 3 Then
                        sCount1 = Val(NP1) + Val(NP2)
                    End If
                    ' GR1 and GR2 get the detail-line counts (columns NP1 and NP2), and Mrg sums
                    ' them for NO OF PRODUCTS. A DBNull gives an empty ToString, so Null reads as
                    ' 0.
                    If dt.Rows(I1)("NP1").ToString <> "" Then
                        GR1 = dt.Rows(I1)("NP1")
                    Else
                        GR1 = 0
                    End If

                    If dt.Rows(I1)("NP2").ToString <> "" Then
                        GR2 = dt.Rows(I1)("NP2")
                    Else
                        GR2 = 0
                    End If
                    If PrFlag = 1 Then
                        Mrg = Val(GR1)
                    End If
                    If PrFlag = 2 Then
                        Mrg = Val(GR2)
                    End If
                    If PrFlag = 3 Then
                        Mrg = Val(GR1) + Val(GR2)
                    End If

                    ' NP1 and NP2 are reused for the gross sums (columns GR1 and GR2) feeding Grs.
                    If dt.Rows(I1)("GR1").ToString <> "" Then
                        NP1 = dt.Rows(I1)("GR1")
                    Else
                        NP1 = 0
                    End If

                    If dt.Rows(I1)("GR2").ToString <> "" Then
                        NP2 = dt.Rows(I1)("GR2")
                    Else
                        NP2 = 0
                    End If
                    If PrFlag = 1 Then
                        Grs = Val(NP1)
                    End If
                    If PrFlag = 2 Then
                        Grs = Val(NP2)
                    End If
                    If PrFlag = 3 Then
                        Grs = Val(NP1) + Val(NP2)
                    End If

                    ' OS1 and OS2 are the gross-minus-paid sums for each source; OS combines them
                    ' by PrFlag for the OUTSTANDING row.
                    If dt.Rows(I1)("OS1").ToString <> "" Then
                        OS1 = dt.Rows(I1)("OS1")
                    Else
                        OS1 = 0
                    End If

                    If dt.Rows(I1)("OS2").ToString <> "" Then
                        OS2 = dt.Rows(I1)("OS2")
                    Else
                        OS2 = 0
                    End If


                    If PrFlag = 1 Then
                        OS = Val(OS1)
                    End If
                    If PrFlag = 2 Then
                        OS = Val(OS2)
                    End If
                    If PrFlag = 3 Then
                        OS = Val(OS1) + Val(OS2)
                    End If

                    ' Counts distinct products this supplier delivered in the range. With PrFlag 3
                    ' the UNION drops a product seen in both tables, so it counts once.
                    NopUnq = 0
                    Frstr = "Select Distinct Purchasedetail.Pno1 From Purchase INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno" _
                            & " Where Val(Purchase.Pcode) = '" & I2 & "' And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                    Sscode = "Select Distinct Transferindetail.Pno1 From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno" _
                             & " Where Val(Transferin.Pcode) = '" & I2 & "' And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                    strm = (Frstr & " UNION " & Sscode)

                    If PrFlag = 1 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(Frstr, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 2 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(Sscode, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 3 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(strm, cn)
                        da.Fill(dt_A)
                    End If
                    ' Rows.Count is the result; Clear readies dt_A for its next use.
                    NopUnq = dt_A.Rows.Count
                    dt_A.Clear()

                    '************************************************************UNIQUE PRODUCTS
                    StrDiff = ""
                    ' Five slots, 0 to 4, match ranking positions 0 to 4. The ranking passes never
                    ' add to slot 0, and slots 1 to 4 feed the 2ND to 5TH BEST rows.
                    Dim NopAry(4) As String

                    For NopIdx = LBound(NopAry) To UBound(NopAry)
                        NopAry(NopIdx) = 0
                    Next

                    iCnt = iCnt + 1

                    ' Ranking pass over dt_C. SrNo1 is the row's position inside its Pno1 group
                    ' and goes back to 0 when Pno1 changes, so position 0 is the largest discount.
                    ' For the current supplier, a hit at position p (1 to 4) adds one to NopAry(p).
                    ' Example: Pno1 7 has rows for suppliers 3 (25%), 5 (20%) and 9 (10%);
                    ' for supplier 5 the hit is at position 1, so NopAry(1) rises by 1.
                    For I3 = 0 To dt_C.Rows.Count - 1
                        SrNo2 = dt_C.Rows(I3)("Pno1")
                        If Not SrNo2 = SrNo3 Then SrNo1 = 0
                        SrNo3 = dt_C.Rows(I3)("Pno1")
                        If dt_C.Rows(I3)("Pcode") = Val(I2) Then
                            If Val(SrNo1) > 0 And Val(SrNo1) < 5 Then
                                ' StrDiff collects the products already seen for this supplier,
                                ' including its position-0 hits. The InStr test, on whole codes
                                ' between commas, lets each product count at most once across both
                                ' the dt_C and dt_P passes.
                                If InStr(StrDiff & ",", "," & SrNo2 & ",") = 0 Then NopAry(SrNo1) = Val(NopAry(SrNo1)) + 1
                            End If
                            If Val(SrNo1) < 5 Then StrDiff = StrDiff & "," & SrNo2
                        End If
                        SrNo1 = SrNo1 + 1
                        iCnt = iCnt + 1
                    Next

                    ' Resets the group tracking so the first product group of dt_P starts at
                    ' position 0 instead of carrying on from the end of dt_C.
                    SrNo2 = 0
                    SrNo3 = 0
                    SrNo1 = 0

                    iCnt = iCnt + 1

                    ' Same counting as the dt_C pass, but over no-MRP lines, where position 0 is
                    ' the lowest net rate. StrDiff carries over, so a product already counted from
                    ' dt_C is not counted again.
                    For I3 = 0 To dt_P.Rows.Count - 1
                        SrNo2 = dt_P.Rows(I3)("Pno1")
                        If Not SrNo2 = SrNo3 Then SrNo1 = 0
                        SrNo3 = dt_P.Rows(I3)("Pno1")
                        If dt_P.Rows(I3)("Pcode") = Val(I2) Then
                            If Val(SrNo1) > 0 And Val(SrNo1) < 5 Then
                                If InStr(StrDiff & ",", "," & SrNo2 & ",") = 0 Then NopAry(SrNo1) = Val(NopAry(SrNo1)) + 1
                            End If
                            If Val(SrNo1) < 5 Then StrDiff = StrDiff & "," & SrNo2
                        End If
                        SrNo1 = SrNo1 + 1
                        iCnt = iCnt + 1
                    Next


                    ' Supplier name row; its lineary entry asks for a yellow background on column
                    ' 0 of this row.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = dt.Rows(I1)("Party")
                    lineary.Add(dtMain.Rows.Count - 1 & ":0:Y")

                    ' Metric rows follow in a fixed order, with the label in column 0 and the
                    ' value in column 1.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "NO OF PURCHASES"
                    dr(1) = Val(sCount1)

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "NO OF PRODUCTS"
                    dr(1) = Val(Mrg)

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "GROSS VALUE"
                    ' The "########0.00" pattern gives two decimals and no thousands separator.
                    ' Example: 1234.5 shows as 1234.50.
                    dr(1) = Format(Val(Grs), "########0.00")

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "NO OF UNIQUE PRODUCTS"
                    dr(1) = Val(NopUnq)

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "DEBIT NOTE MADE"
                    dr(1) = Format(Val(Db), "########0.00")

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "PAYMENT MADE"
                    dr(1) = Format(Val(Pd), "########0.00")

                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "OUTSTANDING"
                    dr(1) = Format(Val(OS), "########0.00")

                    ' Its value cell is filled later, once the best-product list has been counted;
                    ' BestRow keeps its index.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "NO OF PRODUCTS OF BEST SUPPLIER"

                    BestRow = dtMain.Rows.Count - 1
                    ' Position p is reported as the (p+1)th best, so NopAry(1) fills the 2ND BEST
                    ' row. A zero count adds no row, so block length differs between suppliers.
                    If Val(NopAry(1)) > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                        dr(0) = "NO OF PRODUCTS OF 2ND BEST SUPPLIER"
                        dr(1) = Val(NopAry(1))
                    End If

                    If Val(NopAry(2)) > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                        dr(0) = "NO OF PRODUCTS OF 3RD BEST SUPPLIER"
                        dr(1) = Val(NopAry(2))
                    End If

                    If Val(NopAry(3)) > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                        dr(0) = "NO OF PRODUCTS OF 4TH BEST SUPPLIER"
                        dr(1) = Val(NopAry(3))
                    End If

                    If Val(NopAry(4)) > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                        dr(0) = "NO OF PRODUCTS OF 5TH BEST SUPPLIER"
                        dr(1) = Val(NopAry(4))
                    End If

                    ' Like the best-supplier row, its count is filled later through UnqRow.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr(0) = "NO OF PRODUCTS FOR UNIQUE SUPPLIER"
                    UnqRow = dtMain.Rows.Count - 1

                    ' These two correlated counts look for ProdSupplier rows with a different
                    ' Pcode for the same product: Param0str1 joins on Pno1 and Param4 on Company.
                    Param0str1 = "Select Count(Product_1.Pno1) From Product As Product_1" _
                              & " INNER JOIN ProdSupplier As ProdSupplier_1 On Product_1.Pno1 = Prodsupplier_1.Pno1" _
                              & " Where Product_1.Pno1 = Product.Pno1 And ProdSupplier_1.Pcode <> (" & Val(I2) & ")"
                    Param4 = "Select Count(Product_1.Pno1) From Product As Product_1" _
                              & " INNER JOIN ProdSupplier As ProdSupplier_1 On Product_1.Company = Prodsupplier_1.Company" _
                              & " Where Product_1.Pno1 = Product.Pno1 And ProdSupplier_1.Pcode <> (" & Val(I2) & ")"
                    ' Products linked to this supplier through ProdSupplier, by Pno1 (str2) or by
                    ' Company (str1), are kept when both counts, passed through iif, equal 0. The
                    ' UNION removes products found both ways, and the count becomes Frstr.
                    str2 = "Select Distinct Product.Pno1 From Product" _
                           & " INNER JOIN Prodsupplier On Product.Pno1 = Prodsupplier.Pno1" _
                           & " Where ProdSupplier.Pcode = (" & Val(I2) & ")" _
                           & " And iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0) = (0)" _
                           & " And iif((" & Param4 & ")<>null,(" & Param4 & "),0) = (0)"
                    str1 = "Select Distinct Product.Pno1 From Product" _
                           & " INNER JOIN Prodsupplier On Product.Company = Prodsupplier.Company" _
                           & " Where ProdSupplier.Pcode = (" & Val(I2) & ")" _
                           & " And iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0) = (0)" _
                           & " And iif((" & Param4 & ")<>null,(" & Param4 & "),0) = (0)"
                    strm = (str2 & " UNION " & str1)
                    da.SelectCommand = New Data.OleDb.OleDbCommand(strm, cn)
                    da.Fill(dt_A)
                    Frstr = dt_A.Rows.Count
                    dt_A.Clear()

                    If JK_ReSetProgressbar("Supplier Summary Report", "Preparing...") = True Then cn.Close() : Exit Sub

                    ' The 2ND UNIQUE SUPPLIER row appears only when the count is above zero.
                    If Val(Frstr) > 0 Then
                        dr = dtMain.NewRow
                        dtMain.Rows.Add(dr)
                        dr(0) = "NO OF PRODUCTS FOR 2ND UNIQUE SUPPLIER"
                        dr(1) = Val(Frstr)
                    End If
                    ' Empty row separating the summary lines from the product lists below.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)

                    '**********************************************************************************2ND PART
                    str1 = "Select Max((Purchasedetail.mrp - Purchasedetail.Netrate)/Purchasedetail.mrp*100) From Purchase" _
                           & " INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno" _
                           & " Where Purchasedetail.Pno1 = Product.Pno1 And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                           & " And Purchasedetail.mrp > (0) And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null"
                    ' Per product, the purchase threshold is the largest discount percent among
                    ' lines with an MRP; iif on the next line falls back to the lowest net rate
                    ' among lines without one.
                    str2 = "Select Min(Purchasedetail.Netrate) From Purchase" _
                           & " INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno" _
                           & " Where Purchasedetail.Pno1 = Product.Pno1 And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                           & " And Purchasedetail.mrp <= (0) And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null"
                    Param0str1 = "iif((" & str1 & ")<>null,(" & str1 & "),(" & str2 & "))"

                    str1 = "Select Max((Transferindetail.mrp - Transferindetail.Netrate)/Transferindetail.mrp*100) From Transferin" _
                           & " INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno" _
                           & " Where Transferindetail.Pno1 = Product.Pno1 And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                           & " And Transferindetail.Mrp > (0) And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null"
                    str2 = "Select Min(Transferindetail.Netrate) From Transferin" _
                           & " INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno" _
                           & " Where Transferindetail.Pno1 = Product.Pno1 And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                           & " And Transferindetail.Mrp <= (0) And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null"
                    ' Param4 is the same threshold built from transfer-in lines.
                    Param4 = "iif((" & str1 & ")<>null,(" & str1 & "),(" & str2 & "))"

                    ' Purchase lines of this supplier with an MRP qualify when their discount
                    ' percent is at least both thresholds. Grouping by product name with Last
                    ' gives one row per product.
                    strm = "Select Product.Pname As Product,Last(Purchasedetail.Mrp) As Mrp,Last(Purchasedetail.Netrate) As Pnet" _
                           & " From (Purchase" _
                           & " INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno)" _
                           & " INNER JOIN Product On Purchasedetail.Pno1 = Product.Pno1" _
                           & " Where Val(Purchase.Pcode) = '" & I2 & "' And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                           & " And ((Purchasedetail.mrp - Purchasedetail.Netrate)/Purchasedetail.mrp*100) >= (iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0))" _
                           & " And ((Purchasedetail.mrp - Purchasedetail.Netrate)/Purchasedetail.mrp*100) >= (iif((" & Param4 & ")<>null,(" & Param4 & "),0))" _
                           & " And Purchasedetail.Mrp > (0) And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null" _
                           & " And Purchase.Pcode Is Not Null" _
                           & " Group By Product.Pname"
                    ' No-MRP purchase lines compare the net rate itself with the same two
                    ' thresholds.
                    Mainstr1 = "Select Product.Pname As Product,Last(Purchasedetail.Mrp) As Mrp,Last(Purchasedetail.Netrate) As Pnet" _
                               & " From (Purchase" _
                               & " INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno)" _
                               & " INNER JOIN Product On Purchasedetail.Pno1 = Product.Pno1" _
                               & " Where Val(Purchase.Pcode) = '" & I2 & "' And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                               & " And (Purchasedetail.Netrate) >= (iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0))" _
                               & " And (Purchasedetail.Netrate) >= (iif((" & Param4 & ")<>null,(" & Param4 & "),0))" _
                               & " And Purchasedetail.Mrp <= (0) And Purchasedetail.Mrp is not Null And Purchasedetail.Netrate is not Null" _
                               & " And Purchase.Pcode Is Not Null" _
                               & " Group By Product.Pname"
                    Mainstr2 = "Select Product.Pname As Product,Last(Transferindetail.Mrp) As Mrp,Last(Transferindetail.Netrate) As Pnet" _
                               & " From (Transferin" _
                               & " INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno)" _
                               & " INNER JOIN Product On Transferindetail.Pno1 = Product.Pno1" _
                               & " Where Val(Transferin.Pcode) = '" & I2 & "' And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                               & " And ((Transferindetail.mrp - Transferindetail.Netrate)/Transferindetail.mrp*100) >= (iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0))" _
                               & " And ((Transferindetail.mrp - Transferindetail.Netrate)/Transferindetail.mrp*100) >= (iif((" & Param4 & ")<>null,(" & Param4 & "),0))" _
                               & " And Transferindetail.Mrp > (0) And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null" _
                               & " And Transferin.Pcode Is Not Null" _
                               & " Group By Product.Pname"
                    Detailstr2 = "Select Product.Pname As Product,Last(Transferindetail.Mrp) As Mrp,Last(Transferindetail.Netrate) As Pnet" _
                               & " From (Transferin" _
                               & " INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno)" _
                               & " INNER JOIN Product On Transferindetail.Pno1 = Product.Pno1" _
                               & " Where Val(Transferin.Pcode) = '" & I2 & "' And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                               & " And Transferindetail.Netrate >= (iif((" & Param0str1 & ")<>null,(" & Param0str1 & "),0))" _
                               & " And Transferindetail.Netrate >= (iif((" & Param4 & ")<>null,(" & Param4 & "),0))" _
                               & " And Transferindetail.Mrp <= (0) And Transferindetail.Mrp is not Null And Transferindetail.Netrate is not Null" _
                               & " And Transferin.Pcode Is Not Null" _
                               & " Group By Product.Pname"
                    ' PrFlag picks the union for purchases only (Detailstr1), transfer-ins only
                    ' (DetailUnion) or both (MainUnion). UNION also removes identical name, MRP
                    ' and rate rows.
                    Detailstr1 = strm & " UNION " & Mainstr1 & " Order By Product"
                    DetailUnion = Mainstr2 & " UNION " & Detailstr2 & " Order By Product"
                    MainUnion = strm & " UNION " & Mainstr1 & " UNION " & Mainstr2 & " UNION " & Detailstr2 & " Order By Product"
                    If PrFlag = 1 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(Detailstr1, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 2 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(DetailUnion, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 3 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(MainUnion, cn)
                        da.Fill(dt_A)
                    End If
                    Frstr = dt_A.Rows.Count

                    ' The product count fills the placeholder left on the best-supplier row.
                    dtMain.Rows(BestRow)(1) = Val(Frstr)
                    ' iRow marks where the column 0 product list starts; the unique-product list
                    ' later fills column 1 from this same row, so the two lists sit side by side.
                    iRow = dtMain.Rows.Count
                    If Val(Frstr) > 0 Then
                        For I4 = 0 To dt_A.Rows.Count - 1
                            Param2 = dt_A.Rows(I4)("Product")
                            ' Format gives rounded text, which is stored back into Double
                            ' variables.
                            Mrp = Format(dt_A.Rows(I4)("Mrp"), "########0.00")
                            Pnet = Format(dt_A.Rows(I4)("Pnet"), "########0.00")

                            dr = dtMain.NewRow
                            dtMain.Rows.Add(dr)
                            ' Example cell: "Soap [ 120.00-90.00 ]". Column 1 of this row stays
                            ' empty until the unique-product list writes into it.
                            dr(0) = Param2 & " [ " & Mrp & "-" & Pnet & " ]"

                            iCnt = iCnt + 1
                        Next
                    End If
                    dt_A.Clear()
                    '****************************************************MINIMUM MRP-PNET
                    sCount1 = "Select Count(Purchase.Sno) From Purchase INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno" _
                        & " Where Purchasedetail.Pno1 = Product.Pno1 And Val(Purchase.Pcode) <> '" & I2 & "' And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                    ' sCount1 and mStr2 count purchase and transfer-in lines of the same product
                    ' in the range whose supplier differs from I2.
                    mStr2 = "Select Count(Transferin.Sno) From Transferin INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno" _
                            & " Where Transferindetail.Pno1 = Product.Pno1 And Val(Transferin.Pcode) <> '" & I2 & "' And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                    ' A product this supplier bought in the range qualifies when both
                    ' other-supplier counts, passed through iif, equal 0.
                    strm = "Select Product.Pname As Product,Last(Purchasedetail.Mrp) As Mrp,Last(Purchasedetail.Netrate) As Pnet" _
                               & " From (Purchase" _
                               & " INNER JOIN Purchasedetail On Purchase.Sno = Purchasedetail.Sno)" _
                               & " INNER JOIN Product On Purchasedetail.Pno1 = Product.Pno1" _
                               & " Where Val(Purchase.Pcode) = '" & I2 & "' And Purchase.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                               & " And (iif((" & sCount1 & ")<>null,(" & sCount1 & "),0)) = (0) And (iif((" & mStr2 & ")<>null,(" & mStr2 & "),0)) = (0)" _
                               & " Group By Product.Pname"
                    Mainstr2 = "Select Product.Pname As Product,Last(Transferindetail.Mrp) As Mrp,Last(Transferindetail.Netrate) As Pnet" _
                               & " From (Transferin" _
                               & " INNER JOIN Transferindetail On Transferin.Sno = Transferindetail.Sno)" _
                               & " INNER JOIN Product On Transferindetail.Pno1 = Product.Pno1" _
                               & " Where Val(Transferin.Pcode) = '" & I2 & "' And Transferin.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#" _
                               & " And (iif((" & sCount1 & ")<>null,(" & sCount1 & "),0)) = (0) And (iif((" & mStr2 & ")<>null,(" & mStr2 & "),0)) = (0)" _
                               & " Group By Product.Pname"

                    Detailstr1 = strm & " UNION " & Mainstr1 & " Order By Product.Pname"
                    DetailUnion = Mainstr2 & " UNION " & Detailstr2 & "  Order By Product.Pname"
                    MainUnion = strm & " UNION " & Detailstr2 & " UNION " & Mainstr2 & " UNION " & Detailstr2 & " Order By Product"

                    If PrFlag = 1 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(Detailstr1, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 2 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(DetailUnion, cn)
                        da.Fill(dt_A)
                    End If
                    If PrFlag = 3 Then
                        da.SelectCommand = New Data.OleDb.OleDbCommand(MainUnion, cn)
                        da.Fill(dt_A)
                    End If
                    Frstr = dt_A.Rows.Count
                    ' The count fills the NO OF PRODUCTS FOR UNIQUE SUPPLIER placeholder.
                    dtMain.Rows(UnqRow)(1) = Val(Frstr)

                    If Val(Frstr) > 0 Then
                        For I4 = 0 To dt_A.Rows.Count - 1
                            If JK_ReSetProgressbar("Supplier Summary Report", "Preparing...") = True Then cn.Close() : Exit Sub

                            Param2 = dt_A.Rows(I4)("Product")
                            Mrp = Format(dt_A.Rows(I4)("Mrp"), "########0.00")
                            Pnet = Format(dt_A.Rows(I4)("Pnet"), "########0.00")
                            ' The margin is the MRP-to-rate gap over the MRP. Example: Mrp 120, Pnet 90
                            ' gives iDiff 30 and a margin of 30 / 120 * 100 = 25.00. The cell then
                            ' reads "Name [ 120-90-25.00 ]". A gap of zero or less shows 0.00.
                            iDiff = Val(Mrp) - Val(Pnet)
                            If Val(iDiff) > 0 Then
                                If Val(Mrp) > 0 Then
                                    StrDiff = Val(iDiff) / Val(Mrp) * 100
                                Else
                                    StrDiff = Pnet
                                End If
                            Else
                                StrDiff = "0.00"
                            End If
                            ' Margin text ends with two decimals.
                            StrDiff = Format(Val(StrDiff), "########0.00")

                            ' Rows made by the best-product list are reused first, and new rows
                            ' are added only once that list runs out. Example: if the column 0
                            ' list took rows 20 to 22 and there are four unique products, the
                            ' first three land in rows 20 to 22 and the fourth adds row 23.
                            If iRow > dtMain.Rows.Count - 1 Then
                                dr = dtMain.NewRow
                                dtMain.Rows.Add(dr)
                            Else
                                dr = dtMain.Rows(iRow)
                            End If
                            dr(1) = Param2 & " [ " & Mrp & "-" & Pnet & "-" & StrDiff & " ]"
                            iRow = iRow + 1
                            iCnt = iCnt + 1
                        Next
                    End If

                    dt_A.Clear()
                    ' Empty row closing this supplier's block.
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)

                End If
                iCnt = iCnt + 1

            Next
        End If
        ' Setting DataSource to Nothing first makes the grid rebuild its columns from the new
        ' table.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        ' Columns are referenced by index, so the two dtMain columns must stay in this order.
        myform.dg.Columns(0).Width = 350
        myform.dg.Columns(1).Width = 350
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        ' Row indexes from lineary are dtMain indexes; they match dg rows only because the grid
        ' shows dtMain in order, with no sorting.
        For iLine As Integer = 0 To lineary.Count - 1
            Dim ary As String() = lineary(iLine).ToString.Split(":")
            I1 = Val(ary(0))
            J1 = Val(ary(1))
            If ary(2) = "BY" Then
                Font = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(I1).Cells(J1).Style.font = Font
                myform.dg.Rows(I1).Cells(J1).Style.backcolor = Color.Yellow
            ElseIf ary(2) = "B" Then
                Font = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(I1).Cells(J1).Style.font = Font
            ElseIf ary(2) = "Y" Then
                myform.dg.Rows(I1).Cells(J1).Style.backcolor = Color.Yellow
            ElseIf ary(2) = "I" Then
                Font = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(I1).Cells(J1).Style.font = Font
            End If
        Next
        ' Closes the progress bar, releases the work tables and the connection, and then closes
        ' the selection form.
        JK_CloseProgressbar()
        dt_C.Dispose()
        dt_P.Dispose()
        cn.Dispose()
        dt.Dispose()
        SK_FrmCusparty.Close()
    End Sub


End Class
