Module JK_ModGridSetting
    Public Function KE_as_TableDataListInDataTable(ByVal sql As String, ByVal cn As OleDb.OleDbConnection) As DataTable
        Dim dt As New DataTable
        Using da As New OleDb.OleDbDataAdapter(sql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Sub KE_ExecuteNonQuery(ByVal sql As String, ByVal cn As OleDb.OleDbConnection)
        Using cmd As New OleDb.OleDbCommand(sql, cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Widths are twips, as most callers write them for the old grid ("4000,1000" fills a 265-pixel
    ''' grid with the first column). A few callers write pixels ("200,50"): a list whose widest entry
    ''' is under 1000, which as twips would leave no column readable, is taken as pixels. A width
    ''' under the column's minimum, such as "1", hides it; a column that sizes itself (the check
    ''' column) is fitted to its content instead.
    ''' </summary>
    Public Sub KbSetWidthInDataGrid(ByVal grid As DataGridView, ByVal widths As String)
        Dim w As String() = Split(widths, ",")
        Dim perPixel As Single = If(w.Max(Function(x) Val(x)) < 1000, 1, Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX())
        For i As Integer = 0 To Math.Min(w.Length, grid.ColumnCount) - 1
            Dim px As Integer = CInt(Val(w(i)) / perPixel)
            If grid.Columns(i).InheritedAutoSizeMode <> DataGridViewAutoSizeColumnMode.None Then
                grid.AutoResizeColumn(i)
            ElseIf px < grid.Columns(i).MinimumWidth Then
                grid.Columns(i).Visible = False
            Else
                ' No wider than the grid shows beside its frozen check column: on a wider current
                ' column Mono scrolls the frozen column out of sight.
                grid.Columns(i).Width = Math.Min(px, grid.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Frozen).Sum(Function(c) c.Width))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Run after a column's DisplayIndex is set to k. Mono's grid can leave the column one place
    ''' right of k, behind the column that held k; moving that column two places on puts the column
    ''' at k. On .NET the column is already at k and nothing changes.
    ''' </summary>
    Public Sub JK_CorrectDisplayIndexInDataGrid(ByVal grid As DataGridView, ByVal column As DataGridViewColumn, ByVal k As Integer)
        If column.DisplayIndex <> k Then grid.Columns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex).ElementAt(k).DisplayIndex = k + 2
    End Sub

    ''' <summary>
    ''' Values are DataGridViewContentAlignment numbers: 1 TopLeft, 16 MiddleLeft, 32 MiddleCenter, 64 MiddleRight.
    ''' </summary>
    Public Sub JK_SetAlignmentInDataGrid(ByVal grid As DataGridView, ByVal alignments As String)
        Dim a As String() = Split(alignments, ",")
        For i As Integer = 0 To Math.Min(a.Length, grid.ColumnCount) - 1
            grid.Columns(i).DefaultCellStyle.Alignment = CType(Val(a(i)), DataGridViewContentAlignment)
        Next
    End Sub

    Public Sub JK_SetHeaderColInDataGrid(ByVal grid As DataGridView, ByVal headers As String)
        Dim h As String() = Split(headers, ",")
        For i As Integer = 0 To Math.Min(h.Length, grid.ColumnCount) - 1
            grid.Columns(i).HeaderText = Trim(h(i))
        Next
    End Sub
End Module
