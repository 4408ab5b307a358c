' Lists the parties with account type 1 that have no invoices between two dates in any of the
' invoice types the user ticks. The user picks sale, transfer-out and pack in a selection dialog.
' The party codes found in the chosen tables are joined into one list, and a NOT IN filter on
' PARTY uses that list. The resulting rows land in dtmain between blank rows, followed by a total
' row, and dtmain is bound to the form's grid. Cell styles are then applied from
' "row:column:style" strings collected in an ArrayList.
Imports System
Imports Microsoft.Office.Interop
Imports System.Data
Imports System.Data.OleDb


Imports System.Drawing.Color
Imports System.Data.SqlClient
Imports System.Data.Common
Imports AxMSHierarchicalFlexGridLib
Imports VB = Microsoft.VisualBasic


Partial Public Class ReportEssNet

    Public Sub ar_NonTransactedParty(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtmain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Under On Error Resume Next, a statement that fails is skipped and the next one runs, so
        ' a failed query leaves its table unfilled rather than stopping the report.
        On Error Resume Next
        pmsConnectionString = constring
        Dim cn As New OleDb.OleDbConnection
        pmsOpenConnection(cn)


        Dim da As New OleDbDataAdapter, dt As New DataTable, dr As DataRow, lastcell As Integer, rowno As Integer
        Dim txt As String = String.Empty, tbl1 = String.Empty, tbl2 As String, fld As String
        Dim mynull As String = String.Empty
        Dim I As Integer, chk1 As Integer, chk2 As Integer, chk3 As Integer, ft As Font, arl As New ArrayList
        ' tbl1 is reused below to hold the SQL text once the dialog has been read.
        tbl1 = "|SL|SALE, TRANSFEROUT, PACK"
        fld = "SELECT TYPE"
        mynull = "1"
        tbl2 = "3000"
        Dim custitle As String

        custitle = "Select Invoice Type Report"
        Call JK_LoadCusparty(tbl1, 1, fld, tbl2, mynull, 1, cn, 0, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", custitle)

        ' Ending here, before any query, means nothing is added to dtmain or shown.
        If SK_FrmCusparty.JK_Close = True Then
            cn.Close()
            Exit Sub
        End If
        ' Grid rows 0, 1 and 2 are read as the sale, transfer-out and pack choices, in that order.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
            chk1 = 1
        Else
            chk1 = 0
        End If

        If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
            chk2 = 1
        Else
            chk2 = 0
        End If

        If SK_FrmCusparty.DataGridView1.Rows(2).Cells(0).Value = True Then
            chk3 = 1
        Else
            chk3 = 0
        End If

        ' With no type ticked there would be no SQL to run, so the report ends.
        If chk1 = 0 And chk2 = 0 And chk3 = 0 Then
            cn.Close()
            Exit Sub
        End If

        JK_ShowProgressbar("NONE TRANSACTED PARTY REPORT ", "Preparing...", myform, 0, 0, "")
        ' A True result from JK_ReSetProgressbar ends the report with the connection closed; the
        ' same check runs again after the first query.
        If JK_ReSetProgressbar("NONE TRANSACTED PARTY REPORT", "Preparing...", 0, 0, "", -1) Then
            cn.Close()
            Exit Sub

        End If
        myform.lblGSTR.Text = "NONE TRANSACTED PARTY FROM : " & Format(cdt1, "dd/MM/yy") & " To : " & Format(cdt2, "dd/MM/yy") & " As On : " & Format(Today, "dd/MM/yy")
        myform.text = "Customer With No Billing"
        myform.show()
        Dim pcode As String = ""
        tbl1 = ""
        ' The query is built in sale, transfer-out, pack order, and each later part is joined with
        ' UNION, which drops duplicate codes. For example, ticking sale and pack gives "SELECT
        ' sale.pcode ... UNION SELECT PACK.pcode ...". The dates go between # marks, so P_Dt1 and
        ' P_Dt2 must be in a form the OLE DB provider reads as dates.
        If chk1 = 1 Then
            tbl1 = "SELECT sale.pcode FROM sale WHERE SALE.INVDATE between # " + P_Dt1 + "# and # " + P_Dt2 + "#"
        End If

        If chk2 = 1 Then
            If tbl1 = "" Then
                tbl1 = "SELECT TRANSFEROUT.pcode FROM TRANSFEROUT WHERE TRANSFEROUT.INVDATE between # " + P_Dt1 + "# and # " + P_Dt2 + "#"
            Else
                tbl1 = tbl1 & " UNION SELECT TRANSFEROUT.pcode FROM TRANSFEROUT WHERE TRANSFEROUT.INVDATE between # " + P_Dt1 + "# and # " + P_Dt2 + "#"
            End If
        End If

        If chk3 = 1 Then
            If tbl1 = "" Then
                tbl1 = " SELECT PACK.pcode FROM PACK WHERE PACK.INVDATE between # " + P_Dt1 + "# and # " + P_Dt2 + "#"
            Else
                tbl1 = tbl1 & " UNION SELECT PACK.pcode FROM PACK WHERE PACK.INVDATE between # " + P_Dt1 + "# and # " + P_Dt2 + "#"
            End If
        End If

        da.SelectCommand = New OleDbCommand(tbl1, cn)
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            rowno = rowno + 1
            ' Codes are joined with commas and no quotes, so codes 12 and 40 become "12,40" inside
            ' NOT IN.
            For I = 0 To dt.Rows.Count - 1
                If pcode = "" Then
                    pcode = dt.Rows(I)("PCODE")
                Else
                    pcode = pcode & "," & dt.Rows(I)("PCODE")
                End If
                rowno = rowno + 1
            Next I
        End If
        If JK_ReSetProgressbar("NONE TRANSACTED PARTY REPORT", "Preparing...", 0, 0, "", -1) Then
            cn.Close()
            Exit Sub
        End If


        ' This blank first row is added before Fill, so the party rows are appended after it.
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)

        ' When no invoice code was found, every party with account type 1 is listed.
        If pcode = "" Then
            tbl1 = "SELECT PARTY.PNAME AS [PARTY NAME], PARTY.ADDRESS1 AS ADDRESS, PARTY.CITY AS CITY, DISTRICT.DISTRICTNAME AS [DISTRICT NAME], PARTY.PHONE1 AS [PHONE NO] FROM PARTY LEFT JOIN DISTRICT ON DISTRICT.DISTRICTNO=PARTY.PARTYDISTRICT WHERE PARTY.ACCOUNTTYPE=1 ORDER BY PARTY.PNAME"
        Else
            tbl1 = "SELECT PARTY.PNAME AS [PARTY NAME], PARTY.ADDRESS1 AS ADDRESS, PARTY.CITY AS CITY, DISTRICT.DISTRICTNAME AS [DISTRICT NAME], PARTY.PHONE1 AS [PHONE NO] FROM PARTY LEFT JOIN DISTRICT ON DISTRICT.DISTRICTNO=PARTY.PARTYDISTRICT WHERE PARTY.PCODE NOT IN (" & pcode & ") AND PARTY.ACCOUNTTYPE=1 ORDER BY PARTY.PNAME"
        End If

        da.SelectCommand = New OleDbCommand(tbl1, cn)
        ' The column aliases in the SELECT give the five columns that the width and alignment
        ' steps below index as 0 to 4.
        da.Fill(dtmain)
        lastcell = dtmain.Rows.Count

        ' A blank row separates the party rows from the total row.
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)

        ' The grid's DataSource is cleared before dtmain is bound to it again.
        myform.dg.DataSource = Nothing
        myform.dg.DataSource = dtmain
        myform.dg.Columns(0).Width = 200
        myform.dg.Columns(1).Width = 200
        myform.dg.Columns(2).Width = 100
        myform.dg.Columns(3).Width = 150
        myform.dg.Columns(4).Width = 100


        myform.dg.Columns(0).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = Windows.Forms.DataGridViewContentAlignment.MiddleRight


        dr = dtmain.NewRow
        ' For example, 10 parties give 1 + 10 + 1 + 1 = 13 rows here, and 13 - 3 = 10.
        dtmain.Rows.Add(dr)
        ' The count is taken after this row is added, so it leaves out the leading blank row, the
        ' blank row after the data and this total row.
        dr(1) = "G TOTAL : " & Val(dtmain.Rows.Count - 3)
        ' Each entry encodes grid row, column and style code. This one marks column 1 of the total
        ' row (index 12 in the example) yellow.
        arl.Add((dtmain.Rows.Count - 1).ToString & ":1" & ":Y")
        ' A trailing blank row follows the total, and no style entry refers to it.
        dr = dtmain.NewRow
        dtmain.Rows.Add(dr)

        For sort = 0 To arl.Count - 1

            Dim Y() As String = arl(sort).ToString.Split(":")
            Dim a As Integer = Val(Y(0))
            Dim b As Integer = Val(Y(1))

            If Y(2) = "BY" Then
                ft = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(a).Cells(b).Style.font = ft
                myform.dg.Rows(a).Cells(b).Style.backcolor = System.Drawing.Color.Yellow
            ElseIf Y(2) = "B" Then
                ft = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows(a).Cells(b).Style.font = ft
            ElseIf Y(2) = "Y" Then
                myform.dg.Rows(a).Cells(b).Style.backcolor = System.Drawing.Color.Yellow
            ElseIf Y(2) = "I" Then
                ft = New System.Drawing.Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows(a).Cells(b).Style.font = ft
            End If

        Next



        ' Closing the progress bar and connection here ends the one path that finishes the whole
        ' report.
        JK_CloseProgressbar()
        dt.Dispose()
        cn.Close()
    End Sub



End Class
