' Shows a grid listing each area with its state name. AreaList records the request on a
' caller-held display stack and calls AreaListSub. AreaListSub queries areas joined to states,
' copies the rows into a three-column table, appends a total row and binds the table to the form's
' grid. It styles cells from "row:column:flag" entries queued while filling, so styling must
' follow binding.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

#Region "List of the Area"

    Sub AreaListSub(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional RptMenuPath As String = "", Optional RptLegend As String = "", Optional letterformat As Integer = 0)
        ' A failing statement is skipped rather than raised, so if the open or query fails, ds
        ' stays empty and the grid shows only blank rows with no total.
        On Error Resume Next
        Dim ocn1 As New OleDbConnection
        ocn1.ConnectionString = constring
        ocn1.Open()
        Dim ds As New DataTable
        Dim ad As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim sCdt1 As String
        sCdt1 = ""
        Dim qry As String = String.Empty
        dtMain = Nothing
        dtMain = New DataTable
        Dim rcnt, i, slno As Integer, nr As DataRow
        Dim sliplno As String
        Dim gfont As Font
        Dim arrRow As New ArrayList
        Dim strToRow() As String
        Dim sfrom As Integer
        Dim sto As Integer

        myform.Text = "List Of The Area"
        myform.lblGSTR.Text = "LIST OF THE AREA"
        myform.Show()

        JK_ShowProgressbar("List Of The Area", "Preparing...", myform, 0, 0, "")
        ' When this returns True, the adapter is disposed, the connection closed and the routine
        ' exits; the same check runs before each row is copied.
        If JK_ReSetProgressbar("List Of The Area", "Preparing...", 0, 0, "", -1) Then
            ad.Dispose()
            ocn1.Close()
            Exit Sub
        End If
        dtMain = Nothing
        dtMain = New DataTable

        ' The left join keeps areas without a matching state, leaving their state name empty; rows
        ' come ordered by state number.
        qry = "select area.areano as [distNO],area.areaname as AREANAME ,state.statename as STATENAME from area  LEFT JOIN state ON area.stateno=state.stateno order by area.stateno"
        ad.SelectCommand = New OleDbCommand(qry, ocn1)
        ad.Fill(ds)
        sfrom = ds.Rows.Count

        dtMain = Nothing
        dtMain = New DataTable

        dtMain.Columns.Add(New DataColumn("NO", GetType(String)))
        dtMain.Columns.Add(New DataColumn("AREA NAME", GetType(String)))
        dtMain.Columns.Add(New DataColumn("STATE NAME", GetType(String)))
        Dim gtotal

        gtotal = 0
        For i = 0 To ds.Rows.Count - 1
            If JK_ReSetProgressbar("List Of The Area", "Preparing...", 0, 0, "", -1) Then
                ad.Dispose()
                ocn1.Close()
                Exit Sub
            End If

            nr = dtMain.NewRow
            dtMain.Rows.Add(nr)
            nr(0) = ds.Rows(i).Item("distNO")
            nr(1) = ds.Rows(i).Item("AREANAME")
            nr(2) = ds.Rows(i).Item("STATENAME")
            gtotal = gtotal + 1
        Next
        ' Two blank rows follow the data and the second carries the total. After the loop i equals
        ' the row count, so with 5 areas, rows 0–4 hold data, row 6 reads "Total : 5" and "6:1:Y"
        ' is queued.
        nr = dtMain.NewRow
        dtMain.Rows.Add(nr)
        nr = dtMain.NewRow
        dtMain.Rows.Add(nr)
        If gtotal > 0 Then
            nr(1) = "Total : " & Val(i)
            arrRow.Add((dtMain.Rows.Count - 1).ToString & ":1:Y")
        End If

        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtMain

        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 120
        myform.dg.Columns(2).Width = 120
        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        nr = dtMain.NewRow
        dtMain.Rows.Add(nr)
        ' Each entry splits into row index, column index and flag: "BY" gives bold and yellow, "B"
        ' bold, "Y" yellow, "I" italic, and any other flag changes nothing.
        For j As Integer = 0 To arrRow.Count - 1
            strToRow = arrRow(j).ToString.Split(":")

            sfrom = Val(strToRow(0))
            sto = Val(strToRow(1))
            If strToRow(2) = "BY" Then
                gfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(sfrom).Cells(sto).Style.font = gfont
                myform.dg.Rows(sfrom).Cells(sto).Style.backcolor = Color.Yellow

            ElseIf strToRow(2) = "B" Then
                gfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(sfrom).Cells(sto).Style.font = gfont

            ElseIf strToRow(2) = "Y" Then
                myform.dg.Rows(sfrom).Cells(sto).Style.backcolor = Color.Yellow

            ElseIf strToRow(2) = "I" Then
                gfont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(sfrom).Cells(sto).Style.font = gfont

            End If

        Next j


        JK_CloseProgressbar()
        ad.Dispose()
        dtMain.Dispose()
        ocn1.Close()
        myform = Nothing
    End Sub

    Function AreaList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next
        Dim dictMain As New Collections.Specialized.ListDictionary
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        ' DispStack is passed by value, so the caller sees the incremented depth only through the
        ' returned dictionary.
        DispStack += 1
        ' Slot 0 joins a title, a tag and 3 with "|"; slots 1–4 keep the form, connection string
        ' and two dates.
        DispRecord(DispStack, 0) = "List Of The Area|PMS|" & CStr(3)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(cdt1)
        DispRecord(DispStack, 4) = CStr(cdt2)
        AreaListSub(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)
        dictMain.Add("1", DispStack)
        dictMain.Add("2", DispRecord)
        ' Key "1" holds the new stack depth and key "2" the record array.
        Return dictMain
    End Function

#End Region
End Class
