' Builds a party-wise regular customer report for one doctor and one party over a date range, and
' shows it in the form's grid. It runs an OLE DB query that groups slip details by slip and
' product, then copies the results into a fresh table of eight text columns. Party headings, party
' subtotals and a grand total are inserted between the data rows. Each inserted cell that needs
' styling is recorded as a "row:column:style" marker. Once the table is bound to the grid, the
' markers are replayed to set fonts and colours on those cells.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Microsoft.Office.Interop
Imports System.Net.Mail
Imports System.Data.DataSet
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Printing
Imports QuareNex.mdlPublic
Imports QuareNex.mdlPublic_Tran
Imports QuareNex.mdlCommon
Imports QuareNex.mdlArchive
Imports QuareNex.JK_Excel_Lib_3_1
Imports QuareNex.JK_ModProgress
Imports QuareNex.JK_Utils

#End Region

Partial Public Class ReportEssNet

    ''' <summary>
    ''' myform is late-bound, so it must expose lblGSTR, text and a DataGridView named dg. Any
    ''' incoming rows in dtMain are not shown, because the parameter is replaced by a new table
    ''' built here.
    ''' </summary>
    Private Sub AS_RegularCustomerReport_PartyWise_160911_G_29052021(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As System.Data.DataTable, doctorcode As Integer, partyCode As Integer, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)


        ' With this in force, a failing statement is skipped and the next one runs. A row value
        ' that cannot be converted or added therefore leaves a blank or partial cell instead of
        ' stopping the report.
        On Error Resume Next

        pmsConnectionString = constring
        Dim Srow As Integer
        Dim Scolumn As Integer
        Dim tempvalpwise As Double
        Dim tempvalgwise As Double
        Dim tempvalpfordays As Long
        Dim tempvalpgfordays As Long

        Dim querystring As String = String.Empty
        Dim cns As New OleDbConnection
        pmsOpenConnection(cns)
        Dim Da As New OleDbDataAdapter
        Dim Dt As New DataTable
        Dim dt1 As New DataTable
        Dim dr As DataRow
        Dim strTitle As String = String.Empty
        Dim myfont As Font
        Dim arycolor As New ArrayList
        Dim tpval As Long
        With myform
        .lblGSTR.text = " Regular Customer Report (Party Wise) From : " & Format(cdt1, "dd/MM/yy") & " To : " & Format(cdt2, "dd/MM/yy")
        .text = "Regular Customer Report"


        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)

        dtMain = Nothing
        dtMain = New System.Data.DataTable
        ' Later code writes by column index: 0 slip number, 1 slip date, 2 reference, party
        ' heading or total label, 3 and 4 the covered period, 5 product, 6 quantity under the DOSE
        ' header, and 7 days.
        dtMain.Columns.Add(New System.Data.DataColumn("NO", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("DATE", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("REF BY", GetType(System.String)))


        dtMain.Columns.Add(New System.Data.DataColumn("FROM DATE", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("TO DATE", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("PRODUCT", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("DOSE", GetType(System.String)))
        dtMain.Columns.Add(New System.Data.DataColumn("FOR DAYS", GetType(System.String)))


        Call JK_Modprogress.JK_ShowProgressbar("Regular Customer Report (Party Wise)", "Preparing...", myform, 0, 0, "")
        ' When JK_ReSetProgressbar returns True, the connection is closed and the method leaves
        ' before any query runs.
        If JK_Modprogress.JK_ReSetProgressbar("Regular Customer Report (Party Wise)", "Preparing...", 0, 0, "") Then cns.Close() : Exit Sub

        ' Each result row is one slip and product pair, with quantity and days summed across
        ' duplicate detail lines. The outer joins keep slips whose party or product has no match.
        ' Dates go in as Access # literals in MM/dd/yyyy form. Sorting by party name is what lets
        ' the loop below treat each party as one contiguous block.
        querystring = " SELECT RegularCust.Sno, RegularCust.Sdate, Doctor.Pname AS RefBy, " _
        & " RegularCust.Fromdate, RegularCust.Todate, party.pname AS PartyName, " _
        & " sum(RegularCustdetail.Quantity) as quantity, sum(RegularCustdetail.ForDays) as fordays, product.pname AS ProductName " _
     & "FROM  ((party RIGHT OUTER JOIN" _
       & " (RegularCust INNER JOIN Doctor ON RegularCust.doctorno = Doctor.sno) ON party.pcode = RegularCust.Pcode)" _
       & " LEFT OUTER JOIN (product RIGHT OUTER JOIN RegularCustdetail ON product.pno1 = RegularCustdetail.Pno1)" _
     & " ON RegularCust.Sno = RegularCustdetail.Sno) where regularcust.doctorno in(" & doctorcode & ") and" _
       & " regularcust.pcode in (" & partyCode & ") and " _
       & " regularcust.sdate between #" & Format(cdt1, "MM/dd/yyyy") & "# and #" & Format(cdt2, "MM/dd/yyyy") & "# " _
     & " group by RegularCust.Sno, RegularCust.Sdate, Doctor.Pname,RegularCust.Fromdate, RegularCust.Todate, party.pname,product.pname order by party.pname,regularcust.sdate"

        Da.SelectCommand = New OleDbCommand(querystring, cns)
        Da.Fill(Dt)
        cns.Close()
        Dim row0 As Integer = Dt.Rows.Count
        Dim ccrow As Integer = 0
        ' The grand-total label shows the count of query rows, not a count of slips or parties.
        Dim gtot As Long = Dt.Rows.Count
        ' A blank row always leads the table, so grid row indices in the markers count it.
        dr = dtMain.NewRow
        dtMain.Rows.Add(dr)
        Dim AA As Object = 0
        If Dt.Rows.Count > 0 Then
            ' tempcode counts detail rows in the current party, and gr counts party groups seen. c
            ' holds the last slip number written in full.
            Dim gr As Integer = 0, tempcode As Integer = 0, tempval As Double = 0.0, tempfordays As Long = 0, Frow As Integer = 0
            gr = 0 : tempcode = 0
            tempvalpwise = 0 : tempvalpfordays = 0
            tempvalgwise = 0 : tempvalpgfordays = 0
            Dim bankname As String = "", cval As Double = 0.0, cfordays As Long = 0
            Dim c As Object = 0
            Dim navalues As Integer = 0
            For i As Integer = 0 To Dt.Rows.Count - 1

                If JK_Modprogress.JK_ReSetProgressbar("Regular Customer Report (Party Wise)", "Preparing...", 0, 0, "") Then Exit Sub
                ' A new party group starts on the first row and whenever the party name differs
                ' from the previous row's name.
                If bankname = "" Or bankname.ToString <> Dt.Rows(i)("partyname") Then
                    If bankname.ToString <> "" Then

                        ' A subtotal row is added only for parties with two or more detail rows. A
                        ' party with a single row gets no total line.
                        If tempcode > 1 Then
                            dr = dtMain.NewRow
                            dtMain.Rows.Add(dr)
                            dr.Item(2) = "Party Total: " & tempcode
                            ' The marker records the index of the row just added, which matches
                            ' its position in the grid after binding.
                            arycolor.Add(dtMain.Rows.Count - 1 & ":2:I")

                            dr.Item(6) = tempvalpwise
                            arycolor.Add(dtMain.Rows.Count - 1 & ":6:I")
                            dr.Item(7) = tempvalpfordays
                            arycolor.Add(dtMain.Rows.Count - 1 & ":7:I")
                        End If
                    End If
                    dr = dtMain.NewRow
                    dtMain.Rows.Add(dr)
                    dr.Item(2) = Dt.Rows(i)("partyname")
                    arycolor.Add(dtMain.Rows.Count - 1 & ":2:Y")
                    bankname = Dt.Rows(i)("partyname")
                    tempcode = 0
                    tempvalpwise = 0 : tempvalpfordays = 0
                    gr = gr + 1
                    ' Resetting c means a slip's header fields are repeated at the start of each
                    ' party group.
                    c = 0
                End If
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                ccrow = 0
                ' Slip header fields are filled only on the first product row of a slip. Example:
                ' slip 5 with products P and Q gives two rows; the second shows only product,
                ' quantity and days.
                If c = 0 Or c <> Dt.Rows(i).Item("sno") Then

                    dr.Item(0) = Dt.Rows(i)("sno")
                    dr.Item(1) = Format(Dt.Rows(i)("sdate"), "dd/MM/yy")
                    dr.Item(2) = Dt.Rows(i)("refby")
                    dr.Item(3) = Format(Dt.Rows(i)("fromdate"), "dd/MM/yy")
                    dr.Item(4) = Format(Dt.Rows(i)("todate"), "dd/MM/yy")
                    c = Dt.Rows(i)("sno")
                End If
                dr.Item(5) = Dt.Rows(i)("productname")
                dr.Item(6) = Dt.Rows(i)("quantity")
                ' Quantity is added to both the party subtotal and the grand total. Days go to
                ' tempvalpfordays for the party and tpval for the grand total.
                tempvalpwise = tempvalpwise + Dt.Rows(i)("quantity")
                tempvalgwise = tempvalgwise + Dt.Rows(i)("quantity")
                dr.Item(7) = Dt.Rows(i)("fordays")
                tempvalpfordays = tempvalpfordays + Dt.Rows(i)("fordays")
                tpval = tpval + Dt.Rows(i)("fordays")
                tempcode = tempcode + 1
                AA = AA + 1
            Next


            ' The last party is never followed by a name change, so its subtotal has to be written
            ' after the loop. Example: quantities 2, 1 and 4 give "Party Total: 3" with 7 under
            ' DOSE.
            If tempcode > 1 Then
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                dr.Item(2) = "Party Total: " & tempcode
                arycolor.Add(dtMain.Rows.Count - 1 & ":2:I")

                dr.Item(6) = tempvalpwise
                arycolor.Add(dtMain.Rows.Count - 1 & ":6:I")
                dr.Item(7) = tempvalpfordays
                arycolor.Add(dtMain.Rows.Count - 1 & ":7:I")
            End If


            ' The grand total appears only when more than one party group was produced. It is
            ' preceded by two empty spacer rows, and only the third added row is filled.
            If gr > 1 Then
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                dr = dtMain.NewRow
                dtMain.Rows.Add(dr)
                dr.Item(2) = "G Total : " & gtot
                arycolor.Add(dtMain.Rows.Count - 1 & ":2:Y")

                dr.Item(6) = tempvalgwise

                arycolor.Add(dtMain.Rows.Count - 1 & ":6:Y")

                dr.Item(7) = tpval

                arycolor.Add(dtMain.Rows.Count - 1 & ":7:Y")

            End If

        End If
        End With
        ' Clearing DataSource first makes the grid regenerate its columns from the new table
        ' before widths are set by index.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 200
        myform.dg.Columns(3).Width = 100
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(5).Width = 100
        myform.dg.Columns(6).Width = 80
        myform.dg.Columns(7).Width = 80
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' Quantity and days are right-aligned in both cells and headers, the usual layout for
        ' numbers.
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Dim str1 As String
        ' Each marker is split on colons into row, column and style code. "BY" sets bold on
        ' yellow, "B" bold, "Y" a yellow background and "I" italic; only "Y" and "I" are produced
        ' by this method.
        For i As Integer = 0 To arycolor.Count - 1
            str1 = arycolor(i).ToString
            Dim arr1() As String = str1.Split(":")

            ' Val turns the text indices back into numbers for addressing the grid cell.
            Srow = Val(arr1(0))
            Scolumn = Val(arr1(1))

            If arr1(2) = "BY" Then
                myfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Srow).Cells(Scolumn).Style.font = myfont
                myform.dg.Rows(Srow).Cells(Scolumn).Style.backcolor = Color.Yellow
            ElseIf arr1(2) = "B" Then
                myfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(Srow).Cells(Scolumn).Style.font = myfont
            ElseIf arr1(2) = "Y" Then
                myform.dg.Rows(Srow).Cells(Scolumn).Style.backcolor = Color.Yellow
            ElseIf arr1(2) = "I" Then
                myfont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(Srow).Cells(Scolumn).Style.font = myfont
            End If
        Next
        ' The progress bar is closed only on this normal path; the early exit inside the loop
        ' leaves without reaching it.
        Call JK_Modprogress.JK_CloseProgressbar()
    End Sub
End Class
