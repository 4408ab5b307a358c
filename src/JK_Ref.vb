Namespace JK_Ref
    Public Delegate Sub CheckBoxClickedHandler(ByVal Checked As Boolean)

    ''' <summary>
    ''' Column header cell that draws a check box in its middle. A click on the box flips it and
    ''' raises OnCheckBoxClicked with the new state.
    ''' </summary>
    Public Class DatagridViewCheckBoxHeaderCell
        Inherits DataGridViewColumnHeaderCell
        Public Event OnCheckBoxClicked As CheckBoxClickedHandler
        Private _checked As Boolean
        Private _box As Rectangle
        Private WithEvents grid As DataGridView

        Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal dataGridViewElementState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
            ' Clicks come through the grid's header event: Mono does not pass header clicks on to the cell.
            If grid IsNot DataGridView Then grid = DataGridView
            ' Kept relative to the cell, as the mouse events report their position.
            _box = New Rectangle((cellBounds.Width - 13) \ 2, (cellBounds.Height - 13) \ 2, 13, 13)
            ControlPaint.DrawCheckBox(graphics, cellBounds.X + _box.X, cellBounds.Y + _box.Y, 13, 13, If(_checked, ButtonState.Checked, ButtonState.Normal))
        End Sub

        Private Sub grid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grid.ColumnHeaderMouseClick
            If e.ColumnIndex = OwningColumn.Index AndAlso _box.Contains(e.Location) Then
                _checked = Not _checked
                RaiseEvent OnCheckBoxClicked(_checked)
                grid.InvalidateCell(Me)
            End If
        End Sub
    End Class
End Namespace
