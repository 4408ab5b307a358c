''' <summary>
''' A Windows Forms form type, kept in mdlCommon's shared SK_FrmPopUp field.
''' </summary>
Public Class AS_FrmPopUp
    Inherits System.Windows.Forms.Form
End Class
