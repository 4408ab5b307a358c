Imports System.Data.OleDb

Module JK_ModCommonForAll
    ''' <summary>
    ''' Both bounds start as today's date and change only when the date dialog is confirmed with OK.
    ''' </summary>
    Public cdt1 As Date = Today
    Public cdt2 As Date = Today
    Public P_Dt1 As String
    Public P_Dt2 As String

    ''' <summary>
    ''' Cancel comes back True when the user cancels the dialog. A blank or invalid box takes the
    ''' company's financial year bound instead.
    ''' </summary>
    Public Sub Sk_CallDateDialog(ByRef Cancel As Boolean)
        SK_ModGlobal.SK_FrmDateDialog = New SK_FrmDateDialog()
        With SK_ModGlobal.SK_FrmDateDialog
            ' Any result other than OK counts as cancel and leaves cdt1 and cdt2 as they were.
            Cancel = .ShowDialog() <> DialogResult.OK
            If Cancel = False Then
                Dim Company As New DataTable
                ' The Company table is read only when a box fails IsDate. With two valid dates it
                ' stays empty, and SK_DialogDate never reads it.
                If Not (IsDate(.MaskedTextBox1.Text) And IsDate(.MaskedTextBox2.Text)) Then
                    Dim cn As New OleDbConnection
                    pmsOpenConnection(cn)
                    Dim da As New OleDbDataAdapter("Select * From Company", cn)
                    da.Fill(Company)
                    cn.Close()
                End If
                cdt1 = SK_DialogDate(.MaskedTextBox1.Text, Company, "YearFrom")
                cdt2 = SK_DialogDate(.MaskedTextBox2.Text, Company, "YearTo")
            End If
            .Dispose()
        End With
    End Sub

    Private Function SK_DialogDate(ByVal P_Text As String, ByVal P_Company As DataTable, ByVal P_YearColumn As String) As Date
        If IsDate(P_Text) Then Return CDate(P_Text).Date
        ' Reached only for a box that fails IsDate, so the table is filled. For example, a valid
        ' from box with a blank to box gives the typed start and row 0's YearTo.
        Return CDate(P_Company.Rows(0)(P_YearColumn)).Date
    End Function
End Module
