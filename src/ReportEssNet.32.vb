' Builds a doctor-wise prescription register and shows it in the grid of a report form. The user
' first picks new and/or old prescriptions, the doctors, the diagnoses and whether to show
' medicines in the SK_FrmCusparty dialog. One Access query then fetches the matching prescriptions
' for the date range. The rows are walked in query order, and type headings, doctor headings, one
' row per prescription, optional medicine and diagnosis rows, and count and fee subtotals are
' written into a fresh DataTable. Cells that need bold or yellow styling are recorded as they are
' written and styled after the table is bound to myform.dg.
Imports QuareNex.mdlCommon
Imports QuareNex.JK_ModCusparty
Imports QuareNex.JK_Modprogress
Imports QuareNex.su_ReportDesign
Imports QuareNex.JK_CrystalAllReport
Imports QuareNex.JK_LedgerPrintInExcel

Imports Microsoft.Office.Interop
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Printing

Imports System.Drawing
Imports System.Windows.Forms


Partial Public Class ReportEssNet
    ''' <summary>
    ''' P_Dt1 and P_Dt2 are placed straight between # marks as Access date literals, so they must
    ''' already be text that Access reads as a date. The dtMain passed in only gets one blank row
    ''' added; the report itself is built in a new local table. myform is late bound and must expose
    ''' lblGSTR, dg, text and show.
    ''' </summary>
    Public Sub ar_PrescriptionRegisterDetail(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As System.DateTime, ByVal cddt2 As System.DateTime, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Any runtime error is skipped and the next statement runs, so a failed query or an
        ' unreadable value leaves that part of the report empty instead of stopping the method.
        On Error Resume Next
        pmsConnectionString = constring
        Dim conntemp As New OleDb.OleDbConnection
        pmsOpenConnection(conntemp)

        Dim strsql, hd1, hd2, hd3, hd4, hd5, hd6, hd7, hd8, hd9 As String
        Dim rowno, rowcount, i As Integer
        Dim pdiffwidth1, pdiffwidth2 As Double
        Dim ff As Font
        Dim rsheadrow As New ArrayList()
        Dim dotloop As String = String.Empty
        Dim temploop As Integer


        Dim B4 As String = String.Empty
        Dim b5 As String = String.Empty
        Dim d1, d2, d3, d4, daterd1, daterd3, daterd4 As Double
        Dim dpartyloop As String

        Dim dh4, tempdoct As String
        dh4 = ""
        tempdoct = ""

        'doctor
        JK_LoadCusparty("|SL|NEW,OLD", 1, "Select Type", "200,50", "1", 1, conntemp, 0, "", "SHOW MEDICINE OR DIAGNOSIS DETAIL", "SELECT pname,sno from doctor order by pname", 0, "Select Doctor,Code", "200,50", "1,1", 1, conntemp, "SELECT DISTINCT prescriptionDiagnosisDetail.diagnosisName FROM prescriptionDiagnosisDetail ORDER BY diagnosisName", 0, "SELECT DIAGNOSIS", "200", "1", 1, conntemp, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", "Select Invoice Type And Doctor Wise Report")
        ' When the dialog reports JK_Close, the report ends before any query runs, and the
        ' connection opened above is closed first.
        If SK_FrmCusparty.JK_Close = True Then conntemp.Close() : Exit Sub

        Dim CTstr As Integer
        ' Row 0 of the first grid picks prescriptions whose sno starts with N and row 1 picks
        ' those starting with O. With both ticked, CTstr is 3, the mode that adds type headings
        ' and a grand total. With neither ticked, CTstr stays 0, which takes the combined query
        ' below but skips the type headings and grand total.
        If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True And SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
            CTstr = 3
        Else

            If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
                CTstr = 1
            ElseIf SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                CTstr = 2
            End If


        End If
        ' An empty doctor list leaves nothing to filter on, so the method closes the connection
        ' and returns.
        If SK_FrmCusparty.DataGridView2.RowCount = 0 Then conntemp.Close() : Exit Sub
        Dim ch, tempstr2 As String
        'Doc No
        For i = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            ' The ticked rows' column 2 values are joined with commas. For example, codes 4 and 7
            ' give "4,7", and this goes unquoted into the IN list of the main query.
            If SK_FrmCusparty.DataGridView2.Rows(i).Cells(0).Value = True Then
                If ch = "" Then ch = CStr(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value) Else ch = ch & "," & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value
                temploop = 1
            End If
        Next
        ' If no doctor is ticked, every listed doctor is taken, so an unticked list means all
        ' doctors rather than none.
        If temploop = 0 Then
            For i = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1

                If ch = "" Then ch = CStr(SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value) Else ch = ch & "," & SK_FrmCusparty.DataGridView2.Rows(i).Cells(2).Value

            Next
        End If
        'End Dno

        'Diagnosis

        Dim xDiag As String = ""

        temploop = 0
        ' The diagnosis names are quoted for the IN list, with any single quote doubled. For
        ' example, Fever and Cough give "'Fever','Cough'".
        For i = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows(i).Cells(0).Value = True Then
                If xDiag = "" Then xDiag = "'" & Convert.ToString(SK_FrmCusparty.DataGridView3.Rows(i).Cells(1).Value).Replace("'", "''") & "'" Else xDiag = xDiag & ",'" & Convert.ToString(SK_FrmCusparty.DataGridView3.Rows(i).Cells(1).Value).Replace("'", "''") & "'"
                temploop = 1
            End If
        Next

        ' If no diagnosis is ticked, every diagnosis in the list is taken.
        If temploop = 0 Then

            For i = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1


                If xDiag = "" Then xDiag = "'" & Convert.ToString(SK_FrmCusparty.DataGridView3.Rows(i).Cells(1).Value).Replace("'", "''") & "'" Else xDiag = xDiag & ",'" & Convert.ToString(SK_FrmCusparty.DataGridView3.Rows(i).Cells(1).Value).Replace("'", "''") & "'"


            Next
        End If



        ' Check1 decides whether the five medicine and diagnosis columns and the two extra queries
        ' per prescription are added.
        Dim strMedShow As Boolean
        If SK_FrmCusparty.Check1.Checked = True Then
            strMedShow = True
        Else
            strMedShow = False
        End If
        '-------------------------------------------------------------------
        myform.lblGSTR.Text = "Doctor Wise Prescription Report From : " & Format(cdt1, "dd/MM/yy") & " To " & Format(cdt2, "dd/MM/yy")
        myform.text = "Special Report Prescription Register"
        myform.show()
        Dim k = 2
        Dim xDiagCondi As String = ""
        ' The filter is added only if the list holds some non-blank name. A list made only of
        ' empty names, such as "''", is blank once its quotes are removed, so no diagnosis filter
        ' is applied.
        If xDiag.Trim.Replace("'", "").ToString <> "" Then
            xDiagCondi = " AND prescriptionDiagnosisDetail.diagnosisName IN(" & xDiag & ") "
        End If
        ' Joining prescriptionDiagnosisDetail can repeat a prescription once per diagnosis row,
        ' and DISTINCT folds those repeats back to one row per prescription.
        If CTstr = 1 Then
            strsql = "SELECT DISTINCT doctorprescription.sno, doctorprescription.sdate, patient.patientname, patient.address, patient.city, patient.sex , patient.ageText, patient.Weight, patient.RegNo, Doctor.Pname, doctorprescription.problem, doctorprescription.diagnosis, doctorprescription.prescription , patient.fatherhusbandname, doctorprescription.consultfees, doctorprescription.validdays, doctorprescription.nextvisitdate FROM ((doctorprescription LEFT JOIN patient ON doctorprescription.regno = patient.regno) LEFT JOIN Doctor ON doctorprescription.doctorname = Doctor.sno) LEFT JOIN prescriptionDiagnosisDetail ON prescriptionDiagnosisDetail.SNO=doctorprescription.SNO  WHERE  doctorprescription.sno LIKE 'N%' AND doctorprescription.sdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND Doctor.sno IN (" & ch & ")  " & xDiagCondi & " ORDER BY Doctor.Pname"
        ElseIf CTstr = 2 Then
            ' O% selects old visits, with the repeats folded as above.
            strsql = "SELECT DISTINCT doctorprescription.sno, doctorprescription.sdate, patient.patientname, patient.address, patient.city, patient.sex , patient.ageText, patient.Weight, patient.RegNo, Doctor.Pname, doctorprescription.problem, doctorprescription.diagnosis, doctorprescription.prescription , patient.fatherhusbandname, doctorprescription.consultfees, doctorprescription.validdays, doctorprescription.nextvisitdate FROM ((doctorprescription LEFT JOIN patient ON doctorprescription.regno = patient.regno) LEFT JOIN Doctor ON doctorprescription.doctorname = Doctor.sno)LEFT JOIN prescriptionDiagnosisDetail ON prescriptionDiagnosisDetail.SNO=doctorprescription.SNO WHERE  doctorprescription.sno LIKE 'O%' AND doctorprescription.sdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND Doctor.sno IN (" & ch & ") " & xDiagCondi & " ORDER BY Doctor.Pname"
        Else
            ' The combined query tags each half with a literal type of 'New' or 'Old'. UNION also
            ' drops duplicate rows, and ORDER BY type,Pname puts all New rows before Old ones,
            ' grouped by doctor name, which the heading logic below depends on.
            strsql = "SELECT 'New' as type,doctorprescription.sno, doctorprescription.sdate, patient.patientname, patient.address, patient.city, patient.sex , patient.ageText, patient.Weight, patient.RegNo, Doctor.Pname AS pname, doctorprescription.problem, doctorprescription.diagnosis, doctorprescription.prescription , patient.fatherhusbandname, doctorprescription.consultfees, doctorprescription.validdays, doctorprescription.nextvisitdate FROM ((doctorprescription LEFT JOIN patient ON doctorprescription.regno = patient.regno) LEFT JOIN Doctor ON doctorprescription.doctorname = Doctor.sno)LEFT JOIN prescriptionDiagnosisDetail ON prescriptionDiagnosisDetail.SNO=doctorprescription.SNO WHERE  doctorprescription.sno LIKE 'N%' AND doctorprescription.sdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND Doctor.sno IN (" & ch & ") " & xDiagCondi & "UNION SELECT 'Old' as type,doctorprescription.sno, doctorprescription.sdate, patient.patientname, patient.address, patient.city, patient.sex , patient.ageText, patient.Weight, patient.RegNo, Doctor.Pname AS pname, doctorprescription.problem, doctorprescription.diagnosis, doctorprescription.prescription , patient.fatherhusbandname, doctorprescription.consultfees, doctorprescription.validdays, doctorprescription.nextvisitdate FROM ((doctorprescription LEFT JOIN patient ON doctorprescription.regno = patient.regno) LEFT JOIN Doctor ON doctorprescription.doctorname = Doctor.sno)LEFT JOIN prescriptionDiagnosisDetail ON prescriptionDiagnosisDetail.SNO=doctorprescription.SNO WHERE  doctorprescription.sno LIKE 'O%' AND doctorprescription.sdate BETWEEN #" & P_Dt1 & "# AND #" & P_Dt2 & "# AND Doctor.sno IN (" & ch & ") " & xDiagCondi & " ORDER BY type,Pname"

        End If
        Dim da0 As New OleDbDataAdapter
        Dim Dt0 As New DataTable
        Dim dt1 As New DataTable
        da0.SelectCommand = New OleDbCommand(strsql, conntemp)
        ' Dt0 holds the prescriptions in report order and is read by both rowcount and AJ1 below.
        da0.Fill(Dt0)
        Dim dRow As DataRow
        dRow = dtMain.NewRow
        dtMain.Rows.Add(dRow)
        dtMain = Nothing
        ' The report is built in a new table whose columns are filled by position, not by name, so
        ' the order of the Columns.Add calls fixes every index used below.
        dtMain = New DataTable
        dtMain.Columns.Add(New Data.DataColumn("SNo", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("S Date", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Reg No", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Patient Name", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Father/H Name", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Age", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Sex", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("City", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Address", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Weight", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Pr Valid Days", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Consult Fees", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Next Visit Date", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Problem/Complain", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Diagnosis Done", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Precaution Taken", GetType(System.String)))
        ' With medicines shown, indices 16 to 20 go to the medicine and diagnosis columns and Mno
        ' and Date move to 21 and 22. Without them, Mno and Date sit at 16 and 17.
        If strMedShow = True Then
            dtMain.Columns.Add(New Data.DataColumn("Medicine", GetType(System.String)))
            dtMain.Columns.Add(New Data.DataColumn("Dosase Type", GetType(System.String)))
            dtMain.Columns.Add(New Data.DataColumn("No of Days", GetType(System.String)))
            dtMain.Columns.Add(New Data.DataColumn("Diagnosis Name", GetType(System.String)))
            dtMain.Columns.Add(New Data.DataColumn("Diagnosis Value", GetType(System.String)))
        End If
        dtMain.Columns.Add(New Data.DataColumn("Mno", GetType(System.String)))
        dtMain.Columns.Add(New Data.DataColumn("Date", GetType(System.String)))

        ' An empty result shows a message and ends the method before the progress bar is opened.
        If Dt0.Rows.Count > 0 Then k = k + 1 Else MsgBox("No Record Found ! ", MsgBoxStyle.Information) : conntemp.Close() : Exit Sub
        JK_ShowProgressbar("Doctor Wise Prescription Report ", "Preparing...", myform, 0, 0, "")
        Dim AJ1 As Integer = 0
        Dim p As Integer
        ' The first type heading goes into this leading blank row. dRow always refers to the last
        ' row added, and receipt values are written into that row.
        dRow = dtMain.NewRow
        dtMain.Rows.Add(dRow)
        Dim pdiffwidth, pdiffwidth3, RetVal, ictr As Integer
        ' Each prescription adds a data row, plus any heading or subtotal rows that come before it
        ' and any medicine or diagnosis rows that follow it. dRow is moved to each new row as it
        ' is added.
        For rowcount = 0 To Dt0.Rows.Count - 1

            If CTstr = 3 Then
                'For Invoicetype
                dh4 = CStr(Dt0.Rows(rowcount).Item("type"))
                If dh4.Trim <> tempdoct.Trim Then
                    ' d3 and d4 hold the prescription count and fee sum per doctor. d1, d2 and
                    ' daterd3 do the same per type group, and daterd1 and daterd4 over the whole
                    ' report. A subtotal row appears only when its group has more than one
                    ' prescription. Subtotals of the group before go on new rows after its last row.
                    If tempdoct <> "" Then dRow = dtMain.NewRow : dtMain.Rows.Add(dRow)
                    ' Only reached on a type change. The closing doctor subtotal goes on its own
                    ' row before the type total.
                    If d3 > 1 Then

                        dRow(3) = "D.Total : " & CStr(d3)
                        dRow(11) = Format(d4, "#######0.00")
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                        d3 = 0
                    End If
                    ' Worked case with rows New/DrA, New/DrA, New/DrB, Old/DrA. At the switch to
                    ' Old, d1 is 3, so "Total : 3" goes in a bold row, followed by a blank row,
                    ' and "Old" is written into the next row. DrB had one prescription, so it gets
                    ' no D.Total.
                    If d1 > 1 Then
                        dRow(3) = "Total : " & CStr(d2)
                        rsheadrow.Add(dtMain.Rows.Count - 1 & ":3:B")
                        dRow(11) = Format(daterd3, "########0.00")
                        rsheadrow.Add(dtMain.Rows.Count - 1 & ":11:B")
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                        d1 = 0

                    End If

                    ' The type text fills the current row, which is marked yellow. A spare row
                    ' follows, so an empty row separates the type heading from the first doctor
                    ' heading.
                    dRow(3) = Dt0.Rows(rowcount).Item("type")
                    rsheadrow.Add(dtMain.Rows.Count - 1 & ":3:Y")
                    dRow = dtMain.NewRow
                    dtMain.Rows.Add(dRow)
                    d1 = 0 : d3 = 0
                    d4 = 0 : daterd3 = 0

                    d2 = 0
                    B4 = String.Empty
                End If
                tempdoct = CStr(Dt0.Rows(rowcount).Item("type"))
            End If
            ' Outside mode 3, d1 and d2 are never reset, so they count every prescription in the
            ' report for the single Total after the loop.
            d1 = d1 + 1
            dpartyloop = CStr(Dt0.Rows(rowcount).Item("pname"))
            ' B4 starts empty and is emptied at each type heading, so the first row of each type
            ' opens a doctor heading. Names are compared after trimming.
            If dpartyloop.Trim <> B4.Trim Then
                ' A doctor change closes the previous doctor with "D.Total" if that doctor had at
                ' least two prescriptions. Then a yellow heading row with the new doctor's name is
                ' opened.
                If d3 > 1 Then
                    dRow = dtMain.NewRow
                    dtMain.Rows.Add(dRow)
                    dRow(3) = "D.Total : " & CStr(d3)
                    dRow(11) = Format(d4, "########0.00")
                End If
                dRow = dtMain.NewRow
                dtMain.Rows.Add(dRow)
                dRow(3) = Dt0.Rows(rowcount).Item("pname")
                rsheadrow.Add(dtMain.Rows.Count - 1 & ":3:Y")
                d4 = 0
                d3 = 0

            End If

            ' This is the prescription's own row. Columns 0 to 15 follow the order in which the
            ' columns were added above.
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            dRow(0) = Dt0.Rows(rowcount).Item("sno")
            dRow(1) = Format(Dt0.Rows(rowcount).Item("sdate"), "dd/MM/yy")
            dRow(2) = Dt0.Rows(rowcount).Item("RegNo")
            dRow(3) = Dt0.Rows(rowcount).Item("patientname")
            dRow(4) = Dt0.Rows(rowcount).Item("fatherhusbandname")
            dRow(5) = Dt0.Rows(rowcount).Item("ageText")
            ' Any sex value other than "M" is shown as Female.
            dRow(6) = IIf(Dt0.Rows(rowcount).Item("sex") = "M", "Male", "Female")
            dRow(7) = Dt0.Rows(rowcount).Item("city")
            dRow(8) = Dt0.Rows(rowcount).Item("address")
            dRow(9) = Dt0.Rows(rowcount).Item("weight")
            dRow(10) = Dt0.Rows(rowcount).Item("validdays")
            ' Fees are shown with two decimals; for example, 250 becomes "250.00".
            dRow(11) = Format(Dt0.Rows(rowcount).Item("consultfees"), "########0.00")
            ' A missing next visit date leaves column 12 empty instead of formatting a null.
            If IsDBNull(Dt0.Rows(rowcount).Item("nextvisitdate")) = False Then
                dRow(12) = Format(Dt0.Rows(rowcount).Item("nextvisitdate"), "dd/MM/yy")
            End If
            dRow(13) = Dt0.Rows(rowcount).Item("problem")
            dRow(14) = Dt0.Rows(rowcount).Item("diagnosis")
            dRow(15) = Dt0.Rows(rowcount).Item("prescription")

            If strMedShow = True Then
                ' p is the index of the row about to be added below, which is the first medicine
                ' row. The diagnosis loop later writes into rows from p onward.
                p = dtMain.Rows.Count
                ' Dt0.Rows(AJ1) is used here, and AJ1 rises by one with each pass, just as
                ' rowcount does. The medicine list keeps only medicines whose prescription has a
                ' diagnosis in the chosen list.
                strsql = "SELECT DISTINCT product.pname, Dosage.Dosagename, medicineRecommended.noofdays FROM ((medicineRecommended LEFT JOIN Dosage ON medicineRecommended.dosage = Dosage.dosageno) LEFT JOIN product ON medicineRecommended.medicinename = product.pno1) LEFT JOIN prescriptionDiagnosisDetail ON prescriptionDiagnosisDetail.SNO=medicineRecommended.SNO WHERE medicineRecommended.sno='" & Convert.ToString(Dt0.Rows(AJ1).Item("sno")).Replace("'", "''") & "' AND prescriptionDiagnosisDetail.diagnosisName IN(" & xDiag & ") ORDER BY product.pname"
                da0.SelectCommand = New OleDbCommand(strsql, conntemp)
                dt1 = New DataTable
                da0.Fill(dt1)

                ' One row is added even when there are no medicines, so every prescription with
                ' medicines shown takes at least two rows.
                dRow = dtMain.NewRow
                dtMain.Rows.Add(dRow)
                temploop = 1

                For rowno = 0 To dt1.Rows.Count - 1
                    dRow(16) = dt1.Rows(rowno).Item("pname")
                    dRow(17) = dt1.Rows(rowno).Item("Dosagename")
                    dRow(18) = dt1.Rows(rowno).Item("noofdays")

                    ' A new row is added after each medicine except the last. For example, with 3
                    ' medicines, temploop runs 1, 2, 3, and rows are added only while it is 1 or
                    ' 2, giving exactly 3 medicine rows.
                    If dt1.Rows.Count > 1 And temploop < dt1.Rows.Count Then
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                    End If
                    temploop = temploop + 1
                Next

                ' The chosen diagnoses of this prescription go in columns 19 and 20, beside the
                ' medicines in the same rows.
                strsql = "SELECT * FROM prescriptionDiagnosisDetail WHERE SNO='" & Convert.ToString(Dt0.Rows(AJ1).Item("sno")).Replace("'", "''") & "' AND prescriptionDiagnosisDetail.diagnosisName IN(" & xDiag & ")"
                da0.SelectCommand = New OleDbCommand(strsql, conntemp)
                dt1 = New DataTable
                da0.Fill(dt1)
                For rowno = 0 To dt1.Rows.Count - 1
                    ' When there are more diagnoses than medicine rows, extra rows are added. For
                    ' example, with one medicine row and two diagnoses, the second diagnosis gets
                    ' a new row, and dRow moves to it.
                    If p > dtMain.Rows.Count - 1 Then
                        dRow = dtMain.NewRow
                        dtMain.Rows.Add(dRow)
                    End If
                    dtMain.Rows(p).Item(19) = dt1.Rows(rowno).Item("diagnosisName")
                    dtMain.Rows(p).Item(20) = dt1.Rows(rowno).Item("diagnosisValue")
                    p = p + 1
                Next


            End If

            Dim dt2 As New DataTable
            RetVal = 0
            ' This looks up a money entry adjusted against this prescription, comparing totype in
            ' upper case so letter case does not matter.
            strsql = "select [money].mdate,adjustvalue.* from [money] inner join adjustvalue on [money].mno=adjustvalue.fromno where tono='" & Convert.ToString(Dt0.Rows(rowcount).Item("sno")).Replace("'", "''") & "' and UCASE(totype)='PRESCRIPTION'"
            da0.SelectCommand = New OleDbCommand(strsql, conntemp)
            da0.Fill(dt2)
            ' Only the first match is shown. It goes into dRow, which by now is the last row
            ' written for this prescription, so with medicines shown it sits on the last medicine
            ' or diagnosis row and not on the prescription row.
            If dt2.Rows.Count > 0 Then
                If strMedShow = True Then
                    dRow(21) = dt2.Rows(0).Item("fromno")
                    dRow(22) = Format(dt2.Rows(0).Item("mdate"), "dd/MM/yy")
                Else

                    dRow(16) = dt2.Rows(0).Item("fromno")
                    dRow(17) = Format(dt2.Rows(0).Item("mdate"), "dd/MM/yy")
                End If
            End If

            ' d2 and d3 count prescriptions for the type and doctor totals. The three fee sums
            ' below add the same fee to the type, doctor and report totals.
            d2 = d2 + 1
            d3 = d3 + 1
            daterd3 = daterd3 + Dt0.Rows(rowcount).Item("consultfees")
            d4 = d4 + Dt0.Rows(rowcount).Item("consultfees")
            daterd4 = daterd4 + Dt0.Rows(rowcount).Item("consultfees")
            daterd1 = daterd1 + 1
            ' B4 keeps the doctor just printed, so the next row with the same doctor adds no new
            ' heading.
            B4 = CStr(Dt0.Rows(rowcount).Item("pname"))
            AJ1 = AJ1 + 1
        Next
        ' These close the last doctor and the last group, since no later row is left to trigger
        ' them. The same more-than-one rule applies.
        If d3 > 1 Then
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            dRow(3) = "D.Total : " & CStr(d3)
            dRow(11) = Format(d4, "########0.00")
        End If
        If d1 > 1 Then
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            dRow(3) = "Total : " & CStr(d2)
            rsheadrow.Add(dtMain.Rows.Count - 1 & ":3:B")
            dRow(11) = Format(daterd3, "########0.00")
            rsheadrow.Add(dtMain.Rows.Count - 1 & ":11:B")
        End If
        ' The grand total, with the count of all prescriptions and the sum of all fees, is added
        ' only in mode 3 and is marked yellow.
        If CTstr = 3 Then
            dRow = dtMain.NewRow
            dtMain.Rows.Add(dRow)
            dRow(3) = "G Total : " & CStr(daterd1)
            rsheadrow.Add(dtMain.Rows.Count - 1 & ":3:Y")
            dRow(11) = Format(daterd4, "########0.00")
            rsheadrow.Add(dtMain.Rows.Count - 1 & ":11:Y")
        End If
        ' A trailing blank row ends the table.
        dRow = dtMain.NewRow
        dtMain.Rows.Add(dRow)

        ' Rows and columns are cleared before binding so that the grid builds its columns from
        ' dtMain's schema.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()
        myform.dg.datasource = dtMain

        ' Widths and alignments are set only for indices 0 to 17, which is every column when
        ' medicines are hidden. With medicines shown, columns 18 to 22 keep their default width.
        myform.dg.Columns(0).Width = 60
        myform.dg.Columns(1).Width = 80
        myform.dg.Columns(2).Width = 120
        myform.dg.Columns(3).Width = 200
        myform.dg.Columns(4).Width = 150
        myform.dg.Columns(5).Width = 220
        myform.dg.Columns(6).Width = 70
        myform.dg.Columns(7).Width = 120
        myform.dg.Columns(8).Width = 200
        myform.dg.Columns(9).Width = 80
        myform.dg.Columns(10).Width = 100
        myform.dg.Columns(11).Width = 100
        myform.dg.Columns(12).Width = 105
        myform.dg.Columns(13).Width = 200
        myform.dg.Columns(14).Width = 200
        myform.dg.Columns(15).Width = 200
        myform.dg.Columns(16).Width = 100
        myform.dg.Columns(17).Width = 100

        myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        myform.dg.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(12).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(15).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        myform.dg.Columns(16).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        myform.dg.Columns(17).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        myform.dg.Columns(9).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(10).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        myform.dg.Columns(11).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight


        ' Each entry has the form "row:column:flag". The row is an index in dtMain, and the grid
        ' lists the bound rows in the same order. This method only records B (bold) and Y
        ' (yellow).
        For i = 0 To rsheadrow.Count - 1
            Dim rsuspstring() As String = Split(rsheadrow(i).ToString, ":")
            rowno = Val(rsuspstring(0))
            rowcount = Val(rsuspstring(1))

            If rsuspstring(2) = "BY" Then
                ff = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows.Item(rowno).Cells(rowcount).Style.font = ff
                myform.dg.Rows.Item(rowno).Cells(rowcount).Style.backcolor = Color.Yellow
            ElseIf rsuspstring(2) = "B" Then
                ff = New Font("Tahoma", 8, FontStyle.Bold)
                myform.dg.Rows.Item(rowno).Cells(rowcount).Style.font = ff
            ElseIf rsuspstring(2) = "Y" Then
                myform.dg.Rows.Item(rowno).Cells(rowcount).Style.backcolor = Color.Yellow
            ElseIf rsuspstring(2) = "I" Then
                ff = New Font("Tahoma", 8, FontStyle.Italic)
                myform.dg.Rows.Item(rowno).Cells(rowcount).Style.font = ff
            End If

        Next


        ' The connection is closed only once the whole table is built, because every sub-query in
        ' the loop reuses it.
        Dt0.Dispose()
        conntemp.Close()


        JK_CloseProgressbar()


    End Sub


End Class
