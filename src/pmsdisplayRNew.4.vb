' Part of a report display form that shows query results in the grid dg and acts on them from
' menus, toolbars and the mouse. A column drag runs through MouseDown, MouseMove, DragOver and
' DragDrop, which share the member intDragColumn: the press picks the column, the move starts the
' drag, the hover accepts it and the drop reorders the columns. Toolbar_Click picks its action by
' each menu item's Tag, and some of its cases keep on/off state in the item's caption. Each report
' menu item builds a ReportEssNet object and hands it this form, ADOStrcnn, cdt1, cdt2, DispStack
' and DispRecord, so report output comes back into this form.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Data.OleDb
Imports System.Math
Imports System.String
Partial Friend Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form

    Private Sub UseDate1_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles UseDate1.KeyPress
        ' Enter (code 13) sends a Tab keystroke, which moves focus to the next control in tab
        ' order, so the date fields can be filled in without the mouse.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        On Error Resume Next
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{Tab}")
        End If
    End Sub

    Private Sub UseDate2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UseDate2.Enter
        On Error Resume Next
        ' Selecting all text on entry means the first key typed replaces the old date instead of
        ' being inserted into it.
        UseDate2.SelectAll()
    End Sub

    Private Sub UseDate2_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles UseDate2.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        On Error Resume Next
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{Tab}")
        End If
    End Sub

    Private Sub dg_OLEDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dg.DragOver
        On Error Resume Next
        ' Both branches set the same effect, so a drag of any data over the grid is accepted as a
        ' copy that may scroll, and the DragDrop handler runs when the button is released.
        If e.Data.GetDataPresent(1) Then
            e.Effect = DragDropEffects.Copy Or DragDropEffects.Scroll
        Else
            e.Effect = DragDropEffects.Copy Or DragDropEffects.Scroll
        End If
    End Sub

    Private Sub dg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dg.MouseDown
        ' A press on a column header picks the column to drag; anywhere else picks none, and so
        ' does a press on the header's last 4 pixels, where the grid starts a column resize.
        Dim ri As DataGridView.HitTestInfo = dg.HitTest(e.X, e.Y)
        intDragColumn = If(ri.Type = DataGridViewHitTestType.ColumnHeader AndAlso e.X < dg.GetCellDisplayRectangle(ri.ColumnIndex, -1, False).Right - 4, ri.ColumnIndex, -1)
    End Sub

    Private Sub dg_OLEStartDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dg.MouseMove
        ' Moving onto another column with the button held starts the drag that dg_OLEDragDrop ends.
        If e.Button = MouseButtons.Left AndAlso intDragColumn >= 0 AndAlso dg.Cursor <> Cursors.SizeWE AndAlso dg.HitTest(e.X, e.Y).ColumnIndex <> intDragColumn Then
            dg.DoDragDrop(intDragColumn, DragDropEffects.Copy)
        End If
    End Sub

    Private Sub dg_OLEDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dg.DragDrop
        On Error Resume Next
        Dim ri As DataGridView.HitTestInfo
        ' DragEventArgs carries screen coordinates, so the drop point is converted to grid client
        ' coordinates before the hit test.
        ri = dg.HitTest(dg.PointToClient(New Point(e.X, e.Y)).X, dg.PointToClient(New Point(e.X, e.Y)).Y)
        ' Moves the column whose index is in intDragColumn to the display position of the column
        ' under the drop point. If the point is not over a column the index is -1, the lookup
        ' throws, and On Error Resume Next leaves the column at its own position. The new order is
        ' laid down from the left, each place corrected where Mono's grid leaves its column elsewhere.
        Dim order As List(Of DataGridViewColumn) = dg.Columns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex).ToList()
        ' onto first takes the dragged column's own display index, so if the next line throws for
        ' a drop outside any column, this value stays and the reorder puts the column back where
        ' it was.
        Dim onto As Integer = dg.Columns.Item(intDragColumn).DisplayIndex
        onto = dg.Columns.Item(ri.ColumnIndex).DisplayIndex
        order.Remove(dg.Columns.Item(intDragColumn))
        ' Example with A, B, C, D at display indices 0 to 3: dragging B onto D gives onto 3,
        ' removal leaves A, C, D, and insertion at 3 gives A, C, D, B. Dragging D onto A gives
        ' onto 0 and the order D, A, B, C.
        order.Insert(onto, dg.Columns.Item(intDragColumn))
        For k As Integer = 0 To order.Count - 1
            ' Indices are assigned in list order from 0, so after the loop the display indices run
            ' 0 to Count - 1 with no gaps or duplicates.
            order(k).DisplayIndex = k
            JK_CorrectDisplayIndexInDataGrid(dg, order(k), k)
        Next
    End Sub


    Private Sub Form11_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        On Error Resume Next

        Dim BolDirectAsk As Object

        Dim BolHideAllMode As Object

        Dim BolCancelExit As Boolean

        Dim NewWinFlag As Boolean
        NewWinFlag = False

        ' BolDirectAsk, BolHideAllMode and BolCancelExit are fresh locals here. An uninitialised
        ' Object holds Nothing, and with Option Strict Off, Nothing = True evaluates to False, so
        ' this block is skipped. NewWinFlag stays False, and the test below sets MenuDisp to 0 on
        ' each close.
        If BolDirectAsk = True Then
            If BolHideAllMode = True And DispStack > 0 Then
            End If

            If DispStack <= 0 And BolCancelExit = False Then
                BolDirectAsk = False
                NewWinFlag = False
            End If

            ' When DispStack is positive, NewWinFlag is set to True, and that keeps MenuDisp from
            ' being reset below.
            If DispStack > 0 Then
                NewWinFlag = True
            End If
        End If

        If NewWinFlag = False And BolDirectAsk = False Then
            MenuDisp = 0
        End If

    End Sub

    Private Sub MSHFlexGrid1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub ToolStripBtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripBtnClose.Click

        ' Close the tool-window.

        On Error Resume Next

        ' Hiding the right tool strip panel closes the tool window. The label lblGSTR is then
        ' given the grid's width so the two stay aligned.
        ToolStripContainer1.RightToolStripPanel.Visible = False
        dg.Width = dg.Width
        lblGSTR.Width = dg.Width

    End Sub

    Private Sub Toolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AscendingToolStripMenuItem.Click, MinColumnToolStripMenuItem.Click, MinRowToolStripMenuItem.Click, MaxColumnToolStripMenuItem.Click, MaxRowToolStripMenuItem.Click, SUMColumnToolStripMenuItem.Click, SUMRowToolStripMenuItem.Click, ClearSubTotalToolStripMenuItem.Click, SubTotalToolStripMenuItem.Click, RemoveColToolStripMenuItem.Click, RemoveRowToolStripMenuItem.Click, InsertColToolStripMenuItem.Click, InsertRowToolStripMenuItem.Click, FreezeToolStripMenuItem.Click, SplitToolStripMenuItem.Click, EditableToolStripMenuItem.Click, GetDefaultColPosToolStripMenuItem.Click, SaveDefaultColPosToolStripMenuItem.Click, ReplaceToolStripMenuItem.Click, FindToolStripMenuItem.Click, ToPDFToolStripMenuItem.Click, ToHTMLToolStripMenuItem.Click, ToWordToolStripMenuItem.Click, ToExcelToolStripMenuItem.Click, DescendingToolStripMenuItem.Click

        Dim ExportExcelFileName, MyMasterDBName, SavedReportName, FindText As Object

        Dim BolHeaderLine, CommaSaperateNumber As Object

        Dim Adox As New ADODB.Connection

        Dim ToolItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Tag, not caption, selects the action, because the Edit, Split and Freeze items rewrite
        ' their captions.
        Select Case ToolItem.Tag
            Case "sdefcp"
                ' The ADO connection opens with the shared connection string only for the two
                ' column-position cases. The title of the grid's third parent names the report
                ' whose column layout is saved or restored.
                Adox.Open(ADOStrcnn)
                JK_ModExcelForGridView.Sk_SaveReportDefColPosOnDgv(dg.Parent.Parent.Parent.Text, dg, Adox, "", False)
            Case "gdefcp"
                Adox.Open(ADOStrcnn)
                JK_ModExcelForGridView.Sk_GetReportDefColPosOnDgv(dg.Parent.Parent.Parent.Text, dg, Adox)

            Case "EditGrid"
                ' As with Freeze, the caption carries the state, so the Tag keeps selecting this case.
                If ToolItem.Text = "Editable" Then
                    ToolItem.Text = "Noneditable"
                    ' BeginEdit(True) puts the current cell into edit mode with its contents
                    ' selected. EndEdit in the other branch commits any pending edit.
                    dg.BeginEdit(True)
                Else
                    ToolItem.Text = "Editable"
                    dg.EndEdit()
                End If

            Case "SplitGrid"
                ' Only the caption toggles here. Nothing else about the grid changes.
                If ToolItem.Text = "Split" Then
                    ToolItem.Text = "Unsplit"
                Else
                    ToolItem.Text = "Split"
                End If

            Case "FreezeGrid"
                ' The caption, not the Tag, carries the freeze state between clicks. With no
                ' current cell, as in an empty grid, the click does nothing.
                If dg.CurrentCell Is Nothing Then Exit Sub
                If ToolItem.Text = "Unfreeze" Then
                    ToolItem.Text = "Freeze"
                    Dim colIndex As Integer = dg.CurrentCell.ColumnIndex
                    ' Unfreezing the first column unfreezes every column displayed to its right.
                    dg.Columns(0).Frozen = False
                Else
                    ToolItem.Text = "Unfreeze"
                    Dim colIndex As Integer = dg.CurrentCell.ColumnIndex
                    ' In a DataGridView, freezing a column also freezes every column displayed to
                    ' its left, so the frozen area runs from the first column through the current
                    ' one.
                    dg.Columns(colIndex).Frozen = True
                End If

            Case "sortasc"
                ' Sorts by the current cell's column. With no current cell there is nothing to sort by.
                If dg.CurrentCell Is Nothing Then Exit Sub
                ' dg.Sort with a column and direction raises SortCompare for each pair of values.
                ' Dgview_SortCompare handles that event for the first column.
                dg.Sort(dg.Columns(dg.CurrentCell.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)

            Case "sortdesc"
                If dg.CurrentCell Is Nothing Then Exit Sub
                dg.Sort(dg.Columns(dg.CurrentCell.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)

            Case "irow"
            Case "icol"

            Case "rrow"
            Case "rcol"

            Case "stotal"
            Case "ctotal"
                ' CommaSaperateNumber is a local that starts as Nothing, which compares unequal to
                ' True, so this click sets it to True. The value does not last beyond this call.
                If CommaSaperateNumber = True Then
                    CommaSaperateNumber = False
                Else
                    CommaSaperateNumber = True
                End If

            Case "fsumr"
            Case "fsumc"
            Case "fmaxr"
            Case "fmaxc"
            Case "fminr"
            Case "fminc"
            Case "chart"

            Case "excel"
                ' The grid and this form go to the Excel export helper. The Word and HTML exports
                ' below take only the grid.
                JK_ModExcelForGridView.JK_CopyToExcelOnDgv(dg, 2, 1, Nothing, Me)


            Case "word"
                JK_ModExcelForGridView.ExportToWordOnDgv(dg)
            Case "html"
                JK_ModExcelForGridView.ExportToHTMLKOnDgv(dg)
            Case "pdf"

            Case "find"

            Case "findnext"


        End Select

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        On Error Resume Next
        ' Closing goes through Command1_Click, which receives the same sender and event data.
        Command1_Click(sender, e)
    End Sub

    Private Sub MenuOverwriteSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The report name comes from the title of the grid's third parent, the same key the
        ' toolbar's column-position cases use.
        Dim ReportName As Object = dg.Parent.Parent.Parent.Text
        Dim adox As ADODB.Connection
        If dg.Rows.Count > 0 Then

            ' Concatenating with "" turns a Nothing cell value into an empty string, so a grid
            ' whose first cell is blank or unset counts as showing no report.
            If dg.Item(0, 0).Value & "" = "" Then
                MsgBox("Please Display Any Report First. !!", MsgBoxStyle.Information, "PMS")
                Exit Sub
            End If

        Else
            MsgBox("Please Display Any Report First. !!", MsgBoxStyle.Information, "PMS")
            Exit Sub
        End If
        ' The text of ComboSavedBox is passed as the saved layout's name. The combo is cleared
        ' afterwards so the next save starts without a name.
        Sk_SaveReportDefColPos(ReportName, dg, adox, ComboSavedBox.Text, False)
        ComboSavedBox.Text = ""
    End Sub

    Private Sub MenuSaveMakeDefaultSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        On Error Resume Next
        Dim ReportName As Object = dg.Parent.Parent.Parent.Text
        Dim adox As ADODB.Connection
        If dg.Rows.Count > 0 Then

            ' Unlike the overwrite handler, this test calls ToString on the value itself. A
            ' Nothing value throws here, and On Error Resume Next carries on from there.
            If dg.Item(0, 0).Value.ToString = "" Then
                MsgBox("Please Display Any Report First. !!", MsgBoxStyle.Information, "PMS")
                Exit Sub
            End If

        Else
            MsgBox("Please Display Any Report First. !!", MsgBoxStyle.Information, "PMS")
            Exit Sub
        End If

        JK_SettingDisplayBoard(IIf(NewWinFlag > 0, adox, Me))

    End Sub


    Private Sub ColReportSavedBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ToolStripBtnMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    Private Sub ToolStripContainer1_ContentPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStripContainer1.MouseDown
        ' Capture right mouse clicks.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' The popup menu opens at the click location, taken relative to the control that
            ' raised the event, so it appears under the pointer.
            PopupMenuForm11.Visible = True
            PopupMenuForm11.Show(CType(sender, Control), e.Location)
        End If
    End Sub


    Private Sub pmsdisplayRNew_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        On Error Resume Next
        Dim SavePeriod As Object
        ' SavePeriod is a local Object holding Nothing, which compares as False, so each repaint
        ' clears the check mark on the current-period menu item.
        If SavePeriod = True Then
            PopupMenuCurrentReportPeriod.Checked = True
        Else
            PopupMenuCurrentReportPeriod.Checked = False
        End If

    End Sub


    Private Sub Dgview_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dg.SortCompare
        If e.Column.Index = 0 Then

            Try
                ' The first column sorts by integer value rather than by text: 5 against 12 gives
                ' -1, so 5 comes first, while text order would put "12" first. Equal values give
                ' 1.
                e.SortResult = If(CInt(e.CellValue1) < CInt(e.CellValue2), -1, 1)
                ' If either value can't be converted to Integer, the exception skips this line,
                ' Handled stays False, and the grid falls back to its own comparison for that
                ' pair.
                e.Handled = True
            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub dg_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg.CellContentClick

    End Sub

    Private Sub dg_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg.CellLeave
        On Error Resume Next
        ' With one row or fewer, no highlight is cleared. With On Error Resume Next, a missing
        ' current cell only skips the check.
        If dg.Rows.Count > 1 Then
            ' Only a cell painted Lime by dg_CellStateChanged goes back to white, so a cell with
            ' any other colour set on it keeps that colour.
            If dg.CurrentCell.Style.BackColor.Equals(System.Drawing.Color.Lime) Then
                dg.CurrentCell.Style.BackColor = Color.White
            End If
        End If

    End Sub

    Private Sub dg_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg.CellEnter

    End Sub

    Private Sub dg_CellStateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellStateChangedEventArgs) Handles dg.CellStateChanged
        On Error Resume Next
        If dg.Rows.Count > 1 Then
            ' The test reads InheritedStyle, the colour the cell actually shows after row, column
            ' and grid defaults apply. Only a cell that would show white is marked Lime, and
            ' dg_CellLeave undoes the mark.
            If dg.CurrentCell.InheritedStyle.BackColor.Equals(System.Drawing.Color.White) Then
                dg.CurrentCell.Style.BackColor = Color.Lime
            End If
        End If
    End Sub


    Public Sub dgClear(ByRef dg As Object)
        On Error Resume Next
        ' The data source is detached first because a DataGridView refuses to clear the rows of a
        ' bound grid. Columns are cleared last, once no rows refer to them.
        dg.DataSource = Nothing
        dg.Rows.Clear()
        dg.Columns.Clear()
    End Sub

    Private Sub AreaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AreaToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        ' This second statement replaces the GoTo handler set on the line before, so an error in
        ' this method carries on at the next statement.
        On Error Resume Next
        ' The two values cdt1 and cdt2 go to the report call as gp and gp1. SelParam and
        ' RptHeading are passed still holding Nothing.
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' The report method receives this form, the connection string, and the shared DispStack
        ' and DispRecord values, so its output and any change to that state come back through
        ' these arguments.
        clsManu.AreaList(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub HeadQuaterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeadQuaterToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' This follows the Area item's pattern, with only the ReportEssNet method changed. The
        ' same cdt1, cdt2 and shared state are passed.
        clsManu.HeadList(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub DiscountToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiscountToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Discount report: the same parameters as the other report items, with empty strings in
        ' the last two arguments.
        clsManu.DiscountList(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub SchemeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchemeToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Scheme report, called with the same argument list as the Discount and Area items.
        clsManu.SchemeList(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub BillWiseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BillWiseToolStripMenuItem.Click

        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' This bill-wise report takes the same argument list as the other menu reports, so the
        ' form and shared state pass through unchanged.
        clsManu.SK_DoctorSalePartyBillWise_MAIN(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next

    End Sub

    Private Sub ProductWiseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProductWiseToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' The product-wise counterpart of the bill-wise report, built from the same cdt1 and cdt2
        ' values.
        clsManu.SK_DoctorSaleProductWise_MAIN(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub CompanyWiseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompanyWiseToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Company-wise report. As in the other handlers, errors in the call continue at the next
        ' statement, so the method still reaches Exit Sub.
        clsManu.ar_RefByReportCompanyWise(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub CommissionProductToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommissionProductToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Commission report by party, with the standard argument list used by all these menu
        ' items.
        clsManu.SK_DoctorSalesCommissionParty(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub CommissionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommissionToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Commission report by group or company, again with SelParam and RptHeading passed as
        ' Nothing.
        clsManu.SK_DoctorSalesCommissionGrpComp(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub ProductDetailToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProductDetailToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' The product detail report takes the same argument list as the other items, so changing
        ' that list in ReportEssNet means changing every one of these handlers.
        clsManu.Sk_ProdCompositionDetail_100210(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub


    Private Sub CompanyWiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompanyWiseToolStripMenuItem1.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Company-wise short list, built from this form and the shared values like the items
        ' above.
        clsManu.ar_ShortListProdCompany_Main(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub CurrentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentToolStripMenuItem.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Short list up to date, called with the same form, connection string and period values.
        clsManu.ar_ShortListProdAllUptoDate(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub SupplierToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupplierToolStripMenuItem1.Click
        Dim SelParam As Object
        Dim RptHeading As Object
        Dim gp As Object
        On Error GoTo Err_handle
        On Error Resume Next
        gp = cdt1
        Dim gp1 As Object
        gp1 = cdt2
        Dim clsManu As New ReportEssNet()
        clsManu = New ReportEssNet()
        ' Breakage report by party. Its error handling matches every other report item in this
        ' file.
        clsManu.ar_BreakageReportParty_Main(Me, ADOStrcnn, SelParam, gp, gp1, DispStack, DispRecord, RptHeading, "", "")
        Exit Sub
Err_handle:
        MsgBox(Err.Description)
        Resume Next
    End Sub

End Class
