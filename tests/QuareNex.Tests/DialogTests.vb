Public Class DialogTests
    <Fact>
    Public Sub DateDialogSetsThePeriodOrTakesTheCompanyYearForABlankBoxAndReportsCancel()
        TestSupport.NewDatabase("INSERT INTO company (yearfrom, yearto) VALUES ('2020-04-01 00:00:00','2021-03-31 00:00:00')")
        Dim cancel As Boolean = True
        Dim answers = New DialogAnswers().Dates("05/01/2021", "20/01/2021")
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.False(cancel)
        Assert.Equal(New Date(2021, 1, 5), QuareNex.cdt1)
        Assert.Equal(New Date(2021, 1, 20), QuareNex.cdt2)

        answers.Dates("", "")
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.Equal(New Date(2020, 4, 1), QuareNex.cdt1)
        Assert.Equal(New Date(2021, 3, 31), QuareNex.cdt2)

        answers.Answer(Of QuareNex.SK_FrmDateDialog)(Sub(d) d.Cancel_Button.PerformClick())
        QuareNex.Sk_CallDateDialog(cancel)
        Assert.True(cancel)
        Assert.Equal(New Date(2020, 4, 1), QuareNex.cdt1)
        Assert.Equal(0, answers.Pending)
    End Sub
End Class
