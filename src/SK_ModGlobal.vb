' Shared helpers for Windows Forms screens: key-press filters that drop disallowed characters,
' checks and completion for masked date and time boxes, centring a modal form, splitting text at
' its last space, writing user-log rows, and starting or stopping an external progress-bar
' process. The date helpers build on Sk_IsNullMskDate, which tells an untouched mask from a typed
' one; Sk_Fulldate and Sk_MskDateValidate call it before parsing. Sk_MskDateValidate and
' Sk_CallDateDialog_g280418 leave date bounds in cdt1 and cdt2 for other code to read. Most
' routines run under On Error Resume Next, so a failing statement is skipped and the next one
' runs.
Imports VB = Microsoft.VisualBasic
#Disable Warning IDE1006 ' Naming Styles
Module SK_ModGlobal
    Public SK_FrmDateDialog As New SK_FrmDateDialog
    Public asCloseProgressBar As Boolean = False
    Public DataDate As Date
    ''' <summary>
    ''' Upper bounds are inclusive in VB, so these arrays hold 21 and 41 elements.
    ''' </summary>
    Public dclick(20), newclick(40) As Int16
    ''' <summary>
    ''' Keeps only digits, '.', '[', ']', Backspace and Enter; any other key has its KeyChar
    ''' overwritten so the typed character is dropped. The return value is always 0.
    ''' </summary>
    Function KeyValidate(Intkeyvalue As KeyPressEventArgs) As Integer
        On Error Resume Next
        Dim SK_Validate As String = "0123456789.[]" & vbBack & vbCr
        ' InStr gives 0 when the key is not in the allowed list: 'a' gives 0 and is dropped, while
        ' '5' is found at position 6 and passes.
        If InStr(SK_Validate, Intkeyvalue.KeyChar) = 0 Then Intkeyvalue.KeyChar = ""
        Return 0
    End Function
    ''' <summary>
    ''' Same filter as KeyValidate, but it also allows '-', '+' and a lowercase 'q'.
    ''' </summary>
    Public Function KeyValidateOtherAdj(Intkeyvalue As KeyPressEventArgs) As Integer
        On Error Resume Next
        Dim SK_Validate As String = "0123456789.-+[]" & vbBack & vbCr & "q"
        If InStr(SK_Validate, Intkeyvalue.KeyChar) = 0 Then Intkeyvalue.KeyChar = ""
        Return 0
    End Function
    ''' <summary>
    ''' Allows the listed capital letters, digits, '.', ':', '/', Backspace and Enter.
    ''' </summary>
    Public Function KeyValidateCreteria(Intkeyvalue As KeyPressEventArgs) As Integer
        On Error Resume Next
        Dim SK_Validate As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789.:/" & vbBack & vbCr
        If InStr(SK_Validate, Intkeyvalue.KeyChar) = 0 Then Intkeyvalue.KeyChar = ""
        Return 0
    End Function
    ''' <summary>
    ''' Inverse filter: only the single quote is blocked and every other key passes.
    ''' </summary>
    Function KeyValidateSpecialChar(ByVal Intkeyvalue As KeyPressEventArgs) As Integer
        On Error Resume Next
        Dim SK_Validate As String = "'"
        If InStr(SK_Validate, Intkeyvalue.KeyChar) > 0 Then Intkeyvalue.KeyChar = ""
        Return 0
    End Function
    ''' <summary>
    ''' Completes a partly typed dd/MM/yyyy box. Any day, month or year part that is blank or zero
    ''' is taken from today, and the box is rewritten, so typing only day 05 gives day 05 of the
    ''' current month and year.
    ''' </summary>
    Function Sk_Fulldate(P_Dbox As MaskedTextBox) As Integer
        On Error Resume Next
        Dim SK_Dd, SK_Mm, SK_Yy As Long
        If Sk_IsNullMskDate(P_Dbox) = False Then
            SK_Dd = VB.LTrim(VB.RTrim(Mid(VB.Left(CStr(P_Dbox.Text), 10), 1, 2)))
            SK_Mm = VB.LTrim(VB.RTrim(Mid(VB.Left(CStr(P_Dbox.Text), 10), 4, 2)))
            SK_Yy = VB.LTrim(VB.RTrim(Mid(VB.Left(CStr(P_Dbox.Text), 10), 7, 4)))
            Dim SKS_Date As Date
            ' CStr of this Date follows the current culture's short date pattern, so the Mid
            ' positions 1, 4 and 7 below line up only when that pattern is day/month/year.
            Dim SkCurr_Date As Date = Format(Date.Now, "dd/MM/yyyy")
            If Val(SK_Dd) = 0 Then SK_Dd = Mid(CStr(SkCurr_Date), 1, 2)
            If Val(SK_Mm) = 0 Then SK_Mm = Mid(CStr(SkCurr_Date), 4, 2)
            If Val(SK_Yy) = 0 Then SK_Yy = Mid(CStr(SkCurr_Date), 7, 4)
            ' DateSerial rolls out-of-range parts forward, so day 31 with month 04 becomes the
            ' first of May.
            SKS_Date = DateSerial(SK_Yy, SK_Mm, SK_Dd)
            P_Dbox.Text = Format(SKS_Date, "dd/MM/yyyy")
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Shows P_Frm modally over P_MFrm, then restores P_Ctrl's earlier text and gives it focus. The
    ''' offset uses only the parent's size, not its screen position: a parent 600 high and a dialog
    ''' 200 high give Top = 200.
    ''' </summary>
    Public Function SK_MasterForm(P_Ctrl As Control, P_Frm As Form, P_MFrm As Form) As Integer
        On Error Resume Next
        Dim SK_OneBuffer
        SK_OneBuffer = P_Ctrl.Text
        If P_MFrm.Height > P_Frm.Height Then
            P_Frm.Top = (P_MFrm.Height - P_Frm.Height) / 2
        Else
            P_Frm.Top = P_MFrm.Top
        End If
        If P_MFrm.Width > P_Frm.Width Then
            P_Frm.Left = (P_MFrm.Width - P_Frm.Width) / 2
        Else
            P_Frm.Left = P_MFrm.Left
        End If
        P_Frm.ShowDialog()
        ' A non-blank text captured before the dialog opened is written back trimmed, replacing
        ' anything the dialog put into P_Ctrl. A blank original leaves the dialog's value in
        ' place.
        If VB.LTrim(VB.RTrim(SK_OneBuffer)) <> "" Then P_Ctrl.Text = VB.LTrim(VB.RTrim(SK_OneBuffer))
        SK_OneBuffer = ""
        P_Ctrl.Focus()
        Return 0
    End Function
    ''' <summary>
    ''' Returns the text after the last space. For "ab cd ef" the length is 8 and the space is at 6,
    ''' so Right takes 2 characters and gives "ef". Text without a space gives "".
    ''' </summary>
    Function RCutting(P_Tx As String) As String
        On Error Resume Next
        RCutting = ""
        Dim SK_Tx, SK_One As String
        Dim SK_Le, SK_Kk As Integer
        SK_Tx = P_Tx
        SK_Le = Len(SK_Tx)
        For SK_Kk = SK_Le To 1 Step -1
            SK_One = Mid(SK_Tx, SK_Kk, 1)
            If SK_One = " " Then
                RCutting = VB.Right(SK_Tx, SK_Le - SK_Kk)
                Exit Function
            End If
        Next SK_Kk
    End Function
    ''' <summary>
    ''' Returns the text before the last space. For "ab cd ef" the space is at 6, so Left takes 5
    ''' characters and gives "ab cd". Text without a space gives "".
    ''' </summary>
    Function LCutting(P_Tx As String) As String
        On Error Resume Next
        LCutting = ""
        Dim SK_Tx, SK_One As String
        Dim SK_Le, SK_Kk As Integer
        SK_Tx = P_Tx
        SK_Le = Len(SK_Tx)
        For SK_Kk = SK_Le To 1 Step -1
            SK_One = Mid(SK_Tx, SK_Kk, 1)
            If SK_One = " " Then
                LCutting = VB.Left(SK_Tx, SK_Kk - 1)
                Exit Function
            End If
        Next SK_Kk
    End Function
    ''' <summary>
    ''' Reports whether nothing has been typed. It renders the empty form of the mask and compares
    ''' it with the current text. P_Type 1 tests the time mask; any other value tests the date mask.
    ''' </summary>
    Public Function Sk_IsNullMskDate(P_Msk As MaskedTextBox, Optional P_Type As Long = 0) As Boolean
        On Error Resume Next
        Sk_IsNullMskDate = False
        If P_Type = 1 Then
            Dim SK_Chk, SK_Chk1
            SK_Chk = P_Msk.Text
            ' The mask is cleared first so the text can be emptied. Re-applying the mask then
            ' yields its blank rendering. Afterwards the original text is put back, and the box
            ' keeps the mask chosen here.
            P_Msk.Mask = ""
            P_Msk.Text = ""
            P_Msk.Mask = "##:## >??"
            SK_Chk1 = P_Msk.Text
            P_Msk.Text = SK_Chk
            If SK_Chk = SK_Chk1 Then Sk_IsNullMskDate = True
        Else
            Dim SK_Chk, SK_Chk1
            SK_Chk = P_Msk.Text
            P_Msk.Mask = ""
            P_Msk.Text = ""
            P_Msk.Mask = "##/##/####"
            SK_Chk1 = P_Msk.Text
            P_Msk.Text = SK_Chk
            If SK_Chk = SK_Chk1 Then Sk_IsNullMskDate = True
        End If
        Return Sk_IsNullMskDate
    End Function
    ''' <summary>
    ''' A blank box counts as valid. Text that won't parse shows a message and returns False. With
    ''' P_Type 1 the date must also fall between YearFrom and Yearto of the first Company record;
    ''' those bounds stay in cdt1 and cdt2.
    ''' </summary>
    Public Function Sk_MskDateValidate(P_Msk As MaskedTextBox, Optional P_Type As Long = 0) As Boolean
        On Error Resume Next
        Sk_MskDateValidate = True
        If Sk_IsNullMskDate(P_Msk) = False Then
            If IsDate(P_Msk.Text) = False Then
                MsgBox("Not A Valid Date ???", MsgBoxStyle.Information)
                Sk_MskDateValidate = False
                Exit Function
            Else
                If P_Type = 1 Then
                    Dim SK_Recordset As ADODB.Recordset
                    Dim SK_Connstring, SK_Title As String, SK_Count
                    SK_Recordset = New ADODB.Recordset
                    SK_Connstring = pmsConnectionString
                    ' A static ADO cursor is used so that RecordCount returns the real count
                    ' rather than -1.
                    SK_Recordset.Open("Select * From Company", SK_Connstring, ADODB.CursorTypeEnum.adOpenStatic)
                    SK_Count = SK_Recordset.RecordCount
                    If SK_Count > 0 Then
                        cdt1 = SK_Recordset("YearFrom").Value
                        cdt2 = SK_Recordset("Yearto").Value
                        cdt1 = Format(CDate(cdt1), "dd/MM/yyyy")
                        cdt2 = Format(CDate(cdt2), "dd/MM/yyyy")
                        If CDate(P_Msk.Text) < cdt1 Or CDate(P_Msk.Text) > cdt2 Then
                            MsgBox("                  PLEASE !!!" & vbCr & "Date In Range of Financial Year.")
                            Sk_MskDateValidate = False
                        End If
                    End If
                    SK_Recordset.Close()
                End If
            End If
        End If
        Return Sk_MskDateValidate
    End Function
    ''' <summary>
    ''' Time version of the date check. It uses the time mask of Sk_IsNullMskDate and treats a blank
    ''' box as valid.
    ''' </summary>
    Public Function Sk_MskTimeValidate(P_Msk As MaskedTextBox) As Boolean
        On Error Resume Next
        Sk_MskTimeValidate = True
        If Sk_IsNullMskDate(P_Msk, 1) = False Then
            If IsDate(P_Msk.Text) = False Then
                MsgBox("Not A Valid Time ???", MsgBoxStyle.Information)
                Sk_MskTimeValidate = False
                Exit Function
            End If
        End If
        Return Sk_MskTimeValidate
    End Function
    ''' <summary>
    ''' Inserts one USERLOG row and returns the number of rows affected. On any exception it closes
    ''' an open connection and returns 0.
    ''' </summary>
    Function WriteUserlog(StrRectype As Object, StrRecno As Object, Optional constr As String = "", Optional LoginOperator As String = "")
        Dim cn As New System.Data.OleDb.OleDbConnection()
        Dim cmd As New System.Data.OleDb.OleDbCommand()
        Try

            ' The machine name is stored in the Cname column.
            Dim sysName As String = My.Computer.Name
            Dim strInsertUserlog As String

            Dim ln As String = constr.ToLower
            ' The log database sits beside the main one. For a file named "pmsabc.accdb", every
            ' "pms" is removed and "pmsur" is prefixed, giving "pmsurabc.accdb". The name is found
            ' in a lowercased copy, and replaced ignoring case, so the rest of the string, such as
            ' a database password, keeps its case.
            Dim UserlogFileName As String = Split(ln, ".accdb")(0)
            Dim newFileName = UserlogFileName.Substring(UserlogFileName.LastIndexOf("\") + 1)
            Dim finalUserLogFileName = "pmsur" & newFileName.Replace("pms", "").ToString + ".accdb"
            ln = Replace(constr, "\" & newFileName & ".accdb", "\" & finalUserLogFileName, 1, -1, CompareMethod.Text)
            cn.ConnectionString = ln
            cn.Open()
            Dim avrString As String = ""
            ' A blank operator is recorded as "NA".
            If Trim(LoginOperator) = "" Then
                LoginOperator = "NA"
            End If
            ' OleDb binds '?' markers by position, so the five AddWithValue calls below must keep
            ' the order Username, Rtype, Recno, Cname, ValueText. Their names are not used for
            ' matching. Date and time are written as Access # literals.
            strInsertUserlog = "INSERT INTO USERLOG(Username , Udate , Utime , Rtype , Recno, Cname,ValueText)" &
                "VALUES(?,#" & Format(Date.Now, "MM/dd/yyyy") & "#" &
                ",#" & Format(Date.Now, "hh:mm:ss tt") & "#,?,?,?,?)"

            Dim intAffectedRows As Integer = 0

            cmd = New System.Data.OleDb.OleDbCommand(strInsertUserlog, cn)
            cmd.Parameters.AddWithValue("@Username", LoginOperator)
            cmd.Parameters.AddWithValue("@Rtype", CStr(StrRectype))
            cmd.Parameters.AddWithValue("@Recno", CStr(StrRecno))
            cmd.Parameters.AddWithValue("@Cname", sysName)
            cmd.Parameters.AddWithValue("@ValueText", avrString)
            intAffectedRows = cmd.ExecuteNonQuery()
            cmd.Dispose()
            cn.Close()

            Return intAffectedRows

        Catch ex As Exception
            cmd.Dispose()
            If cn.State = ConnectionState.Open Then
                cn.Close()
            End If
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Appends a log row through an ADO recordset, filling fields by their position in the SELECT
    ''' list.
    ''' </summary>
    Function WriteUserlog_g14092019(StrRectype, StrRecno)
        Dim SK_Userlog As ADODB.Recordset
        Dim SKConnectionString, SkUserName
        On Error Resume Next
        SK_Userlog = New ADODB.Recordset
        SK_Userlog.Open("Select Username , Udate , Utime , Rtype , Recno From Userlog", SKConnectionString, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        SK_Userlog.AddNew()
        SK_Userlog.Fields(0).Value = SkUserName
        SK_Userlog.Fields(1).Value = Format(Now, "dd/MM/yyyy")
        SK_Userlog.Fields(2).Value = Format(Now, "hh:mm:ss tt")
        SK_Userlog.Fields(3).Value = StrRectype
        SK_Userlog.Fields(4).Value = StrRecno
        SK_Userlog.Update()
        SK_Userlog.Close()
    End Function
    ''' <summary>
    ''' Opens a new date dialog, then sets cdt1 and cdt2 from its two boxes. A box that isn't a
    ''' valid date falls back to YearFrom or YearTo from the Company table.
    ''' </summary>
    Public Sub Sk_CallDateDialog_g280418()
        On Error Resume Next
        ' A new instance is needed on each call because the one shown is disposed at the end.
        SK_FrmDateDialog = New SK_FrmDateDialog()
        SK_FrmDateDialog.ShowDialog()
        Dim SK_Recordset As ADODB.Recordset
        Dim SK_Connstring, SK_Title As String, SK_Count, SK_Updatefrom, SK_Updateto
        SK_Recordset = New ADODB.Recordset
        SK_Connstring = pmsConnectionString
        SK_Recordset.Open("Select * From Company", SK_Connstring, ADODB.CursorTypeEnum.adOpenDynamic)
        If IsDate(SK_FrmDateDialog.MaskedTextBox1.Text) Then
            If SK_FrmDateDialog.MaskedTextBox1.Text.Trim = "/  /" Then
                cdt1 = Format(SK_Recordset("YearFrom").Value, "dd/MM/yyyy")
            Else
                cdt1 = CType(SK_FrmDateDialog.MaskedTextBox1.Text, Date).Date
            End If
        Else
            cdt1 = Format(SK_Recordset("YearFrom").Value, "dd/MM/yyyy")
        End If
        If IsDate(SK_FrmDateDialog.MaskedTextBox2.Text) Then
            If SK_FrmDateDialog.MaskedTextBox2.Text.Trim = "/  /" Then
                cdt2 = Format(SK_Recordset("YearTo").Value, "dd/MM/yyyy")
            Else
                cdt2 = CType(SK_FrmDateDialog.MaskedTextBox2.Text, Date).Date
            End If
        Else
            cdt2 = Format(SK_Recordset("YearTo").Value, "dd/MM/yyyy")
        End If
        SK_Recordset.Close()
        SK_FrmDateDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Keeps at least two and at most eight decimals: 3.5 gives "3.50" and 1.123456789 gives
    ''' "1.12345679".
    ''' </summary>
    Function DecimalUpto24Num(obj As Double) As String
        Return Format(obj, "#######0.00#####")
    End Function

    ''' <summary>
    ''' Starts pmsProgressBar.exe from the startup folder with a hidden window, passing "&gt;&gt;"
    ''' then Title, "|PMS|" and Details on its command line. Shell returns the process ID, which the
    ''' two routines below take.
    ''' </summary>
    Public Function pmsSetProcess(Title As String, Details As String) As Integer
        Dim startInfo As String = ""
        startInfo = Application.StartupPath & "\pmsProgressBar.exe >>" & Title & "|PMS|" & Details
        Dim retShell As Integer = Shell(startInfo, vbHide)
        Return retShell
    End Function

    ''' <summary>
    ''' GetProcessById throws if no process has this ID, and nothing here catches it.
    ''' </summary>
    Public Sub pmsCloseProcess(ByVal procId As Integer)
        Dim myProc As New Process
        myProc = Process.GetProcessById(procId)
        myProc.Kill()
    End Sub

    ''' <summary>
    ''' Kills the process and returns True once its main window title reads "X"; otherwise it
    ''' returns False.
    ''' </summary>
    Public Function pmsProcessStatus(ByVal procId As Integer, Optional Details As String = "") As Boolean
        Dim myProc As New Process
        myProc = Process.GetProcessById(procId)
        If myProc.MainWindowTitle = "X" Then
            myProc.Kill()
            Return True
        End If
        Return False
    End Function

End Module
#Enable Warning IDE1006 ' Naming Styles
