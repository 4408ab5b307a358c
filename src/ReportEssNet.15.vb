' Builds a doctor-wise regular customer product report. After a date dialog, it lists doctors
' linked to regular customers in the date range in a selection grid. The ticked names are joined
' into a quoted list, the report's parameters are pushed onto the caller's display stack, and
' everything is passed to ar_DoctorWiseRegCustProdDetail. ConTmp is opened first and closed on
' every exit after the dialog. The caller gets back a ListDictionary whose key "1" holds the new
' stack depth and key "2" the record array.
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class ReportEssNet
    '***********New Feb 2009 ******

    '***********Dec 2008 ******
    Public Function SK_DoctorWiseRegCustProdDetail(ByVal myform As Object, ByVal constring As String, ByVal UseReportDateUniv As Object, ByVal cddt1 As Date, ByVal cddt2 As Date, _
                                                     ByVal Dispstack As Object, ByVal Disprecord(,) As Object, _
                                                     ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal Letterformat As Integer = 0) As Object

        ' With On Error Resume Next, a failing step is skipped and execution continues with the
        ' next line, so later steps may run with unset values.
        On Error Resume Next
        mdlCommon.pmsConnectionString = constring
        Dim strqrytmp, strfldstmp, strfldsizetmp, strfldstyletmp, strheadingtmp As Object
        Dim chk_dgcl, dgcl As Object
        Dim cmdtext As String
        Dim ConTmp As New OleDb.OleDbConnection
        mdlCommon.pmsOpenConnection(ConTmp)
        Dim hash_dgcl As New Collections.Specialized.ListDictionary
        Dim dgclRecord As New DataGrid
        ' Clears the target form's grid and label before the new report fills them.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.lblGSTR.text = ""
        Dim abc, xyz As Object
        Dim Dt1, Dt2 As Date
        Dt1 = Nothing
        Dt2 = Nothing
        Dim UseReportDate2 As Boolean
        UseReportDate2 = False


        JK_ModCommonForAll.Sk_CallDateDialog(UseReportDate2)
        ' If the dialog leaves the flag True, the connection is closed and the function returns
        ' Nothing.
        If UseReportDate2 Then ConTmp.Close() : Exit Function


        ' Dates are formatted as yyyy/MM/dd to fit the # delimited date literals in the query
        ' below.
        P_Dt1 = Format(cdt1, "yyyy/MM/dd")
        P_Dt2 = Format(cdt2, "yyyy/MM/dd")

        strqrytmp = "SELECT DISTINCT Doctor.Pname, Doctor.Address1, Doctor.Address2, Doctor.City, Doctor.phone1, Doctor.Qualification, Doctor.RegNo, Doctor.specname, Doctor.sno FROM Doctor INNER JOIN REGULARCUST ON REGULARCUST.DOCTORNO=DOCTOR.SNO WHERE REGULARCUST.SDATE between # " & P_Dt1 & "# and # " & P_Dt2 & "#  Order By Doctor.Pname"
        strheadingtmp = "DOCTOR NAME,ADDRESS1,ADDRESS2,CITY,PHONE,QUALIFICATION,REG NO,SPECIFICATION"
        ' Nine values, one per selected column, while the heading list has eight; the ninth column
        ' is Doctor.sno.
        strfldstmp = "300,300,300,200,200,200,200,200,1"
        strfldstyletmp = "1,1,1,1,1,1,1,1,1"
        Dim strMemo As Object
        strMemo = "Select Doctor Wise Report"
        JK_LoadCusparty(strqrytmp, 0, strheadingtmp, strfldstmp, strfldstyletmp, 1, ConTmp, 1, "", "", "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", strMemo)
        ' Returns without a report when the picker was closed or has no rows.
        If SK_FrmCusparty.JK_Close = True Then ConTmp.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.Rows.Count = 0 Then ConTmp.Close() : Exit Function
        Dim PartyName As String = ""
        PartyName = ""


        Dim I As Integer
        For I = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
            ' Cells(0) is the tick box and Cells(1) the doctor name; quotes are doubled, so O'Neil
            ' becomes 'O''Neil' in a list such as 'A','O''Neil'.
            If SK_FrmCusparty.DataGridView1.Rows(I).Cells(0).Value = True Then
                If PartyName = "" Then
                    PartyName = "'" & Replace(SK_FrmCusparty.DataGridView1.Rows(I).Cells(1).Value & "", "'", "''") & "'"
                Else
                    PartyName = PartyName & ",'" & Replace(SK_FrmCusparty.DataGridView1.Rows(I).Cells(1).Value & "", "'", "''") & "'"
                End If
            End If
        Next

        ' The stack grows by one on each call; slot 0 holds the title, a "|PMS|" marker and 5, and
        ' slots 1 to 7 hold the form, connection string, dates and names.
        Dispstack = Dispstack + 1
        Disprecord(Dispstack, 0) = "Regular Customer Reff By Product Wise" & "|PMS|" & 5
        Disprecord(Dispstack, 1) = myform
        Disprecord(Dispstack, 2) = constring
        Disprecord(Dispstack, 3) = CStr(P_Dt1)
        Disprecord(Dispstack, 4) = CStr(P_Dt2)
        Disprecord(Dispstack, 5) = CStr(cdt1)
        Disprecord(Dispstack, 6) = CStr(cdt2)
        Disprecord(Dispstack, 7) = PartyName
        ar_DoctorWiseRegCustProdDetail(myform, constring, P_Dt1, P_Dt2, cdt1, cdt2, PartyName, dtMain, LoginOperator, "", "", 0)

        ' hash_dgcl is the function's return value.
        hash_dgcl.Clear()
        hash_dgcl.Add("1", Dispstack)
        hash_dgcl.Add("2", Disprecord)

        ConTmp.Close()

        Return hash_dgcl
    End Function

End Class
