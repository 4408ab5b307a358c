' Builds a company-wise short list: products that went out during the period and whose
' ReturnOpeningStock value at the end date is not above zero, grouped under their company with
' subtotals and a grand total, shown in the form's grid. ar_ShortListProdCompany lays out the
' result table, gathers product numbers from seven outgoing-document detail tables, then loads
' those products for the chosen companies, whose codes AddCodeListParameters turns into positional
' OleDb parameters. For each product kept it runs more lookups (batch, first receipt, first issue,
' latest stock rates) and records styling codes in a list that is applied to the grid only after
' binding. One connection serves every query, and each progress-bar check can end the routine
' early.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Drawing.Printing
Imports System.Web
Imports System.Math
Imports System.Convert
Imports QuareNex.mdlCommon
Imports QuareNex.JK_ModCommonForAll

#End Region

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Fills myform's grid and caption; myform must expose lblGSTR, dg, text and show. cbox = -1
    ''' adds a batch column, GPno is the comma list of company codes, and cdt1/cdt2 bound the
    ''' period. dtMain arrives ByVal, so the new table built here never reaches the caller's
    ''' variable.
    ''' </summary>
    Public Sub ar_ShortListProdCompany(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal cbox As Integer, ByVal Tot_Count As Integer, ByVal GPno As String, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any failing statement is skipped and execution goes on at the next one, so a failed
        ' query leaves its table empty instead of stopping the report.
        On Error Resume Next
        ' Set before pmsOpenConnection(cn) so that the shared setting holds this report's
        ' connection string when the connection opens.
        pmsConnectionString = constring

        Dim mcallFrom As String
        Dim myno As Long
        Dim upyes As Boolean
        Dim up As Boolean
        Dim mystk1 As Integer
        Dim mystk2 As Integer
        Dim rect As Rectangle
        Dim myqty As Long

        Dim Obj As Object
        Dim Obj1 As Object
        Dim Obj2 As Object
        Dim Val1 As Object
        Dim obj3 As Object

        Dim cn As New OleDbConnection
        pmsOpenConnection(cn)
        Dim dt1 As New DataTable
        Dim da1 As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt2 As DateTime
        Dim val2 As String
        Dim val3 As String = ""
        Dim selectstr As String
        Dim s1 As String
        Dim si As Integer
        Dim s2 As String
        Dim t1 As New DataTable
        Dim t2 As New DataTable
        Dim t3 As New DataTable
        Dim t4 As New DataTable
        Dim dt3 As New DataTable

        Dim mr As DataRow
        Dim dr As DataRow = Nothing
        Dim tmpLine As String = String.Empty
        Dim Str1, mstr1, mstr3 As String
        Dim tot, c, I, mno, mno1, mno2 As Integer
        Dim mys1, mys2, mrtot2, mrtot1, tmpCol As Integer

        Dim F1 As System.Drawing.Font
        Dim backc, forec As Color

        Dim arr As New ArrayList

        ' Row index used to read the single parameter row below.
        si = 0

        dtMain = Nothing
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("NAME", GetType(String)))

        ' The batch column exists only when cbox = -1, placed at index 2 and headed by
        ' parameter.batchprintname when that is not null, otherwise by "BATCH"; every later column
        ' then shifts one place to the right.
        If cbox = -1 Then
            s2 = "select batchprintname from parameter"
            da1.SelectCommand = New OleDbCommand(s2, cn)
            da1.Fill(dt3)
            Obj = dt3.Rows.Count
            If IsDBNull(dt3.Rows(si)("batchprintname")) = False Then
                dtMain.Columns.Add(New DataColumn(CStr(dt3.Rows(si)("batchprintname"))))
            Else
                dtMain.Columns.Add(New DataColumn("BATCH", GetType(String)))
            End If
        End If
        ' These columns are written by name further down, so their position does not matter for
        ' filling; only the grid formatting addresses them by index.
        dtMain.Columns.Add(New DataColumn("PACKING", GetType(String)))
        dtMain.Columns.Add(New DataColumn("COMPANY", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SUPPLIER", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REC NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("REC DATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P INVNO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P INVDATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S INVNO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S INVDATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("MRP", GetType(String)))
        dtMain.Columns.Add(New DataColumn("S RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("P RATE", GetType(String)))
        dtMain.Columns.Add(New DataColumn("SCHEME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("DISC", GetType(String)))
        myform.lblGSTR.text = "Short List-Company Wise" & " From : " & Format(CDate(cdt1), "dd/MM/yy") & " To " & Format(CDate(cdt2), "dd/MM/yy")
        myform.text = "Short List-Company Wise"
        myform.show()
        Call JK_ShowProgressbar("Short List-Company Wise", "Preparing...", myform, 0, 0, "")
        ' When this returns True the connection is closed and the routine leaves before any data
        ' query runs.
        If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
            cn.Close()
            Exit Sub
        End If

        ' Each branch takes the product numbers on one kind of outgoing document dated from cdt1
        ' (an Access #MM/dd/yyyy# literal) to P_Dt2; UNION drops duplicates, so each product
        ' number appears once.
        selectstr = "select saledetail.pno1 from saledetail inner join sale on saledetail.invno=sale.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "#  " & " Union " & _
                  "(select transferoutdetail.pno1 from transferoutdetail inner join transferout on transferoutdetail.invno=transferout.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# ) " & " Union " & _
                  "(select shortagedetail.pno1 from shortagedetail inner join  shortage on shortagedetail.invno=shortage.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# ) " & " Union " & _
                  "(select packdetail.pno1 from packdetail inner join pack on packdetail.invno=pack.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# )" & " Union " & _
                  " (select breakagedetail.pno1 from breakagedetail inner join breakage on breakagedetail.invno=breakage.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# ) " & " Union " & _
                  " (select sampledetail.pno1 from sampledetail inner join sample on sampledetail.invno=sample.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# ) " & " Union " & _
                  "(select holddetail.pno1 from holddetail inner join hold on holddetail.invno=hold.invno where invdate between # " & Format(CDT1, "MM/dd/yyyy") & "# and # " & P_Dt2 & "# )"

        da1.SelectCommand = New OleDbCommand(selectstr, cn)
        da1.Fill(dt1)
        Obj = dt1.Rows.Count
        Dim Str11 As String = ""

        ' Joins the numbers into an unquoted comma list, e.g. rows 5, 9, 12 give "5,9,12", which
        ' is pasted straight into the IN clause below.
        For I = 0 To dt1.Rows.Count - 1
            If Str11 = "" Then
                Str11 = dt1.Rows(I)("pno1")
            Else
                Str11 = Str11 & "," & dt1.Rows(I)("pno1")
            End If
        Next

        cmd = New OleDbCommand()
        ' A fresh command, so the only parameters it carries are the company codes, one for each
        ' "?" in companyMarks, in the same order.
        Dim companyMarks As String = AddCodeListParameters(cmd, GPno)
        ' Sorting by company name and then product name is what lets the loop detect a new company
        ' just by comparing with the previous row.
        selectstr = "select party.pname as pnme,Product.* from product LEFT JOIN party on product.company=party.pcode  where pno1 in(" & Str11 & ") and product.company in (" & companyMarks & ") order by party.pname,Product.pname"
        cmd.CommandText = selectstr
        cmd.Connection = cn
        da1.SelectCommand = cmd
        da1.Fill(t1)
        Obj = t1.Rows.Count


        tmpCol = 2


        I = 0
        If t1.Rows.Count > 0 Then

            mno = CInt(t1.Rows(I)("pno1"))

        End If
        ' mystk2 counts listed products in the current company group and mrtot1 sums the finished
        ' groups into the grand total.
        Val1 = 0
        mrtot1 = 0
        mystk2 = 0
        mys2 = 0


        mstr1 = ""
        ' s1 holds the previous row's company name; starting empty makes the first kept product
        ' open a group.
        s1 = ""
        tmpCol = 0

        For I = 0 To t1.Rows.Count - 1


            If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
                cn.Close()
                Exit Sub
            End If
            tot = 0
            mys2 = 0
            c = 0
            mno = CInt(t1.Rows(I)("pno1"))

            ' A product whose ReturnOpeningStock value at cdt2 is above zero jumps to jump1, so it
            ' is neither shown nor counted.
            Val1 = CInt(ReturnOpeningStock(mno, cdt2, constring, "", ""))
            If Val1 > 0 Then
                GoTo jump1
            End If

            If JK_ReSetProgressbar("Short List-Company Wise", "Preparing...", 0, 0, "", -1) = True Then
                cn.Close()
                Exit Sub
            End If

            mstr1 = t1.Rows(I)("pnme").ToString

            ' Company change, compared case-insensitively.
            If mstr1.ToString.ToUpper <> s1.ToString.ToUpper Then
                ' A group gets a total line only when it has more than one product: three products
                ' give "Total : 3", a single product gets none.
                If mystk2 > 1 Then
                    dr = dtMain.NewRow()
                    dtMain.Rows.Add(dr)
                    dr(1) = "Total : " & Trim(mystk2.ToString)
                    ' Style markers take the form "row:column:code"; here B makes the NAME cell of
                    ' the total row bold.
                    arr.Add(CStr(dtMain.Rows.Count - 1) & ":" & 1 & ":B")
                End If
                ' The group count goes into the grand total whether or not a total line was
                ' written, e.g. groups of 3 and 1 give 4.
                mrtot1 = mrtot1 + mystk2
                mystk2 = 0


                ' Recorded before the blank row is added, so the yellow marker lands on whatever
                ' row was last: the total row just written, or else the previous product row; for
                ' the very first group the table is empty and the index is -1.
                arr.Add(CStr(dtMain.Rows.Count - 1) & ":" & 1 & ":Y")
                dr = dtMain.NewRow()
                ' A blank row separates one company group from the next.
                dtMain.Rows.Add(dr)

            End If

            s1 = t1.Rows(I)("pnme").ToString

            dr = dtMain.NewRow()
            dtMain.Rows.Add(dr)
            ' NO and NAME are the first two columns in either layout, so they are written by
            ' index.
            dr(0) = t1.Rows(I)("pno1")
            dr(1) = t1.Rows(I)("Pname")

            If cbox = -1 Then
                ' The batch comes from the first stock row of the product; with no stock rows,
                ' Rows(0) fails and the cell stays empty.
                selectstr = "SELECT batchno from stock where pno1=" & t1.Rows(I)("pno1") & ""

                da1.SelectCommand = New OleDbCommand(selectstr, cn)
                dt3 = New DataTable
                da1.Fill(dt3)
                Obj = dt3.Rows.Count

                If IsDBNull(dt3.Rows(0)("batchno")) = False Then
                    dr(2) = dt3.Rows(0)("batchno")
                End If
            End If


            selectstr = "SELECT UNIT.subhead1 FROM unit WHERE unit.unitno =" & t1.Rows(I)("UNIT") & ""
            da1.SelectCommand = New OleDbCommand(selectstr, cn)
            dt3 = New DataTable
            da1.Fill(dt3)
            If dt3.Rows.Count > 0 Then
                If IsDBNull(dt3.Rows(0)("subhead1")) = False Then
                    mstr1 = dt3.Rows(0)("subhead1")
                Else
                    mstr1 = ""
                End If
            End If


            ' A blank pack value counts as 0 and Val keeps only the leading number, so "10" and ""
            ' give "10X0 " with a trailing space.
            If t1.Rows(I)("Pack1") <> "" Then
                Obj1 = t1.Rows(I)("Pack1")
            Else
                Obj1 = CInt(0)
            End If
            If t1.Rows(I)("Pack2") <> "" Then
                Obj2 = t1.Rows(I)("Pack2")
            Else
                Obj2 = CInt(0)
            End If

            dr("PACKING") = Val(Obj1) & "X" & Val(Obj2) & " " & obj3
            dr("COMPANY") = t1.Rows(I)("pnme")

            ' Purchases plus transfers-in flagged postinginreport, sorted by sdate, so row 0 is
            ' the earliest receipt; its type goes under REC NO and its party under SUPPLIER.
            selectstr = " select purchase.sno,purchase.sdate,purchase.invno,purchase.invdate,purchase.type,party.pname " & _
                      " From (purchase inner join purchasedetail on purchase.sno=purchasedetail.sno) " & _
                      " inner join party on purchase.pcode = party.pcode where purchasedetail.pno1 = " & mno.ToString & _
                      " UNION select transferin.sno,transferin.sdate,transferin.invno,transferin.invdate,transferin.type,party.pname " & _
                      " From (transferin inner join transferindetail on transferin.sno=transferindetail.sno) " & _
                      " inner join party on transferin.pcode = party.pcode where " & _
                      " transferindetail.pno1 = " & mno.ToString & " and postinginreport=true " & _
                      " Order by sdate"

            da1.SelectCommand = New OleDbCommand(selectstr, cn)
            t2 = New DataTable
            da1.Fill(t2)
            If t2.Rows.Count > 0 Then
                dr("SUPPLIER") = t2.Rows(0)("Pname")
                dr("REC NO") = t2.Rows(0)("type")
                dr("REC DATE") = Format(CDate(t2.Rows(0)("sdate")), "dd/MM/yy")
                dr("P INVNO") = t2.Rows(0)("invno")
                dr("P INVDATE") = Format(CDate(t2.Rows(0)("invdate")), "dd/MM/yy")
            End If

            ' Sales plus posted transfers-out sorted by invdate, so row 0 is the earliest issue,
            ' shown as type, a hyphen, then invoice number.
            selectstr = "select sale.invno,sale.invdate,sale.type,party.pname from (sale inner join saledetail on sale.invno=saledetail.invno)" & _
                    " inner join party on sale.pcode = party.pcode where " & _
                    " saledetail.pno1 = " & mno & " union " & _
                    "select transferout.invno,transferout.invdate,transferout.type,party.pname from (transferout inner join transferoutdetail on " & _
                " transferout.invno=transferoutdetail.invno) inner join party on transferout.pcode = party.pcode where " & _
                " pno1 = " & mno & " and postinginreport = true order by invdate "
            da1.SelectCommand = New OleDbCommand(selectstr, cn)
            t3 = New DataTable
            da1.Fill(t3)
            If t3.Rows.Count > 0 Then
                dr("S INVNO") = t3.Rows(0)("type") + "-" + t3.Rows(0)("invno")

                dr("S INVDATE") = Format(CDate(t3.Rows(0)("invdate")), "dd/MM/yy")

                ' Rates are filled only when an issue was found, and come from the stock row with
                ' the highest pno2.
                selectstr = "select stock.mrp,stock.salerate,stock.purchaserate,stock.scheme,stock.discount from stock" & _
                          " where pno1 = " & mno & " order by pno2 desc"
                da1.SelectCommand = New OleDbCommand(selectstr, cn)
                t4 = New DataTable
                da1.Fill(t4)
                If t4.Rows.Count > 0 Then

                    ' MRP is shown with exactly two decimals and no thousands separator.
                    dr("MRP") = Format(t4.Rows(0)("mrp"), "#######0.00")
                    dr("S RATE") = DecimalUpto24Num(t4.Rows(0)("salerate"))
                    dr("P RATE") = DecimalUpto24Num(t4.Rows(0)("purchaserate"))
                    dr("SCHEME") = t4.Rows(0)("scheme")
                    dr("DISC") = t4.Rows(0)("discount")

                End If
            End If

            ' Only products that reach this point are counted, since skipped ones jump past it.
            mystk2 = mystk2 + 1
jump1:
        Next

        JK_CloseProgressbar()

        ' No later company change will close the last group, so its count is added to the grand
        ' total here.
        mrtot1 = mrtot1 + mystk2
        dr = dtMain.NewRow()
        dtMain.Rows.Add(dr)

        ' The final group's subtotal is written with a "Total" label in bold, like the others.
        If mystk2 > 1 Then
            dr = dtMain.NewRow()
            dtMain.Rows.Add(dr)
            dr(1) = "Total : " & Val(mystk2)
            arr.Add(CStr(dtMain.Rows.Count - 1) & ":" & 1 & ":B")
        End If
        dr = dtMain.NewRow()
        dtMain.Rows.Add(dr)
        ' The grand total row is marked yellow in the NAME column.
        dr(1) = "G Total - " & Val(mrtot1)
        arr.Add(CStr(dtMain.Rows.Count - 1) & ":" & 1 & ":Y")

        ' Widths and alignments are set by column index, so they fall one column further left when
        ' the batch column is absent.
        With myform
            .dg.DataSource = Nothing
            .dg.DataSource = dtMain
            .dg.Columns(0).Width = 60
            .dg.Columns(1).Width = 200
            .dg.Columns(2).Width = 80
            .dg.Columns(3).Width = 200
            .dg.Columns(4).Width = 200
            .dg.Columns(5).Width = 100
            .dg.Columns(6).Width = 100
            .dg.Columns(7).Width = 100
            .dg.Columns(8).Width = 100
            .dg.Columns(9).Width = 100
            .dg.Columns(10).Width = 100
            .dg.Columns(11).Width = 100
            .dg.Columns(12).Width = 100
            .dg.Columns(13).Width = 100
            .dg.Columns(14).Width = 100
            .dg.Columns(15).Width = 100
            .dg.Columns(16).Width = 100
            .dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(12).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(16).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(12).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(13).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(14).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(15).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns(16).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        End With
        ' An extra blank row added after binding, below the grand total.
        dr = dtMain.NewRow()
        dtMain.Rows.Add(dr)

        ' Markers are applied only now because grid cells exist only after binding; each grid row
        ' is addressed by the dtMain index recorded earlier.
        For j As Integer = 0 To arr.Count - 1
            ' "12:1:B" splits into row 12, column 1 and code B.
            Dim cinfo() As String = arr(j).ToString.Split(":")
            Dim mrow As Integer = Val(cinfo(0))
            Dim mcol As Integer = Val(cinfo(1))

            ' BY (bold on yellow) and I (italic) are handled here, though this routine records
            ' only B and Y.
            If cinfo(2) = "BY" Then

                F1 = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(mrow).Cells(mcol).Style.font = F1
                myform.dg.Rows(mrow).Cells(mcol).Style.backcolor = Color.Yellow

            ElseIf cinfo(2) = "B" Then
                F1 = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(mrow).Cells(mcol).Style.font = F1
            ElseIf cinfo(2) = "Y" Then
                myform.dg.Rows(mrow).Cells(mcol).Style.backcolor = Color.Yellow
            ElseIf cinfo(2) = "I" Then
                F1 = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(mrow).Cells(mcol).Style.font = F1
            End If
        Next


        dt1.Dispose()
        t3.Dispose()
        t4.Dispose()
        t2.Dispose()
        dtMain.Dispose()
        da1.Dispose()
        cn.Close()

    End Sub

    ''' <summary>
    ''' Turns a comma list of codes into OleDb parameters added to command and returns matching "?"
    ''' marks, e.g. "'A', 12, 3.5, X" adds "A", 12, 3.5 and "X" and returns "?,?,?,?".
    ''' </summary>
    Private Shared Function AddCodeListParameters(ByVal command As OleDbCommand, ByVal codeList As String) As String
        Dim marks As String = ""
        ' A Nothing list adds no parameters and returns "", whereas an empty string yields one
        ' empty-string parameter and "?".
        If codeList Is Nothing Then Return marks
        ' The split is on every comma, so a comma inside a quoted code still breaks it into two
        ' tokens.
        For Each part As String In codeList.Split(","c)
            Dim token As String = part.Trim()
            Dim p As New OleDbParameter()
            Dim n As Integer
            Dim d As Decimal
            ' A token wrapped in matching single or double quotes loses them and its doubled
            ' quotes collapse, so 'O''Neil' becomes O'Neil.
            If token.Length >= 2 AndAlso ((token.StartsWith("'") AndAlso token.EndsWith("'")) OrElse (token.StartsWith("""") AndAlso token.EndsWith(""""))) Then
                Dim q As String = token.Substring(0, 1)
                p.Value = token.Substring(1, token.Length - 2).Replace(q & q, q)
            ElseIf Integer.TryParse(token, n) Then
                p.Value = n
            ElseIf Decimal.TryParse(token, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then
                p.Value = d
            Else
                p.Value = token
            End If
            ' OleDb binds "?" marks by position, so parameters must be added in the same order as
            ' the marks are built.
            command.Parameters.Add(p)
            If marks = "" Then
                marks = "?"
            Else
                marks = marks & ",?"
            End If
        Next
        Return marks
    End Function


End Class
