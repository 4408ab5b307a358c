Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Tests in one xUnit collection run one at a time, which these need: they drive live forms, a
''' shared timer and the process-wide Console.Out.
''' </summary>
<Collection("Windows")>
Public Class ReportWindowTests
    ''' <summary>The Area list on three areas: rows 9 North, 12 Hills, 10 Beach, a blank, "Total : 3", a blank.</summary>
    Private Shared Function AreaWindow() As QuareNex.pmsdisplayRNew
        ' Each area row ends with a state id, so North and Hills join to Kerala and Beach to Goa,
        ' as the STATE NAME column of the exports shows.
        TestSupport.NewDatabase(
            "INSERT INTO state VALUES (1,'Kerala'),(2,'Goa')",
            "INSERT INTO area VALUES (9,'North',1),(12,'Hills',1),(10,'Beach',2)")
        Dim w = TestSupport.OpenReportWindow()
        w.AreaToolStripMenuItem.PerformClick()
        Return w
    End Function

    Private Shared Function Column(ByVal grid As DataGridView, ByVal col As Integer) As String
        ' Cells are joined with '|', so '||Beach' means two empty cells come first.
        Return String.Join("|", TestSupport.Column(grid, col))
    End Function

    ''' <summary>The column headers in the order the grid shows them.</summary>
    Private Shared Function Order(ByVal grid As DataGridView) As String
        ' The order uses DisplayIndex rather than Index because a header drag changes only where a
        ' column is shown.
        Return String.Join("|", grid.Columns.Cast(Of DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.HeaderText))
    End Function

    ''' <summary>Raises a left-button mouse event of the grid at a point, as the window system does.</summary>
    Private Shared Sub Mouse(ByVal grid As DataGridView, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        ' The On* methods are protected on Control, so they are reached by reflection, and name
        ' must match one of them exactly.
        GetType(Control).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>Puts the caret on a cell and presses a key on the grid.</summary>
    Private Shared Sub Press(ByVal grid As DataGridView, ByVal col As Integer, ByVal row As Integer, ByVal key As Keys)
        grid.CurrentCell = grid(col, row)
        ' OnKeyDown is called directly, so the key reaches the grid's KeyDown handling without
        ' going through the message loop or key preprocessing.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Only one answering timer lives at a time; it keeps ticking after AnswerMessages returns
    ''' until the next call disposes it.
    ''' </summary>
    Private Shared Answering As Timer

    ''' <summary>Answers each message box that opens by pressing the named button; collects the messages.</summary>
    Private Shared Function AnswerMessages(ByVal button As String) As List(Of String)
        ' The list is returned at once and filled later from Tick, so callers read it only after
        ' the actions that raise message boxes.
        Dim seen As New List(Of String)
        If Answering IsNot Nothing Then Answering.Dispose()
        ' A Windows Forms timer ticks on the UI thread even inside a modal box's own message loop,
        ' which lets it press the button while the code under test waits.
        Dim t As New Timer With {.Interval = 50}
        Answering = t
        AddHandler t.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Modal AndAlso f.GetType().Name = "MessageBoxForm" Then
                        seen.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                        ' Dropping '&' lets 'OK' match a caption with a mnemonic such as '&OK';
                        ' First throws if no button matches.
                        f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
                        ' One box is handled per tick: pressing closes a form and changes
                        ' OpenForms, so any further box waits for the next tick.
                        Exit For
                    End If
                Next
            End Sub
        t.Start()
        Return seen
    End Function

    ''' <summary>Runs an export and returns the lines of the file whose path the stand-in prints.</summary>
    Private Shared Function Exported(ByVal item As ToolStripMenuItem) As String()
        ' The export prints the path of the file it wrote, so console output is captured until the
        ' wait below ends.
        Dim out = Console.Out, printed As New IO.StringWriter
        Console.SetOut(printed)
        item.PerformClick()
        ' This runs up to 100 rounds of pumping messages, raising Idle and sleeping 10 ms, and
        ' stops as soon as a line with 'QuareNex-' has been printed.
        For i = 1 To 100
            Application.DoEvents()
            Application.RaiseIdle(EventArgs.Empty)
            If printed.ToString().Contains("QuareNex-") Then Exit For
            Threading.Thread.Sleep(10)
        Next
        Console.SetOut(out)
        ' Trim drops the CR left after splitting on LF; if no marker line was printed, Last throws
        ' and the test fails.
        Return IO.File.ReadAllLines(printed.ToString().Split({vbLf}, StringSplitOptions.None).Last(Function(l) l.Contains("QuareNex-")).Trim())
    End Function

    ''' <summary>Presses inside the header of column col and drops it onto the header of column onto, as the window's drag and drop does.</summary>
    Private Shared Sub DragColumn(ByVal w As QuareNex.pmsdisplayRNew, ByVal col As Integer, ByVal onto As Integer)
        ' Row -1 gives the header cell; the points sit 5 pixels inside its corner, away from the
        ' right border where a press resizes instead.
        Dim pressed = w.dg.GetCellDisplayRectangle(col, -1, False)
        Mouse(w.dg, "OnMouseDown", pressed.X + 5, pressed.Y + 5)
        Mouse(w.dg, "OnMouseUp", pressed.X + 5, pressed.Y + 5)
        Dim header = w.dg.GetCellDisplayRectangle(onto, -1, False)
        ' DragEventArgs takes screen coordinates, hence the conversion; key state 1 is the left
        ' mouse button.
        Dim p = w.dg.PointToScreen(New Point(header.X + 5, header.Y + 5))
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w.dg, {New DragEventArgs(New DataObject("x"), 1, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.Copy)})
    End Sub

    Private Shared Function HtmlRows() As String()
        Dim html = IO.File.ReadAllText(IO.Path.Combine(QuareNex.WArea, "exhtml.htm"))
        ' Each row becomes its cell texts joined by '|' with inner tags stripped; without
        ' Singleline a row broken over lines is not matched, and '<td ?>' matches only a bare cell
        ' tag.
        Return Regex.Matches(html, "<tr>(.*?)</tr>").Cast(Of Match)().Select(Function(m) String.Join("|", Regex.Matches(m.Groups(1).Value, "<td ?>(.*?)</td>").Cast(Of Match)().Select(Function(c) Regex.Replace(c.Groups(1).Value, "<.*?>", "")))).ToArray()
    End Function

    <Fact>
    Public Sub ToolbarSortsByTheCurrentColumnBothWays()
        ' With no list loaded, the sort items only need to return without error.
        TestSupport.NewDatabase()
        Dim w = TestSupport.OpenReportWindow()
        w.AscendingToolStripMenuItem.PerformClick()
        w.DescendingToolStripMenuItem.PerformClick()
        w = AreaWindow()
        w.dg.CurrentCell = w.dg(1, 0)
        w.AscendingToolStripMenuItem.PerformClick()
        ' Blank and total rows are sorted along with the areas: North, Hills, Beach, blank, Total,
        ' blank becomes blank, blank, Beach, Hills, North, Total : 3.
        Assert.Equal("||Beach|Hills|North|Total : 3", Column(w.dg, 1))
        w.dg.CurrentCell = w.dg(1, 0)
        w.DescendingToolStripMenuItem.PerformClick()
        Assert.Equal("Total : 3|North|Hills|Beach||", Column(w.dg, 1))
    End Sub

    <Fact>
    Public Sub FreezeEditableAndSplitToggleAndUnfreezeFromToolbarAndPopup()
        TestSupport.NewDatabase()
        Dim w = TestSupport.OpenReportWindow()
        w.FreezeToolStripMenuItem.PerformClick()
        Assert.Equal("Freeze", w.FreezeToolStripMenuItem.Text)
        w = AreaWindow()
        ' Freeze acts on the current cell's column, and the same item toggles between freezing and
        ' unfreezing.
        w.dg.CurrentCell = w.dg(0, 1)
        w.FreezeToolStripMenuItem.PerformClick()
        Assert.True(w.dg.Columns(0).Frozen)
        Assert.Equal("Unfreeze", w.FreezeToolStripMenuItem.Text)
        w.FreezeToolStripMenuItem.PerformClick()
        Assert.False(w.dg.Columns(0).Frozen)
        Assert.Equal("Freeze", w.FreezeToolStripMenuItem.Text)
        w.FreezeToolStripMenuItem.PerformClick()
        w.PopupMenuUnfreeze.PerformClick()
        Assert.False(w.dg.Columns(0).Frozen)

        w.EditableToolStripMenuItem.PerformClick()
        Assert.Equal("Noneditable", w.EditableToolStripMenuItem.Text)
        Assert.True(w.dg.IsCurrentCellInEditMode)
        w.EditableToolStripMenuItem.PerformClick()
        Assert.Equal("Editable", w.EditableToolStripMenuItem.Text)
        w.SplitToolStripMenuItem.PerformClick()
        Assert.Equal("Unsplit", w.SplitToolStripMenuItem.Text)
        w.SplitToolStripMenuItem.PerformClick()
        Assert.Equal("Split", w.SplitToolStripMenuItem.Text)
    End Sub

    <Fact>
    Public Sub ExportsCarryTheHeaderAndEveryRowOrOnlyTheMarkedColumns()
        Dim w = AreaWindow()
        ' Every box raised by the exports gets OK; at the end, each collected text must start with
        ' 'Unable to load'.
        Dim messages = AnswerMessages("OK")
        w.dg.CurrentCell = w.dg(1, 0)
        w.AscendingToolStripMenuItem.PerformClick()

        ' The CSV has a title line, the header, the two blank rows as ',,', the areas in sorted
        ' order with number and state, then the total.
        Assert.Equal(New String() {"LIST OF THE AREA,,", "NO,AREA NAME,STATE NAME", ",,", ",,", "10,Beach,Goa", "12,Hills,Kerala", "9,North,Kerala", ",Total : 3,"}, Exported(w.ToExcelToolStripMenuItem))
        ' The output is tab-separated, with no title line and one extra empty line after the
        ' total.
        Assert.Equal(New String() {"NO" & vbTab & "AREA NAME" & vbTab & "STATE NAME", vbTab & vbTab, vbTab & vbTab, "10" & vbTab & "Beach" & vbTab & "Goa", "12" & vbTab & "Hills" & vbTab & "Kerala", "9" & vbTab & "North" & vbTab & "Kerala", vbTab & "Total : 3" & vbTab, vbTab & vbTab}, Exported(w.ToWordToolStripMenuItem))
        w.ToHTMLToolStripMenuItem.PerformClick()
        Assert.Equal(New String() {"NO|AREA NAME|STATE NAME", "||", "||", "10|Beach|Goa", "12|Hills|Kerala", "9|North|Kerala", "|Total : 3|"}, HtmlRows())

        ' Enter marks cell (1,0); once a column holds a mark, every export carries that column
        ' alone.
        Press(w.dg, 1, 0, Keys.Enter)
        Assert.Equal(New String() {"LIST OF THE AREA,", "AREA NAME,", ",", ",", "Beach,", "Hills,", "North,", "Total : 3,"}, Exported(w.ToExcelToolStripMenuItem))
        Assert.Equal(New String() {"AREA NAME", "", "", "Beach", "Hills", "North", "Total : 3"}, Exported(w.ToWordToolStripMenuItem))
        w.ToHTMLToolStripMenuItem.PerformClick()
        Assert.Equal(New String() {"AREA NAME", "", "", "Beach", "Hills", "North", "Total : 3"}, HtmlRows())
        Assert.All(messages, Sub(m) Assert.StartsWith("Unable to load", m))
    End Sub

    <Fact>
    Public Sub SavedColumnLayoutComesBackAfterTheColumnsWereMoved()
        Dim w = AreaWindow()
        Dim messages = AnswerMessages("Yes")
        ' This mark is checked again after the list is reloaded and the saved layout is applied.
        Press(w.dg, 2, 0, Keys.Enter)
        w.dg.Columns(1).Width = 200
        DragColumn(w, 1, 2)
        Assert.Equal("NO|STATE NAME|AREA NAME", Order(w.dg))
        w.SaveDefaultColPosToolStripMenuItem.PerformClick()

        ' Reloading restores the original column order, so the order after GetDefault can only
        ' come from the saved layout.
        w.AreaToolStripMenuItem.PerformClick()
        Assert.Equal("NO|AREA NAME|STATE NAME", Order(w.dg))
        w.GetDefaultColPosToolStripMenuItem.PerformClick()
        Assert.Equal("NO|STATE NAME|AREA NAME", Order(w.dg))
        Assert.Equal(200, w.dg.Columns(1).Width)
        Assert.Equal(Color.Red, w.dg(2, 0).Style.BackColor)

        ' The second save of the same report raises the replace prompt; the first did not, since
        ' messages holds a single text.
        DragColumn(w, 0, 1)
        Assert.Equal("STATE NAME|AREA NAME|NO", Order(w.dg))
        w.SaveDefaultColPosToolStripMenuItem.PerformClick()
        Assert.Equal(New String() {"List Of The Area Setting already saved. " & vbNewLine & "Would you like to replace with current setting?"}, messages)
        Using cn As New SqliteConnection("Data Source=" & IO.Path.Combine(Environment.GetEnvironmentVariable("PMS_DATA_DIR"), "pms4.accdb"))
            cn.Open()
            Using cmd = cn.CreateCommand()
                ' The fields are joined into one scalar. Count 1 shows the replace overwrote the
                ' row rather than adding one, and DefColPos lists the columns in display order
                ' joined by ':RDCW:'.
                cmd.CommandText = "SELECT count(*) || ' ' || max(Sno) || ' ' || max(xreportname) || ' ' || max(DefColPos) || ' ' || max(DefColWidth) FROM Report WHERE reportname = 'List Of The Area'"
                Assert.Matches("^1 1 List Of The Area DataGridViewTextBoxColumn { Name=STATE NAME, Index=2 }:RDCW:DataGridViewTextBoxColumn { Name=AREA NAME, Index=1 }:RDCW:DataGridViewTextBoxColumn { Name=NO, Index=0 } 60,200,120\|P\|M\|S\|.*,255$", CStr(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PressOnAColumnBorderResizesTheColumnInsteadOfPickingItToDrag()
        Dim w = AreaWindow()
        Dim header = w.dg.GetCellDisplayRectangle(1, -1, False)
        ' A press two pixels inside the right edge of column 1's header counts as its border.
        Mouse(w.dg, "OnMouseDown", header.Right - 2, header.Y + 5)
        ' A column picked here would start the drag's modal loop on the move below.
        Assert.Equal(-1, w.intDragColumn)
        ' The pointer moves 30 pixels, from Right-2 to Right+28, and the column ends 150 wide.
        Mouse(w.dg, "OnMouseMove", header.Right + 28, header.Y + 5)
        Mouse(w.dg, "OnMouseUp", header.Right + 28, header.Y + 5)
        Assert.Equal(150, w.dg.Columns(1).Width)
        Assert.Equal("NO|AREA NAME|STATE NAME", Order(w.dg))
    End Sub

    <Fact>
    Public Sub KeysMarkCellsAndColumnsAndTheCaretCellShowsLime()
        Dim w = AreaWindow()
        ' Enter toggles a cell's mark: red, then white again on the second press.
        Press(w.dg, 1, 0, Keys.Enter)
        Assert.Equal(Color.Red, w.dg(1, 0).Style.BackColor)
        Press(w.dg, 1, 0, Keys.Enter)
        Assert.Equal(Color.White, w.dg(1, 0).Style.BackColor)
        Press(w.dg, 1, 2, Keys.Enter)
        Assert.Equal(Color.Red, w.dg(1, 2).Style.BackColor)
        Press(w.dg, 1, 2, Keys.Enter)
        Assert.Equal(Color.White, w.dg(1, 2).Style.BackColor)

        ' Space on any cell of column 2 colours the whole column, seen here at row 0; pressing
        ' again clears it.
        Press(w.dg, 2, 3, Keys.Space)
        Assert.Equal(Color.Magenta, w.dg(2, 0).Style.BackColor)
        Press(w.dg, 2, 3, Keys.Space)
        ' The colour is compared as an OLE value, so any pure white passes, whether named or built
        ' from RGB.
        Assert.Equal(&HFFFFFF, ColorTranslator.ToOle(w.dg(2, 0).Style.BackColor))

        w.dg.CurrentCell = w.dg(0, 2)
        Assert.Equal(Color.Lime, w.dg(0, 2).Style.BackColor)
        w.dg.CurrentCell = w.dg(1, 2)
        Assert.Equal(Color.White, w.dg(0, 2).Style.BackColor)
        Assert.Equal(Color.Lime, w.dg(1, 2).Style.BackColor)
    End Sub

    <Fact>
    Public Sub ToolPanelPopupMenuDateBoxesFavouritesAndClose()
        Dim w = AreaWindow()
        Dim main = w.MdiParent
        w.ToolStripBtnClose.PerformClick()
        Assert.False(w.ToolStripContainer1.RightToolStripPanel.Visible)
        w.Command3.PerformClick()
        Assert.True(w.ToolStripContainer1.RightToolStripPanel.Visible)

        Dim panel = w.ToolStripContainer1.ContentPanel
        ' A right press at (400, 300) opens PopupMenuForm11 at that same point in screen
        ' coordinates.
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(panel, {New MouseEventArgs(MouseButtons.Right, 1, 400, 300, 0)})
        Assert.True(w.PopupMenuForm11.Visible)
        Assert.Equal(panel.PointToScreen(New Point(400, 300)), w.PopupMenuForm11.Location)
        w.PopupMenuForm11.Close()
        w.PopupMenuOpenNew.PerformClick()
        Assert.True(w.PopupMenuOpenNew.Checked)
        w.PopupMenuOpenNew.PerformClick()
        Assert.False(w.PopupMenuOpenNew.Checked)
        w.PopupMenuChangeDate.PerformClick()
        Assert.True(w.PopupMenuCurrentReportPeriod.Checked)
        w.PopupMenuCurrentReportPeriod.PerformClick()
        Assert.False(w.PopupMenuCurrentReportPeriod.Checked)

        w.UseDate2.Focus()
        Assert.Equal(10, w.UseDate2.SelectionLength)

        ' The drop-downs are opened first so the Area item is shown when it gets the right press.
        w.ReportsToolStripMenuItem.ShowDropDown()
        w.mnulist.ShowDropDown()
        ' A right press adds a single 'Add To Favorite' sub-item, which is removed again when the
        ' drop-down closes.
        GetType(ToolStripItem).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w.AreaToolStripMenuItem, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
        Assert.Equal(New String() {"Add To Favorite"}, w.AreaToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
        w.AreaToolStripMenuItem.HideDropDown()
        Assert.Equal(0, w.AreaToolStripMenuItem.DropDownItems.Count)
        w.ReportsToolStripMenuItem.HideDropDown()

        ' btnClose disposes the window and drops it from the MDI children.
        w.btnClose.PerformClick()
        Assert.True(w.IsDisposed)
        Assert.DoesNotContain(w, main.MdiChildren)
    End Sub
End Class
