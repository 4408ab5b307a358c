' Holds a public DataTable and ListDictionary, creates two form objects when constructed, and Main
' stores the given connection string in OLDBStrcnn.
Partial Public Class ReportEssNet

    Public dtMain As New DataTable
    Public retval11 As New System.Collections.Specialized.ListDictionary

    Public Sub New()
        SK_FrmPopUp = New AS_FrmPopUp
        SK_FrmCusparty = New JK_FrmCusparty
    End Sub
    Public Sub Main(conStr As String)
        OLDBStrcnn = conStr
    End Sub

End Class
