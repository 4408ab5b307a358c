''' <summary>
''' Serves as the main MDI window. On load it sets the shared workspace path and two identical ACE
''' OLEDB connection strings for an .accdb file. The Supplier Report menu item opens a report child
''' with Frame2 and Combo1 hidden, and Exit ends the application.
''' </summary>
Public Class MDIParent1
    Dim m_ChildFormNumber As Integer = 0
    Dim pmsdisplayRNew As pmsdisplayRNew
    Private Sub MDIParent1_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dbopen()
        pmsdisplayRNew = New pmsdisplayRNew

    End Sub

    Sub Dbopen()
        Dim Str As String

        ' Any error in the assignments below is skipped silently, so later code may see unset
        ' connection values.
        On Error Resume Next
        WArea = My.Application.Info.DirectoryPath

        PFile = "D:\Sample\PMSWNET\pms4"

        ' PFile carries no extension, so ".accdb" is appended to it here.
        pmsConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & PFile & ".accdb;Persist Security Info=False"
        ADOStrcnn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & PFile & ".accdb;Persist Security Info=False"

    End Sub

    Private Sub SupplierReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SupplierReportToolStripMenuItem.Click
        ' Each click builds a new instance, so repeated clicks open several report windows.
        Dim pmsDisplayNew As New pmsdisplayRNew
        pmsDisplayNew.MdiParent = Me
        pmsDisplayNew.Frame2.Visible = False
        pmsDisplayNew.Combo1.Visible = False
        pmsDisplayNew.Show()
        pmsDisplayNew.BringToFront()
    End Sub

    Private Sub ExitToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub
End Class
