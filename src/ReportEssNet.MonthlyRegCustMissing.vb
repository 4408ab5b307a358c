' Builds a grid of regular customers with their product, dose, month and latest sale date, and
' shows it on the passed form. The method opens an OleDb connection and shows a progress bar. It
' then runs one aggregating query into a scratch table and copies the rows into a new five-column
' table bound to the form's grid. Last, it formats the grid and closes the progress bar and the
' connection.
Imports System.Data.OleDb

Partial Public Class ReportEssNet

    Public Sub MonthlyRegCustMissing(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal [Type] As Integer, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any failing statement, including late-bound calls on myform, is skipped, and execution
        ' continues with the next line.
        On Error Resume Next
        Dim rowCount As Object
        Dim con As New OleDbConnection
        con.ConnectionString = constring
        con.Open()
        Dim sql As String
        Dim counter, i As Integer
        Dim adapter As New OleDbDataAdapter
        Dim row As DataRow
        Dim dtTemp As New DataTable
        Dim strTemp As String = String.Empty
        myform.lblGSTR.Text = "Monthly Regular Customer Missing List"
        myform.text = "Monthly Regular Customer Missing List"
        myform.show()
        JK_Modprogress.JK_ShowProgressbar("Monthly Regular Customer Missing List ", "Preparing...", myform, 0, 0, "")
        ' When this call returns True, the connection is closed and no query runs.
        If JK_Modprogress.JK_ReSetProgressbar("Monthly Regular Customer Missing List", "Preparing...", 0, 0, "", -1) Then
            con.Close()
        Else
            ' The inner query left-joins Sale on party code, so a customer with no sales still
            ' appears, with a null date. The outer query collapses rows per party, product, month
            ' and dose, and keeps the latest invoice date as dd/MM/yyyy text. Month is the
            ' RegularCust Sdate as a three-letter month followed by a two-digit year.
            sql = "select a.partyname,a.ProductName,a.[month],a.Dose ,format(max(a.Invdate),'dd/MM/yyyy') as LastSaleDate from(SELECT party.pname AS PartyName,product.pname AS ProductName, RegularCustdetail.Quantity As Dose ,format(RegularCust.Sdate,'MMMyy') as [Month],Max(sale.invdate) As InvDate FROM ((product RIGHT OUTER JOIN RegularCustdetail On product.pno1 = RegularCustdetail.Pno1) RIGHT OUTER JOIN (((RegularCust LEFT OUTER JOIN Doctor On RegularCust.Doctorno = Doctor.sno) LEFT OUTER JOIN party On RegularCust.Pcode = party.pcode) LEFT OUTER JOIN Sale On Regularcust.Pcode=Sale.Pcode)  On RegularCustdetail.Sno = RegularCust.Sno)  GROUP BY party.pname, product.pname,RegularCust.Sdate,sale.invdate,RegularCustdetail.Quantity ORDER BY product.pname, party.pname) as a group by a.partyname,a.ProductName,a.[month],a.Dose Order By a.partyname,a.ProductName"
            adapter.SelectCommand = New OleDbCommand(sql, con)
            adapter.Fill(dtTemp)
            rowCount = dtTemp.Rows.Count
            dtMain = Nothing
            dtMain = New DataTable
            dtMain.Columns.Add(New DataColumn("MONTH", GetType(String)))
            dtMain.Columns.Add(New DataColumn("REGULAR CUSTOMER NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("PRODUCT NAME", GetType(String)))
            dtMain.Columns.Add(New DataColumn("DOSE", GetType(String)))
            dtMain.Columns.Add(New DataColumn("LAST SALE DATE", GetType(String)))
            counter = 0
            ' Values are copied by source column name and reordered so that Month comes first,
            ' matching the column order of dtMain.
            For i = 0 To dtTemp.Rows.Count - 1
                row = dtMain.NewRow()
                dtMain.Rows.Add(row)
                row(0) = dtTemp.Rows(i)("Month")
                row(1) = dtTemp.Rows(i)("PartyName")
                row(2) = dtTemp.Rows(i)("ProductName")
                row(3) = dtTemp.Rows(i)("Dose")
                row(4) = dtTemp.Rows(i)("LastSaleDate")
                counter = counter + 1
            Next
            myform.dg.DataSource = Nothing
            myform.dg.DataSource = dtMain
            ' Widths and alignments are set by column position, so they depend on the order in
            ' which the columns were added above. Dose is right-aligned in both its cells and its
            ' header.
            myform.dg.Columns(0).Width = 150
            myform.dg.Columns(1).Width = 200
            myform.dg.Columns(2).Width = 150
            myform.dg.Columns(3).Width = 100
            myform.dg.Columns(4).Width = 100
            myform.dg.Columns(0).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(1).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(2).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
            myform.dg.Columns(3).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            myform.dg.Columns(4).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
            ' This row is added after binding, so it shows as an empty last line in the grid.
            row = dtMain.NewRow()
            dtMain.Rows.Add(row)
            JK_Modprogress.JK_CloseProgressbar()
            dtMain.Dispose()
            adapter.Dispose()
            con.Close()
        End If
    End Sub
End Class
