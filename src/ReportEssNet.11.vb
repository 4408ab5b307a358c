' Builds an area listing report in a form's grid. AreaListSub_g queries each area with its state
' name into a DataTable, then appends a blank row and a total row. It binds the table to the grid
' and styles cells from a list of "row:column:code" entries. HeadList clears the grid and pushes
' an entry describing the head quarter report onto a display stack array. It then calls
' HeadListsub to fill the grid and returns the stack position and the array in a dictionary.
Imports Microsoft.Office.Interop
Imports System.Data.OleDb


Partial Public Class ReportEssNet

    Public Sub AreaListSub_g(ByVal myform As Object, ByVal constring As String, ByVal cddt1 As String, ByVal cddt2 As String, ByVal cdt1 As Date, ByVal cdt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)

        ' Any statement that fails, such as opening the connection, filling or styling, is skipped
        ' and execution continues, so the report can come out partly built instead of raising an
        ' error.
        On Error Resume Next
        Dim cn As New OleDbConnection
        cn.ConnectionString = constring
        cn.Open()
        Dim dt As New DataTable
        Dim da As New OleDbDataAdapter
        Dim cm As New OleDbCommand
        Dim ssql As String = ""
        dtMain = Nothing
        dtMain = New DataTable
        Dim cnt As Integer
        Dim ssind As Integer
        Dim csrno As Integer, crow As DataRow
        Dim dfont As Font

        Dim a_ary As New ArrayList
        Dim newphead As Boolean

        With myform
            myform.lblGSTR.Text = "LIST OF THE AREA"
            .Show()
        End With

        Call JK_Modprogress.JK_ShowProgressbar("List Of The Area", "Preparing...", myform, 0, 0, "")

        ' When the reset reports True, the adapter and connection are released and the routine
        ' leaves before any query runs.
        If JK_Modprogress.JK_ReSetProgressbar("List Of The Area", "Preparing...", 0, 0, "", -1L) = True Then
            da.Dispose()
            cn.Close()
            Exit Sub
        End If

        dtMain = Nothing


        dtMain = New DataTable


        ' The LEFT JOIN keeps areas whose stateno has no matching state, leaving their state
        ' column empty, and rows come out ordered by state number.
        ssql = "select area.areano as [NO]," & _
                "area.areaname as [AREA NAME] ," & _
                "state.statename as [STATE NAME ] from area  LEFT JOIN state ON area.stateno=state.stateno order by area.stateno"

        da.SelectCommand = New OleDbCommand(ssql, cn)
        da.Fill(dtMain)


        ' The count is taken before the extra rows are added, so the total counts only area rows.
        cnt = dtMain.Rows.Count

        crow = dtMain.NewRow
        dtMain.Rows.Add(crow)
        csrno = csrno + 1

        crow = dtMain.NewRow
        dtMain.Rows.Add(crow)
        ' Column 1 is AREA NAME, so the total appears under the names; with 12 areas it reads
        ' "Total : 12".
        crow(1) = "Total : " & Val(cnt)

        ' With 12 areas, rows 0 to 11 hold data, row 12 is blank and row 13 is the total, giving
        ' the entry "13:1:Y".
        a_ary.Add(dtMain.Rows.Count - 1 & ":" & 1 & ":Y")

        With myform
            .dg.DataSource = Nothing
            .dg.DataSource = dtMain
            .dg.Columns(0).Width = 60
            .dg.Columns(1).Width = 120
            .dg.Columns(2).Width = 120
            .dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        crow = dtMain.NewRow
        dtMain.Rows.Add(crow)

        Dim csrow As Integer
        Dim sslvl As Integer
        For lopr1 As Integer = 0 To a_ary.Count - 1
            Dim lvary() As String = a_ary(lopr1).ToString.Split(":")
            csrow = Val(lvary(0))
            sslvl = Val(lvary(1))
            If lvary(2) = "BY" Then
                dfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(csrow).Cells(sslvl).Style.font = dfont

                myform.dg.Rows(csrow).Cells(sslvl).Style.backcolor = Color.Yellow
            ElseIf lvary(2) = "B" Then
                dfont = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(csrow).Cells(sslvl).Style.font = dfont

            ElseIf lvary(2) = "Y" Then
                myform.dg.Rows(csrow).Cells(sslvl).Style.backcolor = Color.Yellow
            ElseIf lvary(2) = "I" Then
                dfont = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(csrow).Cells(sslvl).Style.font = dfont
            End If

NextLvl:
        Next

        Call JK_Modprogress.JK_CloseProgressbar()

        da.Dispose()
        dtMain.Dispose()
        cn.Close()
        cn = Nothing
        myform = Nothing

    End Sub

    Function HeadList(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal DispStack As Object, ByVal DispRecord(,) As Object, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "") As Object
        On Error Resume Next
        Dim cn As New OleDbConnection
        cn.ConnectionString = constring
        cn.Open()
        Dim dictMain As New Collections.Specialized.ListDictionary
        Dim dgMain As New DataGrid
        Dim MenuString As String = ""
        With myform.dg
            .Rows.Clear()
            .Columns.Clear()
        End With
        myform.lblGSTR.text = ""
        ' Slot 0 holds the title, "PMS" and level 3 joined by bars, and slots 1 to 4 hold the
        ' form, the connection string and two date strings.
        DispStack += 1
        DispRecord(DispStack, 0) = "List Of Head Quarter|PMS|" & CStr(3)
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = CStr(cdt1)
        DispRecord(DispStack, 4) = CStr(cdt2)
        HeadListsub(myform, constring, P_Dt1, P_Dt2, cddt1, cddt2, dtMain, LoginOperator, "", "", 0)

        dictMain.Clear()
        ' DispStack is passed ByVal, so key "1" is how the caller gets the incremented position
        ' back.
        dictMain.Add("1", DispStack)
        dictMain.Add("2", DispRecord)
        cn.Close()

        Return dictMain
    End Function

End Class
