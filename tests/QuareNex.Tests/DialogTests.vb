''' <summary>
''' Checks the shared dialogs on their own: the date dialog that sets the report period in cdt1 and
''' cdt2, the tick-list selection dialog, and how an open report window shows that period. Answers
''' are queued on one DialogAnswers object before each call, and Pending is checked as 0 at the end
''' of each dialog test.
''' </summary>
<Collection("Windows")>
Public Class DialogTests
    <Fact>
    Public Sub DateDialogSetsThePeriodOrTakesTheCompanyYearForABlankBoxAndReportsCancel()
        TestSupport.NewDatabase("INSERT INTO company (yearfrom, yearto) VALUES ('2020-04-01 00:00:00','2021-03-31 00:00:00')")
        ' Starts True, so the first assertion shows that OK resets it.
        Dim cancel As Boolean = True
        Dim answers = New DialogAnswers().Dates("05/01/2021", "20/01/2021")
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.False(cancel)
        Assert.Equal(New Date(2021, 1, 5), QuareNex.cdt1)
        Assert.Equal(New Date(2021, 1, 20), QuareNex.cdt2)

        ' Blank boxes fall back to the company year of the one company row, 1 Apr 2020 to 31 Mar
        ' 2021.
        answers.Dates("", "")
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.Equal(New Date(2020, 4, 1), QuareNex.cdt1)
        Assert.Equal(New Date(2021, 3, 31), QuareNex.cdt2)

        ' On Cancel the flag turns True and cdt1 keeps what the previous call set.
        answers.Answer(Of QuareNex.SK_FrmDateDialog)(Sub(d) d.Cancel_Button.PerformClick())
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.True(cancel)
        Assert.Equal(New Date(2020, 4, 1), QuareNex.cdt1)
        Assert.Equal(0, answers.Pending)
    End Sub

    ''' <summary>
    ''' Returns the column 1 text of each row whose column 0 is ticked; an empty tick cell counts as
    ''' unticked.
    ''' </summary>
    Private Shared Function Ticked(ByVal grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) CBool(If(r.Cells(0).Value, False))).Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Raises column 0's header click through reflection, because the method is not public, aiming
    ''' at the middle of that header cell; the refresh comes first so the header has a display
    ''' rectangle to measure.
    ''' </summary>
    Private Shared Sub ClickHeaderBox(ByVal grid As DataGridView)
        grid.Refresh()
        Dim header As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(0, -1, False)
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, header.Width \ 2, header.Height \ 2, 0)
        GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellMouseEventArgs(0, -1, header.Width \ 2, header.Height \ 2, click)})
    End Sub

    <Fact>
    Public Sub SelectionDialogReturnsTheTicksOnOkTicksAllFromItsHeaderAndCancelLeavesItClosed()
        Dim answers = New DialogAnswers().Selection(Sub(f) DialogAnswers.TickRows(f.DataGridView1, "CREDIT"))
        ' SALE is expected ticked though the answer ticks only CREDIT; the list string's leading
        ' |SL| part is the only difference from the later calls.
        QuareNex.JK_LoadCusparty("|SL|SALE,CREDIT,RETURN", 1, "TYPE", "2000", "1", 1, Nothing)
        Assert.False(QuareNex.SK_FrmCusparty.JK_Close)
        Assert.Equal(New String() {"SALE", "CREDIT"}, Ticked(QuareNex.SK_FrmCusparty.DataGridView1))

        answers.Selection(Sub(f)
                              f.DataGridView1.Focus()
                              ' A click on the tick column's header is expected to tick every row.
                              ClickHeaderBox(f.DataGridView1)
                          End Sub)
        QuareNex.JK_LoadCusparty("SALE,CREDIT,RETURN", 1, "TYPE", "2000", "1", 1, Nothing)
        Assert.Equal(New String() {"SALE", "CREDIT", "RETURN"}, Ticked(QuareNex.SK_FrmCusparty.DataGridView1))

        answers.Answer(Of QuareNex.JK_FrmCusparty)(Sub(f) f.Cancel_Button.PerformClick())
        QuareNex.JK_LoadCusparty("SALE,CREDIT", 1, "TYPE", "2000", "1", 1, Nothing)
        Assert.True(QuareNex.SK_FrmCusparty.JK_Close)
        Assert.Equal(0, answers.Pending)
    End Sub

    <Fact>
    Public Sub ReportWindowShowsThePeriodAndFollowsIt()
        QuareNex.cdt1 = New Date(2021, 1, 5)
        QuareNex.cdt2 = New Date(2021, 1, 20)
        Dim w = TestSupport.OpenReportWindow()
        Assert.Equal("05/01/2021", w.UseDate1.Text)
        Assert.Equal("20/01/2021", w.UseDate2.Text)
        QuareNex.cdt2 = New Date(2021, 2, 28)
        ' The window takes up the new cdt2 only some time after it is set, so messages are pumped
        ' for up to three seconds before the check.
        Dim until As Date = Now.AddSeconds(3)
        While w.UseDate2.Text <> "28/02/2021" And Now < until
            Application.DoEvents()
        End While
        Assert.Equal("28/02/2021", w.UseDate2.Text)
    End Sub
End Class
