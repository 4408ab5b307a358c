' Builds a headquarters listing from the district and area tables into a grid on the passed form.
' It also records a discount-list request before handing off to ar_DiscountList. HeadListsub reads
' rows through OleDb and copies them into a fresh three-column table, then adds spacer and total
' rows. It binds that table to the form's grid and then applies cell styles queued as
' "row:column:code" strings. DiscountList clears the grid, pushes its arguments onto the
' DispStack/DispRecord pair and returns both in a ListDictionary.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    Sub HeadListsub(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' Under On Error Resume Next a failing statement is skipped and execution goes on, so a
        ' failed open or query yields an empty or partial grid rather than an exception.
        On Error Resume Next
        Dim mycon As New OleDb.OleDbConnection
        mycon.ConnectionString = constring
        mycon.Open()

        Dim lnTr1, lnTr2 As Integer
        Dim cnt_temp As Object
        Dim HQtr_NAME As DataRow
        Dim Sql As String
        Dim dtTemp As New DataTable
        Dim fill As Font
        Dim ColorArr As New ArrayList
        Dim mytemp As New OleDb.OleDbDataAdapter
        Dim i As Integer

        Dim m As Integer

        Dim myform1 As Object = myform

        myform.Text = "List Of HQtr"
        myform.lblGSTR.Text = "List Of HQtr"
        JK_ShowProgressbar("List Of HQtr", "Preparing...", myform, 0, 0, "")

        ' The LEFT JOIN keeps districts with no matching area, leaving their AREA NAME cell empty;
        ' rows arrive ordered by district number.
        Sql = "select district.districtno as distNO,district.districtname as HQtrNAME,area.areaname as AREANAME from  district LEFT JOIN area ON district.areano=area.areano order by district.districtno"
        mytemp.SelectCommand = New OleDb.OleDbCommand(Sql, mycon)
        mytemp.Fill(dtTemp)
        ' dtMain is passed ByVal, so this new table replaces only the local reference; the caller
        ' reaches it through the grid's DataSource.
        dtMain = Nothing
        dtMain = New DataTable
        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("HQtr NAME", GetType(String)))

        dtMain.Columns.Add(New DataColumn("AREA NAME", GetType(String)))

        cnt_temp = 0


        For i = 0 To dtTemp.Rows.Count - 1
            ' When JK_ReSetProgressbar returns True, the adapter and connection are released and
            ' the sub returns before anything is bound to the grid.
            If JK_ReSetProgressbar("List Of HQtr", "Preparing...", 0, 0, "", -1) Then mytemp.Dispose() : mycon.Close() : Return
            HQtr_NAME = dtMain.NewRow
            dtMain.Rows.Add(HQtr_NAME)


            ' The row was added to the table before these cells are set, and the values still land
            ' there because the row object is already attached.
            HQtr_NAME(0) = dtTemp.Rows(i)("distNO")
            HQtr_NAME(1) = dtTemp.Rows(i)("HQtrNAME")
            HQtr_NAME(2) = dtTemp.Rows(i)("AREANAME")
            cnt_temp = cnt_temp + 1

        Next

        ' Blank spacer row between the data rows and the total row.
        HQtr_NAME = dtMain.NewRow
        dtMain.Rows.Add(HQtr_NAME)

        myform1 = Nothing


        HQtr_NAME = dtMain.NewRow
        dtMain.Rows.Add(HQtr_NAME)
        If cnt_temp > 0 Then
            ' After the For loop completes, i equals dtTemp.Rows.Count, so 5 districts give "Total
            ' : 5", with data rows at 0-4, the spacer at 5 and this row at 6.
            HQtr_NAME(1) = "Total : " & Val(i)
            ' In that example this queues "6:1:Y", a yellow background for column 1 of the total
            ' row, applied once the grid exists.
            ColorArr.Add((dtMain.Rows.Count - 1).ToString & ":" & 1 & ":" & "Y")
        End If


        myform.dg.DataSource = Nothing

        myform.dg.DataSource = dtMain
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 120
        myform.dg.Columns(2).Width = 120

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


        ' Added after binding, this blank row still shows in the grid because it goes into the
        ' bound table.
        HQtr_NAME = dtMain.NewRow
        dtMain.Rows.Add(HQtr_NAME)

        For m = 0 To ColorArr.Count - 1
            ' Each entry splits into row index, column index and a code: "BY" gives bold plus
            ' yellow, "B" bold, "Y" yellow and "I" italic, and any other code is ignored.
            Dim mystr() As String = ColorArr(m).ToString.Split(":")
            lnTr1 = Val(mystr(0))
            lnTr2 = Val(mystr(1))
            If mystr(2) = "BY" Then
                fill = New Font("Tahoma", 8.0, FontStyle.Bold)
                myform.dg.Rows(lnTr1).Cells(lnTr2).Style.font = fill
                myform.dg.Rows(lnTr1).Cells(lnTr2).Style.backcolor = Color.Yellow
            ElseIf mystr(2) = "B" Then
                fill = New Font("Tahoma", 8.0, FontStyle.Bold)
                myform.dg.Rows(lnTr1).Cells(lnTr2).Style.font = fill
            ElseIf mystr(2) = "Y" Then
                myform.dg.Rows(lnTr1).Cells(lnTr2).Style.backcolor = Color.Yellow
            ElseIf mystr(2) = "I" Then
                fill = New Font("Tahoma", 8.0, FontStyle.Italic)
                myform.dg.Rows(lnTr1).Cells(lnTr2).Style.font = fill
            End If
        Next
        JK_CloseProgressbar()
        mytemp.Dispose()
        dtMain.Dispose()
        mycon.Close()

    End Sub

    ''' <summary>
    ''' Returns a ListDictionary whose key "1" holds the incremented DispStack and key "2" the
    ''' DispRecord array.
    ''' </summary>
    Function DiscountList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object


        On Error Resume Next
        Dim mycon As New OleDb.OleDbConnection

        mycon.ConnectionString = constring
        mycon.Open()


        Dim gResult As New Collections.Specialized.ListDictionary
        Dim DataGrid1 As New Windows.Forms.DataGrid
        ' MODULE TO PLACE BY DISCOUNT LIST

        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""


        '*************** UNIVERSAL PRINT STARTS HERE ************'

        DispStack = DispStack + 1
        ' Slot 0 takes a pipe-delimited title entry, and slots 1-6 keep the form, the connection
        ' string and four date strings beside it.
        DispRecord(DispStack, 0) = ("List Of The Discount" & "|" & "PMS" & "|" & 3)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(P_Dt1)
        DispRecord(DispStack, 4) = CStr(P_Dt2)
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        '*************** UNIVERSAL PRINT ENDS HERE ************'

        'CALL PROCEDURE

        Call ar_DiscountList(myform, constring, CStr(P_Dt1), CStr(P_Dt2), cddt1, cddt2, dtMain, LoginOperator, "", "", 0)
        ' DispStack is ByVal, so this dictionary is how the caller receives the raised position;
        ' writes into DispRecord are already visible because arrays are references.
        gResult.Clear()
        gResult.Add("1", DispStack)
        gResult.Add("2", DispRecord)
        mycon.Close()
        Return gResult

    End Function


End Class
