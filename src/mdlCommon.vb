Imports System.Data.OleDb

Module mdlCommon
    Public SK_FrmCusparty As JK_FrmCusparty
    Public SK_FrmPopUp As AS_FrmPopUp
    Public pmsConnectionString As String
    Public ADOStrcnn As String
    Public OLDBStrcnn As String = String.Empty
    Public WArea As String
    Public PFile As String
    Public MenuDisp As Short
    Public QryGr As String = ""

    ''' <summary>
    ''' The caller owns the connection and closes it. Open throws if pmsConnectionString is unset or
    ''' the connection is already open.
    ''' </summary>
    Public Sub pmsOpenConnection(ByVal cn As OleDbConnection)
        cn.ConnectionString = pmsConnectionString
        cn.Open()
    End Sub

    Public Function DarrlGrPName(ByVal pco As Object) As Object
        Return pco
    End Function

    Public Sub UpdateDispDbTable(ByVal constring As String, ByVal LoginOperator As String, ByVal ReportTitle As String, ByVal DateFrom As String, ByVal DateTo As String, ByVal DispStack As Object)
        ' DateFrom and DateTo reach WriteUserlog as one text joined by " - ", with the report
        ' title as its first argument.
        WriteUserlog(ReportTitle, DateFrom & " - " & DateTo, constring, LoginOperator)
    End Sub
End Module
