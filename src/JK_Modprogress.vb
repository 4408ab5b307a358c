''' <summary>
''' Runs an external progress helper through pmsSetProcess, pmsProcessStatus and pmsCloseProcess,
''' keyed by JK_ProgressId, where 0 means none is running. JK_ShowProgressbar closes any earlier
''' helper before starting one. JK_ReSetProgressbar polls the helper and stops polling once the
''' shared asCloseProgressBar flag turns True, returning True from then on. JK_CloseProgressbar ends
''' the helper and clears the flag. An exception from any helper call sets the id to 0, so later
''' calls do nothing instead of failing.
''' </summary>
Module JK_Modprogress
    Private JK_ProgressId As Integer = 0

    ''' <summary>
    ''' Starts the progress helper program. A report never stops because the helper is missing.
    ''' </summary>
    Public Sub JK_ShowProgressbar(ByVal Title As String, ByVal Details As String, Optional ByVal Owner As Object = Nothing, Optional ByVal P_Value As Integer = 0, Optional ByVal P_Max As Integer = 0, Optional ByVal P_Text As String = "")
        JK_CloseProgressbar()
        asCloseProgressBar = False
        Try
            JK_ProgressId = pmsSetProcess(Title, Details)
        Catch ex As Exception
            JK_ProgressId = 0
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the user has cancelled the helper window.
    ''' </summary>
    Public Function JK_ReSetProgressbar(ByVal Title As String, ByVal Details As String, Optional ByVal P_Value As Integer = 0, Optional ByVal P_Max As Integer = 0, Optional ByVal P_Text As String = "", Optional ByVal P_Check As Object = -1) As Boolean
        If JK_ProgressId <> 0 And asCloseProgressBar = False Then
            Try
                asCloseProgressBar = pmsProcessStatus(JK_ProgressId, Details)
            Catch ex As Exception
                JK_ProgressId = 0
            End Try
        End If
        Return asCloseProgressBar
    End Function

    Public Sub JK_CloseProgressbar()
        asCloseProgressBar = False
        If JK_ProgressId = 0 Then Exit Sub
        Try
            pmsCloseProcess(JK_ProgressId)
        Catch ex As Exception
        End Try
        JK_ProgressId = 0
    End Sub
End Module
