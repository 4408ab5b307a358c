' Builds an on-screen grid report of regular-customer records grouped under the doctor linked to
' each record. The method opens an OleDb connection and offers a doctor list through
' JK_LoadCusparty. It reads the checked doctors back from SK_FrmCusparty and queries RegularCust
' joined to Doctor and Party for the date range. It then builds dtMain with a doctor heading row,
' customer detail rows and a per-doctor total row for each group, and binds dtMain to myform.dg.
' Heading positions are recorded in arrQr while building and are styled only after binding, and
' each early exit closes the connection first.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Drawing.Drawing2D
Imports System.Drawing.Bitmap


Partial Public Class ReportEssNet

    ''' <summary>
    ''' P_Dt1 and P_Dt2 are pasted as text between # delimiters in the date filter, so the caller
    ''' must supply them in a form the database reads as dates. cddt1 and cddt2 only feed the
    ''' heading label, and dtMain is replaced with a new table inside the method.
    ''' </summary>
    Public Sub ar_DoctorWiseRegCustDetail(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        'Report Preview for Doctor wise receive the Regular Customer Details
        On Error Resume Next

        Dim cn As New OleDbConnection
        Dim Qr As String
        Dim dg_SqlQuery As String = ""
        Dim dg_sqloption As String = ""
        Dim dg_sqlColWidth As String = ""
        Dim dg_ColAlign As String = ""
        Dim RptTitle As String = ""
        Dim i As Integer
        Dim flxRow As Integer
        Dim flxCol As Integer
        ' Holds "row:col:style" strings for grid cells that need styling; they can only be applied
        ' once dtMain is bound to the grid.
        Dim arrQr As New ArrayList

        ' Counts the customers in the current doctor group and is reset to 0 at each new heading.
        Dim NoOfCustomers As Integer
        Dim NoOfCustomersTot As Integer
        Dim SrNo As Integer
        Dim NoOfCustomersByDocName As String = ""
        ' Starts empty, so the first record always opens a group, because a missing name becomes
        ' "BLANK" and never equals "".
        Dim LastNoOfCustomersByDoc As String = ""
        Dim itemfont As Font
        Dim strDoctorcode As String

        cn.ConnectionString = constring
        cn.Open()

        With myform
            'sabse pehle condition lagani hai
            dg_SqlQuery = "SELECT Doctor.Pname, " & _
                       "Doctor.Address1, " & _
                       "Doctor.Address2, " & _
                       "Doctor.City, " & _
                       "Doctor.phone1, " & _
                       "Doctor.Qualification, " & _
                       "Doctor.RegNo, " & _
                       "Doctor.specname, " & _
                        "Doctor.sno " & _
                "FROM Doctor " & _
                "Order By Doctor.Pname"
            ' Eight captions label the selection grid's columns, and the trailing width of 1 in
            ' dg_sqlColWidth keeps the sno column from showing.
            dg_sqloption = "DOCTOR NAME,ADDRESS1,ADDRESS2,CITY,PHONE,QUALIFICATION,REG NO,SPECIFICATION"
            dg_sqlColWidth = "3000,3000,3000,2000,2000,2000,2000,2000,1"
            dg_ColAlign = "1,1,1,1,1,1,1,1,1"
            RptTitle = "Doctor Wise Selection"

            ' The choices made through this call are read back from SK_FrmCusparty below, and when
            ' its JK_Close flag is set nothing is built.
            Call JK_LoadCusparty(dg_SqlQuery, 0, dg_sqloption, dg_sqlColWidth, dg_ColAlign, 1, cn, 1, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", RptTitle)
            If SK_FrmCusparty.JK_Close Then
                cn.Close()
                Exit Sub
            End If

            Dim da As New OleDbDataAdapter
            Dim detailDatatable As New DataTable
            Dim headerDatatable As New DataTable
            Dim dR As DataRow
            Dim mqrthead As String = String.Empty

            ' Column positions matter below: 0 holds doctor headings, customer names and totals,
            ' 1-2 hold dates, 3-6 hold address and phone, 7 holds item count and 8 holds remarks.
            dtMain = Nothing
            dtMain = New DataTable
            dtMain.Columns.Add(New DataColumn("DOCTOR/CUSTOMER", GetType(String)))
            dtMain.Columns.Add(New DataColumn("FROM DATE", GetType(String)))
            dtMain.Columns.Add(New DataColumn("TO DATE", GetType(String)))
            dtMain.Columns.Add(New DataColumn("ADDRESS1", GetType(String)))
            dtMain.Columns.Add(New DataColumn("ADDRESS2", GetType(String)))
            dtMain.Columns.Add(New DataColumn("CITY", GetType(String)))
            dtMain.Columns.Add(New DataColumn("PHONE", GetType(String)))
            dtMain.Columns.Add(New DataColumn("N.ITEMS", GetType(String)))
            dtMain.Columns.Add(New DataColumn("REMARKS", GetType(String)))


            ' A grid with rows but none checked leaves strDoctorcode empty, which selects the
            ' unfiltered query and lists every doctor.
            If SK_FrmCusparty.DataGridView1.RowCount = 0 Then cn.Close() : Exit Sub
            strDoctorcode = ""
            Dim docNames As New ArrayList
            ' Each checked row adds one "?" placeholder and its Cells(1) name in grid order, so
            ' three checked doctors give "?,?,?" and three names. OleDb placeholders are
            ' positional, so this order must match the order in which parameters are added later.
            For i = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If SK_FrmCusparty.DataGridView1.Rows(i).Cells(0).Value = True Then
                    If strDoctorcode = "" Then
                        strDoctorcode = "?"
                    Else
                        strDoctorcode = strDoctorcode & ",?"
                    End If
                    docNames.Add(SK_FrmCusparty.DataGridView1.Rows(i).Cells(1).Value & "")

                End If
            Next

            ' The label uses cddt1 and cddt2 while the query uses P_Dt1 and P_Dt2, so both pairs
            ' must describe the same range.
            myform.lblGSTR.Text = " Doctor Wise Regular Customer Detail From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")

            myform.Text = "Reff By Regular Customer Detail"
            myform.Show()
            Call JK_ShowProgressbar("Doctor Wise Regular Customer Detail", "Preparing...", myform, 0, 0, "")

            ' A True result closes the connection and stops the report before any query runs.
            If JK_ReSetProgressbar("Doctor Wise Regular Customer Detail", "Preparing...", 0, 0, "", -1) Then cn.Close() : Exit Sub
            ' Doctors are matched by name, not by sno. With the In filter, records whose doctor
            ' join fails drop out, so the BLANK group can only come from the unfiltered query or
            ' from a doctor with an empty name.
            If strDoctorcode.Trim <> "" Then
                Qr = "SELECT RegularCust.Sno As Sno," & _
            "RegularCust.Sdate As Sdate," & _
            "party.pname As Party," & _
            "Party.address1 As Add1," & _
            "Party.Address2 As Add2," & _
            "Party.City As City," & _
            "Party.Phone1 As Ph1, " & _
            "RegularCust.Fromdate As Fdate, " & _
            "RegularCust.Todate As Tdate, " & _
            "Doctor.Pname As Doctor, " & _
            "Doctor.Qualification As Qual, " & _
            "RegularCust.Noitem As Nitem, " & _
            "RegularCust.Remarks As Remarks " & _
           "FROM (RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) left JOIN party ON RegularCust.Pcode = party.pcode " & _
           "Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Doctor.Pname In (" & strDoctorcode & ") Order By Doctor.Pname,Party.Pname"
            Else
                Qr = "SELECT RegularCust.Sno As Sno," & _
            "RegularCust.Sdate As Sdate," & _
            "party.pname As Party," & _
            "Party.address1 As Add1," & _
            "Party.Address2 As Add2," & _
            "Party.City As City," & _
            "Party.Phone1 As Ph1, " & _
            "RegularCust.Fromdate As Fdate, " & _
            "RegularCust.Todate As Tdate, " & _
            "Doctor.Pname As Doctor, " & _
            "Doctor.Qualification As Qual, " & _
            "RegularCust.Noitem As Nitem, " & _
            "RegularCust.Remarks As Remarks " & _
           "FROM (RegularCust LEFT JOIN Doctor ON RegularCust.doctorno = Doctor.sno) left JOIN party ON RegularCust.Pcode = party.pcode " & _
           "Where RegularCust.Sdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Doctor.Pname,Party.Pname"
            End If
            ' In the unfiltered branch docNames is empty, so no parameters are added to match the
            ' query, which has no placeholders.
            da.SelectCommand = New OleDbCommand(Qr, cn)
            For Each docName As Object In docNames
                da.SelectCommand.Parameters.AddWithValue("?", docName)
            Next
            da.Fill(detailDatatable)

            NoOfCustomersTot = 0
            ' A leading empty row spaces the report from the grid header.
            dR = dtMain.NewRow
            dtMain.Rows.Add(dR)
            If detailDatatable.Rows.Count > 0 Then
                ' Grouping depends on the ORDER BY Doctor.Pname clause, which keeps each doctor's
                ' records next to each other. Unsorted input would repeat headings.
                For SrNo = 0 To detailDatatable.Rows.Count - 1
                    ' An empty or missing doctor name is grouped and headed as "BLANK".
                    If detailDatatable.Rows(SrNo).Item("Doctor").ToString <> "" Then
                        NoOfCustomersByDocName = detailDatatable.Rows(SrNo).Item("Doctor")
                    Else
                        NoOfCustomersByDocName = "BLANK"
                    End If

                    ' On a change of doctor, a previous group of 3 emits "TOTAL NO OF CUSTOMERS :
                    ' 3" and then a blank row. A group of 1 gets only the blank row. On the first
                    ' record the count is 0, so neither row is emitted.
                    If NoOfCustomersByDocName <> LastNoOfCustomersByDoc Then
                        If NoOfCustomers > 1 Then
                            dR = dtMain.NewRow
                            dtMain.Rows.Add(dR)
                            dR(0) = "TOTAL NO OF CUSTOMERS : " & NoOfCustomers
                        End If
                        If NoOfCustomers > 0 Then
                            dR = dtMain.NewRow
                            dtMain.Rows.Add(dR)
                        End If


                        dR = dtMain.NewRow
                        dtMain.Rows.Add(dR)
                        dR(0) = NoOfCustomersByDocName
                        ' Count - 1 is the index of the heading row just added, and "Y" marks that
                        ' cell for a yellow background.
                        arrQr.Add(dtMain.Rows.Count - 1 & ":" & 0 & ":" & "Y")
                        NoOfCustomers = 0
                    End If
                    ' Uses the same "BLANK" rule as above, so a record with no doctor compares
                    ' equal to the previous one and stays in its group.
                    If detailDatatable.Rows(SrNo).Item("Doctor").ToString <> "" Then
                        LastNoOfCustomersByDoc = detailDatatable.Rows(SrNo).Item("Doctor")
                    Else
                        LastNoOfCustomersByDoc = "BLANK"
                    End If

                    dR = dtMain.NewRow
                    dtMain.Rows.Add(dR)
                    dR(0) = detailDatatable.Rows(SrNo).Item("Party")
                    ' An empty address part, city or phone leaves the matching cell null.
                    If detailDatatable.Rows(SrNo).Item("Add1") <> "" Then
                        dR(3) = detailDatatable.Rows(SrNo).Item("Add1")
                    End If
                    If detailDatatable.Rows(SrNo).Item("Add2") <> "" Then
                        dR(4) = detailDatatable.Rows(SrNo).Item("Add2")
                    End If
                    If detailDatatable.Rows(SrNo).Item("City") <> "" Then
                        dR(5) = detailDatatable.Rows(SrNo).Item("City")
                    End If
                    If detailDatatable.Rows(SrNo).Item("Ph1") <> "" Then
                        dR(6) = detailDatatable.Rows(SrNo).Item("Ph1")
                    End If

                    If Not IsDBNull(detailDatatable.Rows(SrNo).Item("Fdate")) Then
                        dR(1) = Format(detailDatatable.Rows(SrNo).Item("Fdate"), "dd/MM/yy")
                    End If

                    If Not IsDBNull(detailDatatable.Rows(SrNo).Item("Tdate")) Then
                        dR(2) = Format(detailDatatable.Rows(SrNo).Item("Tdate"), "dd/MM/yy")
                    End If

                    ' The item count is stored as text in a string column and is right-aligned
                    ' later.
                    dR(7) = detailDatatable.Rows(SrNo).Item("Nitem")

                    If Not IsDBNull(detailDatatable.Rows(SrNo).Item("Remarks")) Then
                        dR(8) = detailDatatable.Rows(SrNo).Item("Remarks")
                    End If
                    NoOfCustomers = NoOfCustomers + 1
                    NoOfCustomersTot = NoOfCustomersTot + 1
                Next
                ' The last group never meets a doctor change inside the loop, so its total is
                ' emitted here under the same more-than-one rule.
                If NoOfCustomers > 1 Then
                    dR = dtMain.NewRow
                    dtMain.Rows.Add(dR)
                    dR(0) = "TOTAL NO OF CUSTOMERS : " & NoOfCustomers
                End If
            End If

            ' A trailing empty row ends the report.
            dR = dtMain.NewRow
            dtMain.Rows.Add(dR)

            ' The old binding is cleared before rebinding, and the column indexes below follow
            ' dtMain's column order.
            .dg.DataSource = Nothing
            .dg.datasource = dtMain

            .dg.columns(0).width = 280
            .dg.columns(1).width = 100
            .dg.Columns(2).Width = 100
            .dg.Columns(3).Width = 150
            .dg.Columns(4).Width = 150
            .dg.Columns(5).Width = 100
            .dg.Columns(6).Width = 100
            .dg.Columns(7).Width = 80
            .dg.Columns(8).Width = 200

            .dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(1).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(2).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(3).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(4).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(5).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(6).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.columns(7).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.columns(8).defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Only the headers of columns 3 and 7 are right-aligned. Column 3's cells stay
            ' left-aligned.
            .dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .dg.Columns.Item(7).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            ' Each entry is split on ":" into row, column and style. This method records only "Y",
            ' so here only the yellow branch applies, while "BY" gives bold with yellow, "B" bold
            ' and "I" italic. The row numbers came from dtMain.Rows.Count, so they match grid rows
            ' only while the grid shows the table in its own order.
            For i = 0 To arrQr.Count - 1
                Dim s() As String = arrQr(i).ToString.Split(":")
                flxRow = Val(s(0))
                flxCol = Val(s(1))
                If s(2) = "BY" Then
                    itemfont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(flxRow).Cells(flxCol).Style.font = itemfont
                    myform.dg.Rows(flxRow).Cells(flxCol).Style.backcolor = Color.Yellow
                ElseIf s(2) = "B" Then
                    itemfont = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(flxRow).Cells(flxCol).Style.font = itemfont
                ElseIf s(2) = "Y" Then
                    myform.dg.Rows(flxRow).Cells(flxCol).Style.backcolor = Color.Yellow
                ElseIf s(2) = "I" Then
                    itemfont = New Font("Tahoma", 8, FontStyle.Italic)
                    myform.dg.Rows(flxRow).Cells(flxCol).Style.font = itemfont
                End If
            Next


            ' Closes the progress bar, releases the detail table and closes the connection, which
            ' this path shares with every early exit.
            JK_CloseProgressbar()
            detailDatatable.Dispose()
            cn.Close()
        End With

    End Sub


End Class
