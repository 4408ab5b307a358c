' Stands in for pmsProgressBar.exe, the progress window pmsSetProcess starts as "pmsProgressBar.exe >>Title|PMS|Details"; Cancel sets the window title to "X".
Friend Module Program
    Sub Main(ByVal args As String())
        Dim parts As String() = Split(Mid(Join(args, " "), 3), "|PMS|")
        Application.EnableVisualStyles()
        Application.Run(New ProgressForm(parts(0), If(parts.Length > 1, parts(1), "")))
    End Sub
End Module

Friend Class ProgressForm
    Inherits Form

    Public Sub New(ByVal title As String, ByVal details As String)
        Text = title
        ClientSize = New Size(360, 120)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        Dim lblDetails As New Label With {.Text = details, .Location = New Point(12, 12), .Size = New Size(336, 36)}
        Dim bar As New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Location = New Point(12, 52), .Size = New Size(336, 20)}
        Dim btnCancel As New Button With {.Text = "Cancel", .Location = New Point(273, 84), .Size = New Size(75, 25)}
        AddHandler btnCancel.Click, Sub() Text = "X"
        Controls.AddRange({lblDetails, bar, btnCancel})
    End Sub
End Class
