' Fills a report form's grid with every discount record, joined to its party and product names,
' then adds a count row and highlights it. ar_DiscountList reads the joined query into a working
' table over OleDb. It then copies each row into a display table with spaced headings while
' updating a progress bar. Finally it binds that table to the form's grid and applies column
' widths, alignment and per-cell styles taken from a list of "row:column:code" entries.
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.Data.OleDb

Partial Public Class ReportEssNet

#Region "PROPERTY DISCOUNT"

    Sub ar_DiscountList(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, _
    ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any runtime error skips to the next statement instead of being raised, so a failed
        ' connection or query still leaves the form shown, with whatever rows were read.
        On Error Resume Next
        Dim myconn As New OleDbConnection
        myconn.ConnectionString = constring
        myconn.Open()

        Dim da As New OleDbDataAdapter
        Dim dacmd As New OleDbCommand

        Dim sf As Font
        Dim sql As String = ""
        Dim dr_Main As DataRow
        Dim sql2 As String = String.Empty
        Dim dt_Main As New DataTable
        Dim ls As New ArrayList
        Dim i As Integer = 1
        Dim r As Integer
        Dim c As Integer
        Dim psum As Object = 0

        With myform
            'Generating Data Table for Dispaly Data 
            myform.lblGSTR.text = "LIST OF DISCOUNT"
            myform.text = "Listing Discount"
            .Show()

            ' dtMain is passed ByVal, so replacing it here builds a new table and leaves the
            ' caller's variable untouched.
            dtMain = Nothing
            dtMain = New DataTable

            'When activate the report this part will be execute // Show Progress Bar
            JK_ShowProgressbar("LIST OF THE DISC", "Preparing...", myform, 0, 0, "")

            ' The left joins keep discounts that have no matching party or product, with null
            ' names. PARTYNAME and COMPANYNAME both come from party.pname, so those two columns
            ' show the same text. Amounts come back as text with two decimals, so 12.5 becomes
            ' "12.50".
            sql2 = "select party.pname as PARTYNAME,product.pname as PRODUCTNAME,discount.groupname as GROUPNAME, " & _
"party.pname  as COMPANYNAME,format((discount.cash),'#########0.00') as CASH,format((discount.credit),'#########0.00') as CREDIT, " & _
"format((discount.lessby),'#########0.00') as LESSBY From (discount left join party ON discount.partycode=PARTY.PCODE) " & _
"  left join product ON discount.prodcode=product.PNO1"

            da.SelectCommand = New OleDbCommand(sql2, myconn)
            da.Fill(dt_Main)
            ' The connection is closed once the fill is done, and every later step works on
            ' in-memory tables.
            myconn.Close()

            'inserting columns to the datatable
            dtMain = Nothing
            dtMain = New DataTable

            dtMain.Columns.Add(New DataColumn("PARTY NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("GROUP NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("COMPANY NAME", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("CASH", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("CREDIT", GetType(System.String)))
            dtMain.Columns.Add(New DataColumn("LESS BY", GetType(System.String)))

            ' If the progress call returns True, the method leaves at once, so the grid is not
            ' rebound and the progress bar is not closed here.
            For i = 0 To dt_Main.Rows.Count - 1
                'Update Progress Bar
                If JK_ReSetProgressbar("List Of The disc", "Preparing...", 0, 0, "", -1) Then Exit Sub
                ' Cells are filled by position after the row is added, so indexes 0 to 6 must
                ' follow the column order declared above.
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main.Item(0) = dt_Main.Rows(i)("PARTYNAME")
                dr_Main.Item(1) = dt_Main.Rows(i)("PRODUCTNAME")
                dr_Main.Item(2) = dt_Main.Rows(i)("GROUPNAME")
                dr_Main.Item(3) = dt_Main.Rows(i)("COMPANYNAME")
                dr_Main.Item(4) = dt_Main.Rows(i)("CASH")
                dr_Main.Item(5) = dt_Main.Rows(i)("CREDIT")
                dr_Main.Item(6) = dt_Main.Rows(i)("LESSBY")
                psum = psum + 1
            Next

            ' A blank row separates the data rows from the total row.
            dr_Main = dtMain.NewRow
            dtMain.Rows.Add(dr_Main)
        End With

        ' psum counts the copied rows, so with 5 discounts the PRODUCT NAME cell of this row reads
        ' "Total : 5".
        dr_Main = dtMain.NewRow
        dtMain.Rows.Add(dr_Main)

        ' With no discount rows, the total row stays blank and gets no highlight entry.
        If psum > 0 Then
            dr_Main.Item(1) = "Total : " & Val(psum)
            ' Five data rows plus the blank row put the total at index 6, which gives the entry
            ' "6:1:Y": a yellow cell in column 1.
            ls.Add((dtMain.Rows.Count() - 1).ToString & ":" & "1:" & "Y")
        End If

        ' A trailing blank row always follows the total.
        dr_Main = dtMain.NewRow
        dtMain.Rows.Add(dr_Main)

        ' Clearing the data source first makes the grid rebind to the new table, and the column
        ' indexes below assume its seven columns.
        myform.dg.DataSource() = Nothing
        myform.dg.DataSource() = dtMain
        myform.dg.Columns(0).Width = 150
        myform.dg.Columns(1).Width = 150
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 150
        myform.dg.Columns(4).Width = 100
        myform.dg.Columns(5).Width = 100
        myform.dg.Columns(6).Width = 100

        ' Name columns are left-aligned, and the three amount columns and their headers are
        ' right-aligned.
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

        For j As Integer = 0 To ls.Count - 1
            Dim str() As String = ls.Item(j).ToString.Split(":")
            r = Val(str(0))
            c = Val(str(1))

            If str(2) = "BY" Then
                sf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(r).Cells(c).Style.font = sf
                myform.dg.Rows(r).Cells(c).Style.backcolor = Color.Yellow
            ElseIf str(2) = "B" Then
                sf = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(r).Cells(c).Style.font = sf
            ElseIf str(2) = "Y" Then
                myform.dg.Rows(r).Cells(c).Style.backcolor = Color.Yellow
            ElseIf str(2) = "I" Then
                sf = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(r).Cells(c).Style.font = sf
            End If

        Next

        ' The adapter and table are disposed and the progress bar is closed only after the grid
        ' has been styled.
        da.Dispose()
        dtMain.Dispose()
        JK_CloseProgressbar()

    End Sub
#End Region

End Class
