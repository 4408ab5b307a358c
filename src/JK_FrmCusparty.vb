''' <summary>
''' Selection dialog filled by JK_LoadCusparty. JK_Close stays True unless OK closes it. Typing in
''' a grid finds a row by the typed text (shown in Label5Label5); entering a grid whose LblGrid
''' holds an "a=b" link narrows it by the ticks in the grid before it.
''' </summary>
Public Class JK_FrmCusparty
    Public JK_Close As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' Mono rebuilds a bound grid's columns when its handle is created, dropping the widths,
        ' headers and ticks the loader sets; creating the handles first keeps them.
        For Each g As DataGridView In {DataGridView1, DataGridView2, DataGridView3, DataGridView4}
            g.Handle.ToString()
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        JK_Close = False
        Close()
    End Sub

    Private Sub Grids_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick, DataGridView2.CellContentClick, DataGridView3.CellContentClick, DataGridView4.CellContentClick
        CType(sender, DataGridView).EndEdit()
    End Sub

    Private Sub JK_FrmCusparty_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        DataGridView1.EndEdit()
        DataGridView2.EndEdit()
        DataGridView3.EndEdit()
        DataGridView4.EndEdit()
    End Sub

    Private Sub Fields_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text1.KeyPress, Check1.KeyPress
        KeyF(e)
    End Sub

    Private Sub Fields_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Text1.KeyDown, Check1.KeyDown
        Keyb(e)
    End Sub

    Private Sub Grids_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.Enter, DataGridView2.Enter, DataGridView3.Enter, DataGridView4.Enter
        Label5Label5.Text = ""
        If sender Is DataGridView2 And LblGrid2.Text <> "" Then JK_ResetGridFerSelection(DataGridView1, DataGridView2, LblGrid2)
        If sender Is DataGridView3 And LblGrid3.Text <> "" Then JK_ResetGridFerSelection(DataGridView2, DataGridView3, LblGrid3)
        If sender Is DataGridView4 And LblGrid4.Text <> "" Then JK_ResetGridFerSelection(DataGridView3, DataGridView4, LblGrid4)
    End Sub

    Private Sub Grids_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles DataGridView1.KeyPress, DataGridView2.KeyPress, DataGridView3.KeyPress, DataGridView4.KeyPress
        Dim grid As DataGridView = CType(sender, DataGridView)
        If TypeOf grid.CurrentCell Is DataGridViewCheckBoxCell Then Exit Sub
        If e.KeyChar = ControlChars.Back Then
            If Label5Label5.Text <> "" Then Label5Label5.Text = Label5Label5.Text.Remove(Label5Label5.Text.Length - 1)
        ElseIf Char.IsControl(e.KeyChar) Then
            Exit Sub
        Else
            Label5Label5.Text &= e.KeyChar
        End If
        grid.ClearSelection()
        JK_ResetCuspartygridtext(grid, Label5Label5.Text)
        If grid.SelectedCells.Count > 0 Then grid.CurrentCell = grid.SelectedCells(0)
    End Sub
End Class
