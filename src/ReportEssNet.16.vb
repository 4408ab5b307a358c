' Builds a date-filtered regular-customer report of doctors, grouped either company-wise or
' product-group-wise. It asks for a date range, then fills a four-list selection dialog: doctors,
' companies (party rows) and product groups found in that range, plus a fixed company/group
' choice. The ticked rows become comma-separated SQL value lists, which go with the chosen mode to
' ar_DoctorWiseRegCustGROUPCOMPNAY. Before that call it pushes an entry for the request onto the
' caller's DispStack/DispRecord pair and returns both in a ListDictionary so the caller can keep
' that stack. SqlQuoted turns each picked value into a single-quoted SQL literal.
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports QuareNex.mdlGeneral
Imports QuareNex.mdlCommon
Imports QuareNex.JK_ModSharedDecModule
Imports QuareNex.JK_ModCommonPrint
Imports QuareNex.JK_ModCommonForAll
Imports QuareNex.JK_ModCusparty
Imports Microsoft.Office.Interop
Partial Public Class ReportEssNet

#Region "PHASE - 1"

    ''' <summary>
    ''' Returns Nothing when the date dialog or the selection dialog is cancelled, or when no doctor
    ''' rows are found; otherwise it returns a ListDictionary with key "1" holding the new DispStack
    ''' and key "2" holding DispRecord.
    ''' </summary>
    Function SK_DoctorWiseRegCustGROUPCOMPNAY(ByVal myform As Object, _
                                            ByVal constring As String, _
                                            ByVal UseReportDateUniv As Object, _
                                            ByVal cddt1 As Date, ByVal cddt2 As Date, _
                                            ByVal DispStack As Object _
                                            , ByVal DispRecord(,) As Object _
                                            , ByVal LoginOperator As String _
                                            , Optional ByVal RptMenuPath As String = "" _
                                            , Optional ByVal RptLegend As String = "") As Object
        ' Any runtime error here skips to the next statement, so a failing step leaves its
        ' variables unchanged and execution carries on rather than stopping.
        On Error Resume Next
        Dim tmpSelStr As String = String.Empty
        Dim tmpSelStr1 As String = String.Empty
        Dim tmpSelStr3 As String = String.Empty
        Dim tmpSelFld As String = String.Empty
        Dim tmpSelFld2 As String = String.Empty
        Dim tmpSelFld3 As String = String.Empty
        Dim tmpSelWid As String = String.Empty
        Dim tmpSelWid1 As String = String.Empty
        Dim tmpSelWid3 As String = String.Empty
        Dim tmpSelFldSize As String = String.Empty
        Dim tmpSelFldSize2 As String = String.Empty
        Dim tmpSelFldSize3 As String = String.Empty
        Dim tmpSelFldP As String = String.Empty
        Dim tmpSelWidP As String = String.Empty
        Dim tmpSelWidP1 As String = String.Empty
        Dim tmpSelFldSizeP As String = String.Empty
        Dim tmpSelTitle As String = String.Empty
        ' The shared connection string must be set before pmsOpenConnection, which opens conn from
        ' it.
        pmsConnectionString = constring
        Dim conn As New Data.OleDb.OleDbConnection
        pmsOpenConnection(conn)
        Dim myListDictionary As New ListDictionary
        Dim dg As New System.Windows.Forms.DataGrid
        ' Clears any earlier report from the form's grid and label before new results are loaded.
        myform.dg.Rows.Clear()
        myform.dg.Columns.Clear()

        myform.lblGSTR.text = ""

        Dim Str1 As String
        Dim Str2 As String
        Dim tmpRange As String
        Dim tmpRange1 As String
        Dim tmpRange3 As String
        Dim nm As Object
        Dim GrNo As Object
        Dim j As Integer

        Dim groupcomp As Boolean
        Dim ttype As Integer

        Dim btnclick As Boolean = False

        ' A True btnclick after the dialog means the user cancelled, so the connection is closed
        ' and nothing is returned.
        Sk_CallDateDialog(btnclick)
        If btnclick = True Then conn.Close() : Exit Function

        ' The yyyy/MM/dd form keeps the #...# date literals in the queries below independent of
        ' the machine's regional date order.
        Str1 = Format(cdt1, "yyyy/MM/dd")
        Str2 = Format(cdt2, "yyyy/MM/dd")

        ' DISTINCT lists each doctor once, even when the doctor is linked to many regular-customer
        ' records in the range.
        tmpSelStr = "SELECT DISTINCT Doctor.Pname, Doctor.Address1, Doctor.Address2, Doctor.City, Doctor.phone1, Doctor.Qualification, Doctor.RegNo, Doctor.specname, Doctor.sno FROM Doctor INNER JOIN REGULARCUST ON REGULARCUST.DOCTORNO=DOCTOR.SNO WHERE REGULARCUST.SDATE between # " & Str1 & "# and # " & Str2 & "#  Order By Doctor.Pname"

        tmpSelFld = "DOCTOR NAME,ADDRESS1,ADDRESS2,CITY,PHONE,QUALIFICATION,REG NO,SPECIFICATION"
        tmpSelWid = "3000,3000,3000,2000,2000,2000,2000,2000,1"
        tmpSelFldSize = "1,1,1,1,1,1,1,1,1"

        '--Select Party
        tmpSelStr1 = "SELECT DISTINCT party.pname, party.pcode " _
                        & "FROM ((RegularCust INNER JOIN RegularCustdetail ON RegularCust.Sno = RegularCustdetail.Sno) INNER JOIN product ON RegularCustdetail.Pno1 = product.pno1) INNER JOIN party ON product.company = party.pcode " _
                         & "WHERE REGULARCUST.SDATE between # " & Str1 & "# and # " & Str2 & "# " _
                           & " ORDER BY PARTY.PNAME"

        tmpSelFld2 = "SELECT COMPANY NAME, COMPANY NO"
        tmpSelWid1 = "3000,1000"
        tmpSelFldSize2 = "1,1"

        '--Select Product Group
        tmpSelStr3 = "SELECT DISTINCT product.groupname " _
                         & "FROM (RegularCust INNER JOIN RegularCustdetail ON RegularCust.Sno = RegularCustdetail.Sno) INNER JOIN product ON RegularCustdetail.Pno1 = product.pno1 " _
                          & "WHERE REGULARCUST.SDATE between # " & Str1 & "# and # " & Str2 & "# " _
                            & "ORDER BY PRODUCT.GROUPNAME"

        tmpSelFld3 = "SELECT GROUP NAME"
        tmpSelWid3 = "3000"
        tmpSelFldSize3 = "1"

        tmpSelFldP = "SELECT GROUP WISE OR PRODUCT"
        ' Unlike the other three lists, the fourth is a fixed two-option list rather than a query;
        ' its row order matters because row 0 (company wise) and row 1 (group wise) are read back
        ' by position further down.
        tmpSelWidP1 = "|SL|COMPANY WISE,GROUP WISE"
        tmpSelWidP = "3000"
        tmpSelFldSizeP = "1"
        tmpSelTitle = "Select Group or Company Wise / With Doctor Grouping"


        ' The arguments come in one group per list (query, headings, widths, sizes, connection),
        ' in the same order as the DataGridView1 to DataGridView4 grids read below.
        JK_LoadCusparty(tmpSelStr, 0, tmpSelFld, tmpSelWid, tmpSelFldSize, 1, conn, 0, "", "WITH DR GROUPING", tmpSelStr1, 0, tmpSelFld2, tmpSelWid1, tmpSelFldSize2, 1, conn, tmpSelStr3, 0, tmpSelFld3, tmpSelWid3, tmpSelFldSize3, 1, conn, tmpSelWidP1, 1, tmpSelFldP, tmpSelWidP, tmpSelFldSizeP, 2, conn, "", 0, 0, 0, 0, 0, 0, 0, "", tmpSelTitle)
        ' JK_Close means the selection dialog was dismissed; an empty doctor grid means there is
        ' nothing to report.
        If SK_FrmCusparty.JK_Close Then conn.Close() : Exit Function
        If SK_FrmCusparty.DataGridView1.RowCount = 0 Then conn.Close() : Exit Function

        tmpRange = ""

        ' Ticked rows are joined into a SQL value list; for example, ticked values A and B'C give
        ' 'A','B''C'. nm counts the ticks.
        For j = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
            If SK_FrmCusparty.DataGridView1.Rows(j).Cells(0).Value = True Then
                If tmpRange = "" Then
                    tmpRange = SqlQuoted(SK_FrmCusparty.DataGridView1.Rows(j).Cells(1).Value)
                Else
                    tmpRange = tmpRange & "," & SqlQuoted(SK_FrmCusparty.DataGridView1.Rows(j).Cells(1).Value)
                End If
                nm = nm + 1
            End If
        Next

        ' With no doctor ticked, every listed doctor is included, so an empty selection means
        ' "all".
        If nm = 0 Then
            For j = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If tmpRange = "" Then
                    tmpRange = SqlQuoted(SK_FrmCusparty.DataGridView1.Rows(j).Cells(1).Value)
                Else
                    tmpRange = tmpRange & "," & SqlQuoted(SK_FrmCusparty.DataGridView1.Rows(j).Cells(1).Value)
                End If
                GrNo = GrNo + 1
            Next
        End If

        ' nm is reset so the tick count for the next grid starts from zero.
        nm = 0

        tmpRange1 = ""
        For j = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
            If SK_FrmCusparty.DataGridView2.Rows(j).Cells(0).Value = True Then
                If tmpRange1 = "" Then
                    ' Company values come from the third cell and are joined as they are, without
                    ' SqlQuoted.
                    tmpRange1 = SK_FrmCusparty.DataGridView2.Rows(j).Cells(2).Value
                Else
                    tmpRange1 = tmpRange1 & "," & SK_FrmCusparty.DataGridView2.Rows(j).Cells(2).Value
                End If
                GrNo = GrNo + 1
                nm = nm + 1
            End If
        Next

        ' As with doctors, ticking no company includes every listed company.
        If nm = 0 Then
            For j = 0 To SK_FrmCusparty.DataGridView2.Rows.Count - 1
                If tmpRange1 = "" Then
                    tmpRange1 = SK_FrmCusparty.DataGridView2.Rows(j).Cells(2).Value
                Else
                    tmpRange1 = tmpRange1 & "," & SK_FrmCusparty.DataGridView2.Rows(j).Cells(2).Value
                End If
                GrNo = GrNo + 1
            Next
        End If

        nm = 0

        tmpRange3 = ""
        For j = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
            If SK_FrmCusparty.DataGridView3.Rows(j).Cells(0).Value = True Then
                If tmpRange3 = "" Then
                    tmpRange3 = SqlQuoted(SK_FrmCusparty.DataGridView3.Rows(j).Cells(1).Value)
                Else
                    tmpRange3 = tmpRange3 & "," & SqlQuoted(SK_FrmCusparty.DataGridView3.Rows(j).Cells(1).Value)
                End If
                GrNo = GrNo + 1
                nm = nm + 1
            End If
        Next

        ' Ticking no product group includes every listed group.
        If nm = 0 Then
            For j = 0 To SK_FrmCusparty.DataGridView3.Rows.Count - 1
                If tmpRange3 = "" Then
                    tmpRange3 = SqlQuoted(SK_FrmCusparty.DataGridView3.Rows(j).Cells(1).Value)
                Else
                    tmpRange3 = tmpRange3 & "," & SqlQuoted(SK_FrmCusparty.DataGridView3.Rows(j).Cells(1).Value)
                End If
                GrNo = GrNo + 1
            Next
        End If


        ' ttype stays 0 if neither option is ticked; if both are ticked, the later check sets it
        ' to 2.
        If SK_FrmCusparty.DataGridView4.Rows(0).Cells(0).Value = True Then
            ttype = 1
        End If


        If SK_FrmCusparty.DataGridView4.Rows(1).Cells(0).Value = True Then
            ttype = 2
        End If


        ' Check1 is the dialog's extra checkbox, passed on as groupcomp to choose doctor grouping.
        If SK_FrmCusparty.Check1.Checked = True Then
            groupcomp = True
        Else
            groupcomp = False
        End If


        ''--for stack--3-12-08
        DispStack = DispStack + 1
        ' DispStack is passed ByVal, so the caller sees its new value only through the returned
        ' dictionary. DispRecord is an array, so these writes land in the caller's array directly.
        DispRecord(DispStack, 0) = "Regular Customer Company Group Wise|PMS|" & 5
        DispRecord(DispStack, 1) = myform
        DispRecord(DispStack, 2) = constring
        DispRecord(DispStack, 3) = Str1
        DispRecord(DispStack, 4) = Str2

        ' Besides the formatted query dates, the raw dialog dates are kept as strings in columns 5
        ' and 6.
        DispRecord(DispStack, 5) = CStr(cdt1)
        DispRecord(DispStack, 6) = CStr(cdt2)
        ''---for end stack use 
        ar_DoctorWiseRegCustGROUPCOMPNAY(myform, constring, Str1, Str2, cddt1, cddt2, tmpRange, tmpRange1, tmpRange3, ttype, groupcomp, dtMain, LoginOperator, "", "", 0)
        myListDictionary.Clear()
        myListDictionary.Add("1", DispStack)
        myListDictionary.Add("2", DispRecord)
        conn.Close()
        Return myListDictionary
    End Function

    ''' <summary>
    ''' Wraps a value in single quotes and doubles any embedded quote so it cannot end the literal
    ''' early; for example, AB'C becomes 'AB''C'.
    ''' </summary>
    Private Shared Function SqlQuoted(ByVal value As Object) As String
        Return "'" & Convert.ToString(value).Replace("'", "''") & "'"
    End Function

#End Region
End Class
