''' <summary>
''' Asks for the report period. OK closes with DialogResult OK; Cancel, Esc and closing the window
''' give Cancel.
''' </summary>
Public Class SK_FrmDateDialog
End Class
