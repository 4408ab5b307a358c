Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportEssNet

    ''' <summary>
    ''' Builds the doctor-wise sales commission report into a new DataTable and binds it to
    ''' myform.dg. It runs two selection dialogs: the first picks the invoice source and the company
    ''' or group layout, and the second picks doctors and parties. It then finds the company or
    ''' product-group columns that have commission rules for the chosen doctors. Finally it walks
    ''' each doctor's invoices, computing sale amount and commission per column, and writes heading,
    ''' invoice, doctor-total and grand-total rows. P_Dt1 and P_Dt2 go into #...# date literals in
    ''' the queries; cddt1 and cddt2 are used only for the caption.
    ''' </summary>
    Public Sub ar_DoctorSalesCommissionGComp(ByVal myform As Object, ByVal constring As String, ByVal P_Dt1 As String, ByVal P_Dt2 As String, ByVal cddt1 As Date, ByVal cddt2 As Date, ByVal dtMain As DataTable, ByVal LoginOperator As String, Optional ByVal RptMenuPath As String = "", Optional ByVal RptLegend As String = "", Optional ByVal letterformat As Integer = 0)
        ' Under On Error Resume Next a runtime error in any statement moves execution to the next
        ' statement. This covers a failed query, a missing column, a bad conversion or an
        ' out-of-range row index. A failing step therefore leaves its variables holding their
        ' earlier values, and the report carries on instead of stopping.
        On Error Resume Next

        ' The class-level connection string is set from the argument before pmsOpenConnection is
        ' called with the new connection object.
        pmsConnectionString = constring

        ' This one connection is shared by every query in the method, and each exit path below
        ' closes it before leaving.
        Dim pmsConnection As New OleDb.OleDbConnection
        pmsOpenConnection(pmsConnection)
        Dim lstDoctor As New System.Collections.Specialized.ListDictionary

        '----------Select Field 1 --------

        Dim sar_SelectFld1, s_Item, s_Sno, s_Col, scs_SelectFld1, scs_Item, scs_sno, scs_Col, s1_SelectFld1, s1_Item, s1_sno, s1_Col As String
        Dim i_RowIdx As Integer
        Dim i_Loop As Integer
        Dim dt_Head As New DataTable
        Dim dt_CDeal As New DataTable
        Dim da_CenterRep As New OleDb.OleDbDataAdapter
        Dim dt_LastCol As New DataTable
        Dim i_Row As Integer
        Dim i_Prog As Integer
        Dim i_Flag As Integer
        Dim i_PFlag As Integer
        Dim dr_Main As DataRow
        Dim s_TrDoc As String = String.Empty
        Dim s_ColName As String
        Dim bl_Col As Boolean = False
        Dim i_Grp As Integer
        Dim i_DocFlag As Integer
        Dim i_DrSno As Integer
        Dim i_InvCnt As Integer
        Dim o_DrTot As Object
        Dim o_DrComm() As Object
        Dim i_Cnt As Integer
        Dim s_Rpt As String = ""
        Dim s_col1, s_col2, s_col3, s_col4, s_col5 As String
        Dim s_Comp2 As String = ""
        Dim i_Pno1 As Integer
        Dim s_GrpName As String
        Dim s_CompName As String
        Dim d_Comm As Double
        Dim i_DrCol As Integer = 0
        Dim i_TotQty As Integer
        Dim i_Doccnt As Integer
        Dim d_PAmt, d_PQty, d_SAmt, d_NAmt, sar_ComPer, sar_ComAmt As Double
        Dim sar_Date As String
        Dim i_GRow As Integer
        Dim o_GComm() As Object
        Dim o_GAmt As Object
        Dim s_Head As String
        Dim i_HeadCnt As Integer
        Dim s_Type As Integer
        Dim s_DocSql As String
        Dim s_PartySql As String
        Dim ar_CseqNo As String
        Dim s_TrCol1, s_TrCol2, s_TrCol3 As String
        Dim i_DocRow As Integer
        Dim i_Col As Integer
        Dim sar_chk As Integer
        Dim i_Invno As Integer
        Dim i_InvFlag As Integer
        Dim s_Comp As String
        Dim sar_TrStr As String
        Dim sar_str As String
        Dim s_Comp1 As String
        Dim sar_DefStr As String
        Dim sar_ProdStr As String
        Dim s_InvType As String
        Dim d_TAmt As Double
        ' d_GGross adds up the gross of every printed invoice across all doctors for the G TOTAL
        ' row. Unlike d_DrGross, it is not reset at the start of each doctor.
        Dim d_GGross As Double
        Dim i_Sno As Integer
        Dim s_TotComm As String
        Dim s_RunComm As String
        Dim d_DrGross, d_RunGross, d_RunAmt As Double
        Dim i_DtRow As Integer = 0
        Dim o_GAmtArr() As Object
        Dim o_GTotComm As Object
        ' Declared with a single slot because i_DtRow is still 0 here. After the column keys are
        ' known it is resized and holds one company code or group name per column pair. It is
        ' indexed the same way as d_DrAmt, o_DrComm, o_GAmtArr and o_GComm, so index k in all five
        ' arrays refers to the same report column pair.
        Dim y_sar_Item(i_DtRow) As Object
        Dim d_DrAmt(i_DrCol) As Object
        Dim ar_GrpCol As Integer
        Dim s_RepTitle As String = String.Empty
        Dim s_gPno As String = ""
        ' Holds the column keys (company codes or group names) in column order. Each entry matches
        ' one "?" in s_gPno, so the whole list must be bound once for every place s_gPno appears
        ' in a query, in the same order.
        Dim lst_gPno As New System.Collections.ArrayList
        ' Holds the Pcode of each selected party. s_TrDoc carries one matching "?" per entry, so
        ' the list is bound once for each occurrence of s_TrDoc in a query.
        Dim lst_TrDoc As New System.Collections.ArrayList
        Dim fontHead As Font
        ' Entries are read at the end as "Y:n", which paints row n's first cell yellow, or "B:n",
        ' which makes row n's first cell bold.
        Dim arr_RptLegend As New System.Collections.ArrayList
        Dim sar_DrStr As String
        Dim i_Inv As Integer
        Dim i_Prd As Integer
        Dim i_LastCol As Integer
        Dim s_DrItem As String
        Dim sar_GrpStr As String
        Dim d_TRate As Double
        Dim d_Disc As Double
        Dim i_Grp2 As Integer
        Dim i_Prd2 As Integer
        Dim sar_GStr As String

        ' Option text and settings for the first dialog. The invoice-source list goes to the first
        ' grid, the company/group layout list to the second and the rounding option to the third.
        ' The item, sno and col strings are passed through unchanged.
        sar_SelectFld1 = "|SL|Distribution,TransferOut"
        s_Item = "SELECT INVOICE TYPE"
        s_Sno = "2000"
        s_Col = "1"

        scs_SelectFld1 = "|SL|COMPANY WISE,GROUP WISE"
        scs_Item = "SELECT COMPANY & GROUP TYPE"
        scs_sno = "3000"
        scs_Col = "1"

        s1_SelectFld1 = "TO ROUNDED VALUE"
        s1_Item = "SELECT TYPE"
        s1_sno = "3000"
        s1_Col = "1"

        s_RepTitle = "Invoice Type  / Rounded Value Selection"

        ' First selection dialog. After it returns, the code reads check states from
        ' SK_FrmCusparty: DataGridView1 rows 0 and 1 for the invoice source, DataGridView2 row 0
        ' for the layout and DataGridView3 row 0 for the rounding option, with column 0 as the
        ' check box.
        JK_LoadCusparty(sar_SelectFld1, 1, s_Item, s_Sno, s_Col, 1, pmsConnection, 0, "", "", scs_SelectFld1, 1, scs_Item, scs_sno, scs_Col, 2, pmsConnection, s1_SelectFld1, 1, s1_Item, s1_sno, s1_Col, 1, pmsConnection, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", s_RepTitle)
        ' When JK_Close is set the report is abandoned: the connection is closed and nothing is
        ' built or bound.
        If SK_FrmCusparty.JK_Close Then
            pmsConnection.Close()
            Exit Sub
        End If
        ' s_Type picks the branch below. A checked first layout row gives 1, one amount/commission
        ' column pair per company. Anything else gives 2, one pair per product group; that
        ' includes the case where nothing is checked.
        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = True Then
            s_Type = 1
        Else
            s_Type = 2
        End If

        If SK_FrmCusparty.DataGridView2.Rows(0).Cells(0).Value = 1 Then
            s_Type = "Comp"
        End If
        If SK_FrmCusparty.DataGridView2.Rows(1).Cells(0).Value = 1 Then
            s_Type = "Grp"
        End If
        ' i_Grp is 1 only when the first row of the third grid is checked, and it is read only in
        ' the commission step of each branch.
        If SK_FrmCusparty.DataGridView3.Rows(0).Cells(0).Value = 1 Then
            i_Grp = 1
        Else
            i_Grp = 0
        End If

        ' Counts the checked invoice-source rows. The count only decides whether the checked rows
        ' are used or the default of both sources applies.
        For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
            If SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(0).Value = True Then
                i_Flag = Val(i_Flag) + 1
            End If
        Next

        ' Maps the checked rows to i_Prog. Row 0 alone gives 1, and the queries read Sale. Row 1
        ' alone gives 2, and they read Transferout. Both rows, or none, give 3, and the two tables
        ' are combined with Union. For example, ticking only row 1 gives i_Flag 1, row 0 false and
        ' row 1 true, so i_Prog is 2.
        If i_Flag > 0 Then
            If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
                If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                    i_Prog = 3
                Else
                    i_Prog = 1
                End If
            Else
                If SK_FrmCusparty.DataGridView1.Rows(1).Cells(0).Value = True Then
                    If SK_FrmCusparty.DataGridView1.Rows(0).Cells(0).Value = True Then
                        i_Prog = 3
                    Else
                        i_Prog = 2
                    End If
                End If
            End If
        Else
            i_Prog = 3
        End If
        Dim sar_DrType As DataTable = New DataTable
        Dim sar_drCheck As DataRow()
        ' Lists only user tables (the fourth restriction is "TABLE") and looks for one named
        ' doctor. DataTable.Select compares strings case-insensitively by default, so a table
        ' named Doctor also matches.
        sar_DrType = pmsConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        sar_drCheck = sar_DrType.Select("table_name='doctor'", "")
        If sar_drCheck.Length > 0 Then
            bl_Col = True
        End If
        sar_DrType.Dispose()

        ' Second requirement: Sale must have a DOCTORNO column. Column names are upper-cased, so
        ' any casing matches. The whole Sale table is filled just to read its columns, and its
        ' rows stay in dt_Head, where their count gates the dialog step below. If either check
        ' fails, everything up to the final cleanup is skipped and the grid is left as it was.
        If bl_Col = True Then
            bl_Col = False
            sar_SelectFld1 = "Select * from Sale"
            da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_SelectFld1, pmsConnection)
            da_CenterRep.Fill(dt_Head)
            i_Row = dt_Head.Rows.Count
            For i_DtRow = 0 To dt_Head.Columns.Count - 1
                s_ColName = dt_Head.Columns.Item(i_DtRow).ColumnName.ToUpper
                If s_ColName = "DOCTORNO" Then
                    bl_Col = True
                    Exit For
                End If
            Next
        End If

        ' Doctor list for the second dialog, limited to doctors referenced by invoices of the
        ' chosen sources within the date range. For i_Prog 3 the Union also drops names found in
        ' both tables, and Order By uses the Doctor alias because it applies to the combined
        ' result.
        If bl_Col = True Then
            If i_Prog = 1 Then
                sar_SelectFld1 = "Select Distinct Doctor.Pname As Doctor From Sale INNER JOIN Doctor On Sale.Doctorno = Doctor.Sno Where Sale.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Doctor.Pname ASC"
            ElseIf i_Prog = 2 Then
                sar_SelectFld1 = "Select Distinct Doctor.Pname As Doctor From Transferout INNER JOIN Doctor On Transferout.Doctorno = Doctor.Sno Where Transferout.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Doctor.Pname ASC"
            ElseIf i_Prog = 3 Then
                sar_SelectFld1 = "Select Distinct Doctor.Pname As Doctor From Sale INNER JOIN Doctor On Sale.Doctorno = Doctor.Sno Where Sale.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Union Select Distinct Doctor.Pname As Doctor From Transferout INNER JOIN Doctor On Transferout.Doctorno = Doctor.Sno Where Transferout.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Doctor ASC"
            End If

            ' i_Cnt still holds the row count of the Sale table filled above, so this block runs
            ' only when Sale has at least one row.
            i_Cnt = dt_Head.Rows.Count
            If i_Cnt > 0 Then
                For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                    SK_FrmCusparty.DataGridView1.Rows.Add("Doctor")
                Next
                s_Head = "Doctor"
                i_HeadCnt += 1
            End If

            ' Party list for the same dialog, drawn from invoices in the range. Parties whose
            ' account type evaluates to 30 are left out of every variant.
            If i_Prog = 1 Then
                scs_SelectFld1 = "Select Distinct Party.Pname As Party From Sale INNER JOIN Party On Sale.Pcode = Party.Pcode Where Val(Party.accounttype) <> '30' And Sale.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Party.Pname ASC"
            ElseIf i_Prog = 2 Then
                scs_SelectFld1 = "Select Distinct Party.Pname As Party From Transferout INNER JOIN Party On Transferout.Pcode = Party.Pcode Where Val(Party.accounttype) <> '30' And Transferout.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Party.Pname ASC"
            ElseIf i_Prog = 3 Then
                scs_SelectFld1 = "Select Distinct Party.Pname As Party From Sale INNER JOIN Party On Sale.Pcode = Party.Pcode Where Val(Party.accounttype) <> '30' And Sale.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Union Select Distinct Party.Pname As Party From Transferout INNER JOIN Party On Transferout.Pcode = Party.Pcode Where Val(Party.accounttype) <> '30' And Transferout.invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# Order By Party ASC"
            End If
            ' Labels for the second dialog; the queries above are passed as its two list sources.
            s_Item = "SELECT TYPE"
            s_Sno = "2000"
            s_Col = "1"

            '------Second Report - Main------------
            scs_Item = "SELECT TYPE"
            scs_sno = "3000"
            scs_Col = "1"
            s_RepTitle = "Invoice Type Selection"
            ' Second selection dialog. Afterwards the code treats DataGridView1 as the doctor list
            ' and DataGridView2 as the party list, with column 0 as the check box and column 1 as
            ' the name.
            JK_LoadCusparty(sar_SelectFld1, 0, s_Item, s_Sno, s_Col, 1, pmsConnection, 0, "", "", scs_SelectFld1, 0, scs_Item, scs_sno, scs_Col, 1, pmsConnection, "", 0, "", "", "", 0, Nothing, "", 0, "", "", "", 0, Nothing, "", 0, 0, 0, 0, 0, 0, 0, "", s_RepTitle)
            ' Dismissing the second dialog abandons the report the same way as the first.
            If SK_FrmCusparty.JK_Close Then
                pmsConnection.Close()
                Exit Sub
            End If

            i_Cnt = dt_Head.Rows.Count
            If i_Cnt > 0 Then
                For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1

                Next
                i_HeadCnt += 1
            End If

            ' i_Flag is now 1 if at least one doctor is checked and 0 otherwise. The repeated test
            ' "i_Flag = 0 Or checked" therefore means an empty selection includes every listed
            ' doctor. With doctors A, B and C and only B ticked, only B is processed; with none
            ' ticked, all three are.
            i_Flag = 0
            For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                If SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(0).Value = True Then
                    i_Flag = Val(i_Flag) + 1
                    Exit For
                End If
            Next

            ' Collects the SNO of each included doctor as a quoted list such as '4','9', which is
            ' spliced directly into the IN clauses below. A name with no Doctor row adds nothing.
            ' A name matching several rows contributes only the first row's SNO.
            ar_CseqNo = ""
            For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.Rows.Count - 1
                If i_Flag = 0 Or SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(0).Value = True Then
                    s_DocSql = "Select * from Doctor where Pname = ?"
                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_DocSql, pmsConnection)
                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(1).Value))
                    dt_Head = New DataTable
                    da_CenterRep.Fill(dt_Head)
                    i_Row = dt_Head.Rows.Count
                    If i_Row > 0 Then
                        If ar_CseqNo = "" Then
                            ar_CseqNo = "'" & dt_Head.Rows(0)("SNO") & "'"
                        Else
                            ar_CseqNo = ar_CseqNo & ",'" & dt_Head.Rows(0)("SNO") & "'"
                        End If
                    End If
                End If
            Next

            ' Same rule for parties: when no party is ticked, every listed party is included.
            i_PFlag = 0
            For i_DtRow = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
                If SK_FrmCusparty.DataGridView2.Rows(i_DtRow).Cells(0).Value = True Then
                    i_PFlag = Val(i_PFlag) + 1
                    Exit For
                End If
            Next

            ' For each included party, the Pcode of the first matching row is queued in lst_TrDoc
            ' (i_RowIdx is still 0 here) and one placeholder is appended. Three parties therefore
            ' give s_TrDoc "?, ?, ?" and three list entries in the same order.
            For i_DtRow = 0 To SK_FrmCusparty.DataGridView2.RowCount - 1
                If i_PFlag = 0 Or SK_FrmCusparty.DataGridView2.Rows(i_DtRow).Cells(0).Value = True Then
                    s_PartySql = "Select * from Party where Pname= ?"
                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_PartySql, pmsConnection)
                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(SK_FrmCusparty.DataGridView2.Rows(i_DtRow).Cells(1).Value))
                    dt_Head = New DataTable
                    da_CenterRep.Fill(dt_Head)
                    i_Row = dt_Head.Rows.Count
                    If i_RowIdx < dt_Head.Rows.Count Then
                        lst_TrDoc.Add(dt_Head.Rows(i_RowIdx)("Pcode"))
                        If s_TrDoc = "" Then
                            s_TrDoc = "?"
                        Else
                            s_TrDoc = s_TrDoc & ", ?"
                        End If
                    End If
                End If
            Next

            ' The caption uses the Date arguments formatted dd/MM/yy. The queries themselves use
            ' the P_Dt1 and P_Dt2 strings.
            myform.lblGSTR.text = "Doctor Sales Commission From : " & Format(cddt1, "dd/MM/yy") & " To " & Format(cddt2, "dd/MM/yy")
            myform.text = "Doctor Wise Sales Commission(Group-Company)"

            ' Company layout. The discovery queries return every company that has a commission
            ' rule for the chosen doctors and parties within the range. s_col1 matches through a
            ' product-level rule, s_col2 through a company-level rule, s_col3 through a
            ' group-level rule via [Group], and s_col4 through a doctor default rule with Company
            ' 0, pno1 0 and null Gno. s_TrCol1 to s_TrCol3 and s_col5 are the Transferout
            ' equivalents. Each returns the company name as Company and its code as Compno.
            If s_Type = 1 Then
                s_col1 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Sale ,Saledetail,Product,Commissiondetail,Party,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Pno1 = Commissiondetail.Pno1 And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_col2 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Sale ,Saledetail,Product,Commissiondetail,Party,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Company = Commissiondetail.Company And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_col3 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Sale ,Saledetail,Product,Commissiondetail,[Group],Party,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Groupname = [Group].Groupname And [Group].Groupname = Commissiondetail.Gno And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

                s_TrCol1 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Transferout ,Transferoutdetail,Product,Commissiondetail,Party,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Pno1 = Commissiondetail.Pno1 And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_TrCol2 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Transferout ,Transferoutdetail,Product,Commissiondetail,Party,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Company = Commissiondetail.Company And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_TrCol3 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Transferout ,Transferoutdetail,Product,Commissiondetail,[Group],Party,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Groupname = [Group].Groupname And [Group].Groupname = Commissiondetail.Gno And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

                s_col4 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Sale ,Saledetail,Product,Commissiondetail,Party,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Sale.Doctorno = Commission.Doctor And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"
                s_col5 = "Select Distinct Party.Pname As Company , Party.Pcode As Compno From Transferout ,Transferoutdetail,Product,Commissiondetail,Party,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Doctorno = Commission.Doctor And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"

                ' Union removes companies found by more than one rule, and the result is sorted by
                ' name. Each subquery holds one s_TrDoc placeholder list, while ar_CseqNo is
                ' literal text. The query therefore has 4 lists for i_Prog 1 or 2 and 8 for i_Prog
                ' 3, which is the repeat count passed to AddDoctorCommListParameters next.
                If i_Prog = 1 Then
                    s_Rpt = s_col1 & " Union " & s_col2 & " Union " & s_col3 & " Union " & s_col4 & " Order By Company ASC"
                ElseIf i_Prog = 2 Then
                    s_Rpt = s_TrCol1 & " Union " & s_TrCol2 & " Union " & s_TrCol3 & " Union " & s_col5 & " Order By Company ASC"
                ElseIf i_Prog = 3 Then
                    s_Rpt = s_col1 & " Union " & s_col2 & " Union " & s_col3 & " Union " & s_TrCol1 & " Union " & s_TrCol2 & " Union " & s_TrCol3 & " Union " & s_col4 & " Union " & s_col5 & " Order By Company ASC"
                End If

                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_Rpt, pmsConnection)
                ' Binds lst_TrDoc once per placeholder list. For example, two parties with i_Prog
                ' 3 need 2 × 8 = 16 values.
                AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, If(i_Prog = 3, 8, 4))
                dt_Head = New DataTable
                da_CenterRep.Fill(dt_Head)
                i_Row = dt_Head.Rows.Count
                ' One array slot per discovered company. With no company rows the upper bound
                ' becomes -1 and the arrays are empty, so every column loop below runs zero times.
                ReDim y_sar_Item(i_Row - 1), d_DrAmt(i_Row - 1), o_GAmtArr(i_Row - 1), o_DrComm(i_Row - 1), o_GComm(i_Row - 1)
                ' dtMain is replaced with a fresh table. Because the parameter is ByVal, the
                ' caller's reference is not changed; the result reaches the user through
                ' myform.dg.DataSource.
                dtMain = Nothing
                dtMain = New DataTable

                ' Column layout: three fixed columns, then for column key k an amount column at 3
                ' + 2k and a commission column at 4 + 2k, then TOTAL AMT and TOTAL COMM. With two
                ' companies the pairs are 3/4 and 5/6, and the totals are 7/8.
                dtMain.Columns.Add(New DataColumn("DOCTOR / INV NO", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("INV DATE", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("GROSS", GetType(System.String)))
                ar_GrpCol = dtMain.Columns.Count

                JK_ShowProgressbar("Doctor Sales Commission", "Preparing...", myform, 0, 0, "")
                i_DtRow = 0
                ' ar_GrpCol is reused as the loop counter here. For each company this adds an
                ' amount column headed with the company name and a commission column named COMM
                ' plus the index, which keeps commission names distinct. It stores the code in
                ' y_sar_Item at the same index and queues the code in lst_gPno with a placeholder
                ' in s_gPno. One blank row is also appended to dtMain for each company.
                For ar_GrpCol = 0 To dt_Head.Rows.Count - 1
                    ' A True return from JK_ReSetProgressbar ends the method after closing the
                    ' connection. The same check is repeated inside each later loop.
                    If JK_ReSetProgressbar("Doctor Sales Commission ", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub

                    If Not IsDBNull(dt_Head.Rows(ar_GrpCol)("Company")) Then
                        dtMain.Columns.Add(New DataColumn(dt_Head.Rows(ar_GrpCol)("Company") & "(AMT)", GetType(System.String)))
                    End If
                    dtMain.Columns.Add(New DataColumn("COMM" & ar_GrpCol.ToString, GetType(System.String)))

                    ' A null Compno leaves its y_sar_Item slot empty, but i_DtRow still advances,
                    ' so slot k stays aligned with column pair k.
                    If Not IsDBNull(dt_Head.Rows(ar_GrpCol)("Compno")) Then
                        y_sar_Item(i_DtRow) = dt_Head.Rows(ar_GrpCol)("Compno")
                    End If
                    lst_gPno.Add(dt_Head.Rows(ar_GrpCol)("Compno"))
                    If s_gPno = "" Then
                        s_gPno = "?"
                    Else
                        s_gPno = s_gPno & ",?"
                    End If
                    i_DtRow = i_DtRow + 1

                    dr_Main = dtMain.NewRow
                    dtMain.Rows.Add(dr_Main)
                Next

                ' The totals follow all pairs, so their indexes are 3 + 2n and 4 + 2n for n
                ' columns.
                dtMain.Columns.Add(New DataColumn("TOTAL AMT", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("TOTAL COMM", GetType(System.String)))

                ' The grid is cleared and rebound to dtMain, then styled by column index. Columns
                ' 3 to 5 exist whenever at least one company pair was added: 3 fixed + 2 + 2
                ' totals = 7 columns.
                myform.dg.Rows.Clear()
                myform.dg.Columns.Clear()

                myform.dg.DataSource = dtMain
                myform.dg.Columns(0).Width = 250
                myform.dg.Columns(1).Width = 150
                myform.dg.Columns(2).Width = 80
                Dim y_cnt1 As Integer
                y_cnt1 = myform.dg.Columns.Count - 1
                For i_Loop = 3 To y_cnt1
                    myform.dg.Columns(0).Width = 250
                Next
                myform.dg.Columns(3).Width = 100
                myform.dg.Columns(4).Width = 100
                myform.dg.Columns(5).Width = 100

                myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns.Item(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns.Item(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                myform.dg.Columns.Item(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                ' Two blank rows go below the per-company blank rows, before the first doctor
                ' heading.
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                ' Main per-doctor pass, using the same inclusion rule as before: all listed
                ' doctors when none is ticked, otherwise only the ticked ones.
                For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                    If JK_ReSetProgressbar("Doctor Sales Commission ", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub

                    If i_Flag = 0 Or SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(0).Value = True Then

                        ' Per-doctor accumulators are reset, and the per-column doctor totals are
                        ' zeroed. The grand-total values (o_GAmtArr, o_GComm, d_GGross, o_GAmt,
                        ' o_GTotComm) are not reset, so they carry across doctors.
                        i_DocFlag = 5
                        i_Sno = 0
                        i_InvCnt = 0
                        s_TotComm = 0
                        o_DrTot = 0
                        d_DrGross = 0
                        s_RunComm = 0
                        d_RunAmt = 0
                        d_RunGross = 0

                        For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                            o_DrComm(i_DrCol) = 0
                            d_DrAmt(i_DrCol) = 0
                        Next
                        ' Resolves the doctor's SNo by name. i_DrSno is spliced as a quoted
                        ' literal into every per-doctor query that follows.
                        sar_DrStr = "Select * from Doctor Where Pname= ?"
                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_DrStr, pmsConnection)
                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(1).Value))
                        dt_Head = New DataTable
                        da_CenterRep.Fill(dt_Head)
                        If dt_Head.Rows.Count > 0 Then
                            If dt_Head.Rows(i_RowIdx)("SNo").ToString <> "" Then
                                i_DrSno = dt_Head.Rows(i_RowIdx)("SNo")
                            End If
                        End If

                        ' Invoice list for this doctor. s_col1 takes Sale invoices whose party is
                        ' in s_TrDoc and that have at least one product whose company is in
                        ' s_gPno. s_col2 does the same for Transferout. s_col3 adds Sale invoices
                        ' with party code 0 and product company 0, and it has no placeholders.
                        ' Each row gives the label Type-Invno plus number, type, date and gross.
                        s_col3 = "Select Distinct Sale.Type + '-' + Sale.Invno As Invoice, Sale.Invno As Invno ,Sale.Type As Type, Sale.Invdate As Invdate, Sale.Gross As Gross From Sale ,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Val(Sale.Doctorno) = '" & i_DrSno & "' And Sale.Pcode = (0) And Product.Company = (0) And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                        s_col1 = "Select Distinct Sale.Type + '-' + Sale.Invno As Invoice, Sale.Invno As Invno ,Sale.Type As Type, Sale.Invdate As Invdate, Sale.Gross As Gross From Sale ,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Val(Sale.Doctorno) = '" & i_DrSno & "' And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Product.Company) In (" & s_gPno & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                        s_col2 = "Select Distinct Transferout.Type + '-' + Transferout.Invno As Invoice, Transferout.Invno As Invno ,Transferout.Type As Type, Transferout.Invdate As Invdate, Transferout.Gross As Gross From Transferout ,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Val(Transferout.Doctorno) = '" & i_DrSno & "' And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Product.Company) In (" & s_gPno & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

                        ' i_Prog 1 uses Sale plus the zero-code Sale rows, 2 uses Transferout plus
                        ' those same Sale rows, and 3 uses Sale and Transferout. The result is
                        ' ordered by date, then type, then number.
                        If i_Prog = 1 Then
                            s_Rpt = s_col1 & " Union " & s_col3 & " Order By Invdate,Type,Invno ASC"
                        ElseIf i_Prog = 2 Then
                            s_Rpt = s_col2 & " Union " & s_col3 & " Order By Invdate,Type,Invno ASC"
                        ElseIf i_Prog = 3 Then
                            s_Rpt = s_col1 & " Union " & s_col2 & " Order By Invdate,Type,Invno ASC"
                        End If

                        ' Within each subquery the party list comes before the company list, so
                        ' the binding order is lst_TrDoc then lst_gPno, repeated for the second
                        ' subquery in i_Prog 3. With two parties and three companies that is 2 + 3
                        ' + 2 + 3 = 10 values; i_Prog 1 or 2 need 5.
                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_Rpt, pmsConnection)
                        AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, 1)
                        AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_gPno, 1)
                        If i_Prog = 3 Then
                            AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, 1)
                            AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_gPno, 1)
                        End If
                        dt_LastCol = New DataTable
                        da_CenterRep.Fill(dt_LastCol)
                        i_Cnt = dt_LastCol.Rows.Count
                        ' i_DocRow 5 means the doctor heading row has not been written yet. Only
                        ' whether it is positive matters, and it becomes 0 once the heading
                        ' exists. i_InvFlag plays the same role for each invoice row.
                        If i_Cnt > 0 Then
                            i_DocRow = 5
                            i_DocFlag = 0
                            For i_Inv = 0 To dt_LastCol.Rows.Count - 1
                                If JK_ReSetProgressbar("Doctor Sales Commission ", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub
                                ' Per-invoice totals are reset. i_Col returns to 3, the first
                                ' amount column.
                                s_Comp = 0
                                d_TAmt = 0
                                d_PAmt = 0
                                sar_ComPer = 0
                                d_Comm = 0
                                i_InvFlag = 5
                                ' The invoice number is converted to Integer and later spliced as
                                ' a quoted literal. The type is bound as a parameter.
                                i_Invno = dt_LastCol.Rows(i_Inv)("InvNo")
                                s_InvType = dt_LastCol.Rows(i_Inv)("Type")
                                i_Col = 3

                                ' For each company column, the query returns one row per product
                                ' of that company on this invoice. Qty is summed, and Amount is
                                ' the sum of rate × quantity − discount. Two lines of product 12
                                ' (qty 2, rate 50, discount 5 and qty 1, rate 50, discount 0) give
                                ' Qty 3 and Amount 95 + 50 = 145.
                                For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                                    d_PAmt = 0
                                    d_Comm = 0
                                    d_NAmt = 0
                                    sar_ComPer = 0
                                    d_Comm = 0
                                    If i_Prog = 1 Or i_Prog = 3 Then
                                        sar_ProdStr = "Select Saledetail.Pno1 As Pno,Sum(Saledetail.quantity)  As Qty, Sum(Saledetail.Rate * Saledetail.quantity - Saledetail.discount)  As Amount ,Product.Groupname As Gno , Product.Company As Company From Sale,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Sale.Invno = '" & i_Invno & "' And Sale.Type = ? And Val(Product.Company) = ? Group By Saledetail.Pno1,Product.Groupname , Product.Company"
                                    ElseIf i_Prog = 2 Then
                                        sar_ProdStr = "Select Transferoutdetail.Pno1 As Pno,Sum(Transferoutdetail.quantity)  As Qty, Sum(Transferoutdetail.Rate * Transferoutdetail.quantity - Transferoutdetail.discount) As Amount ,Product.Groupname As Gno , Product.Company As Company From Transferout,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invno = '" & i_Invno & "' And Transferout.Type = ? And Val(Product.Company) = ? Group By Transferoutdetail.Pno1,Product.Groupname , Product.Company"
                                    End If
                                        dt_Head = New DataTable
                                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_ProdStr, pmsConnection)
                                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_InvType, String.Empty))
                                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(y_sar_Item(i_DrCol)))
                                        da_CenterRep.Fill(dt_Head)
                                        i_Row = dt_Head.Rows.Count
                                        ' With both sources selected, Transferout is tried only
                                        ' when Sale returned nothing for this number, type and
                                        ' company. An invoice number present in both tables is
                                        ' therefore taken from Sale.
                                        If i_Prog = 3 And i_Row = 0 Then
                                            sar_TrStr = "Select Transferoutdetail.Pno1 As Pno,Sum(Transferoutdetail.quantity)  As Qty, Sum(Transferoutdetail.Rate * Transferoutdetail.quantity - Transferoutdetail.discount) As Amount ,Product.Groupname As Gno , Product.Company As Company From Transferout,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invno = '" & i_Invno & "' And Transferout.Type = ? And Val(Product.Company) = ? Group By Transferoutdetail.Pno1,Product.Groupname , Product.Company"
                                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_TrStr, pmsConnection)
                                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_InvType, String.Empty))
                                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(y_sar_Item(i_DrCol)))
                                        da_CenterRep.Fill(dt_Head)
                                        i_Row = dt_Head.Rows.Count
                                    End If

                                    ' The row count is held in the string s_Item and compared
                                    ' numerically.
                                    s_Item = dt_Head.Rows.Count
                                    If s_Item > 0 Then
                                        d_PAmt = 0
                                        d_Comm = 0
                                        d_NAmt = 0
                                        ' s_Comp1 holds the previous row's product number.
                                        ' Clearing it makes the first product of each column
                                        ' always trigger a rate lookup.
                                        s_Comp1 = ""
                                        For i_Prd = 0 To dt_Head.Rows.Count - 1
                                            i_Pno1 = dt_Head.Rows(i_Prd)("Pno")
                                            s_GrpName = dt_Head.Rows(i_Prd)("Gno")
                                            s_CompName = dt_Head.Rows(i_Prd)("Company")
                                            If dt_Head.Rows(i_Prd)("Amount").ToString <> "" Then
                                                d_SAmt = dt_Head.Rows(i_Prd)("Amount")
                                            Else
                                                d_SAmt = 0
                                            End If

                                            If dt_Head.Rows(i_Prd)("Qty").ToString <> "" Then
                                                d_PQty = dt_Head.Rows(i_Prd)("Qty").ToString
                                            Else
                                                d_PQty = 0
                                            End If

                                            ' The rate lookup runs only when the product differs
                                            ' from the previous row's. A repeated product reuses
                                            ' the percent and amount already found.
                                            sar_chk = dt_Head.Rows(i_Prd)("Pno")
                                            If Val(sar_chk) <> Val(s_Comp1) Then
                                                ' The invoice date is formatted month first for the
                                                ' # literal. A rule applies only if Fromdate ≤ date
                                                ' ≤ Todate.
                                                sar_Date = Format(dt_LastCol.Rows(i_Inv)("Invdate"), "MM/dd/yy")
                                                d_NAmt = 0
                                                sar_ComPer = 0
                                                sar_ComAmt = 0
                                                ' Rule precedence for this doctor: a product-level
                                                ' rule first, then a company-level rule, then a
                                                ' group-level rule. dt_CDeal is cleared before the
                                                ' first fill, and each later fill runs only when the
                                                ' earlier ones returned no rows. The values come
                                                ' from the first row found.
                                                sar_str = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Val(Commissiondetail.Pno1) = '" & i_Pno1 & "' And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_str, pmsConnection)
                                                dt_CDeal.Clear()
                                                da_CenterRep.Fill(dt_CDeal)
                                                i_Doccnt = dt_CDeal.Rows.Count
                                                If i_Doccnt = 0 Then
                                                    sar_str = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Val(Commissiondetail.Company) = ? And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_str, pmsConnection)
                                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_CompName, String.Empty))
                                                    da_CenterRep.Fill(dt_CDeal)
                                                    i_Doccnt = dt_CDeal.Rows.Count
                                                End If
                                                If i_Doccnt = 0 Then
                                                    sar_str = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Commissiondetail.gno = ? And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_str, pmsConnection)
                                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_GrpName, String.Empty))
                                                    da_CenterRep.Fill(dt_CDeal)
                                                    i_Doccnt = dt_CDeal.Rows.Count
                                                End If
                                                ' An empty percent or amount field counts as 0.
                                                If i_Doccnt > 0 Then
                                                    If dt_CDeal.Rows(i_RowIdx)("Comper").ToString <> "" Then
                                                        sar_ComPer = dt_CDeal.Rows(i_RowIdx)("Comper")
                                                    Else
                                                        sar_ComPer = 0
                                                    End If

                                                    If dt_CDeal.Rows(i_RowIdx)("ComAmt").ToString <> "" Then
                                                        sar_ComAmt = dt_CDeal.Rows(i_RowIdx)("ComAmt")
                                                    Else
                                                        sar_ComAmt = 0
                                                    End If
                                                End If
                                            End If

                                            ' When both values are still 0, the doctor's default
                                            ' rule (Company 0, pno1 0, null Gno) valid on the
                                            ' invoice date is tried. This fill appends to
                                            ' dt_CDeal, and the values are read from its first
                                            ' row.
                                            If Val(sar_ComPer) = 0 And Val(sar_ComAmt) = 0 Then
                                                sar_DefStr = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission INNER JOIN Commissiondetail On Commission.Sno = Commissiondetail.Sno Where Commission.Doctor = (" & Val(i_DrSno) & ") And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"
                                                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_DefStr, pmsConnection)
                                                da_CenterRep.Fill(dt_CDeal)
                                                i_Doccnt = dt_CDeal.Rows.Count
                                                If i_Doccnt > 0 Then
                                                    If dt_CDeal.Rows(i_RowIdx)("Comper").ToString <> "" Then
                                                        sar_ComPer = dt_CDeal.Rows(i_RowIdx)("Comper")
                                                    Else
                                                        sar_ComPer = 0
                                                    End If
                                                    If dt_CDeal.Rows(i_RowIdx)("ComAmt").ToString <> "" Then
                                                        sar_ComAmt = dt_CDeal.Rows(i_RowIdx)("ComAmt")
                                                    Else
                                                        sar_ComAmt = 0
                                                    End If
                                                End If
                                            End If

                                            ' Records this product so the next row can tell
                                            ' whether a new lookup is needed.
                                            s_Comp1 = dt_Head.Rows(i_Prd)("Pno").ToString

                                            ' Commission uses the percent when both the amount and
                                            ' the percent are positive; otherwise it is quantity ×
                                            ' fixed amount. So 145 at 10% gives 14.5, and qty 3 at
                                            ' a fixed 2 with 0% gives 6. Only products with a
                                            ' positive percent or amount add to d_PAmt, so the
                                            ' amount column shows commissionable sales only.
                                            If Val(sar_ComPer) > 0 Or Val(sar_ComAmt) > 0 Then
                                                i_TotQty = Val(i_TotQty) + Val(d_PQty)
                                                d_PAmt = Val(d_PAmt) + Val(d_SAmt)
                                                If Val(d_SAmt) > 0 And Val(sar_ComPer) > 0 Then
                                                    d_NAmt = Val(d_SAmt) * Val(sar_ComPer) / 100
                                                Else
                                                    d_NAmt = Val(d_PQty) * Val(sar_ComAmt)
                                                End If
                                                If i_Grp = 1 Then
                                                    d_NAmt = Val(d_NAmt)
                                                End If
                                                d_Comm = Val(d_Comm) + Val(d_NAmt)
                                            End If
                                        Next
                                    End If
                                    ' Nothing is written for a column whose commission is not
                                    ' positive. The first such column on an invoice adds the
                                    ' doctor heading (once per doctor) and then the invoice row,
                                    ' and later columns write into that same row through dr_Main.
                                    If Val(d_Comm) > 0 Then
                                        If Val(i_DocRow) > 0 Then
                                            dr_Main = dtMain.NewRow
                                            dtMain.Rows.Add(dr_Main)

                                            ' The heading shows the doctor name from the dialog.
                                            ' i_GRow counts doctors that received a heading and
                                            ' decides whether a grand total is printed.
                                            dr_Main(0) = SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(1).Value
                                            i_DocRow = 0
                                            i_GRow = i_GRow + 1
                                        End If
                                        If Val(i_InvFlag) > 0 Then
                                            dr_Main = dtMain.NewRow
                                            dtMain.Rows.Add(dr_Main)
                                            ' The invoice row shows the Type-Invno label, the date
                                            ' as dd/MM/yy and the gross to two decimals. The gross
                                            ' is added once per invoice to the running, doctor and
                                            ' grand totals.
                                            dr_Main(0) = dt_LastCol.Rows(i_Inv)("Invoice")
                                            dr_Main(1) = Format(dt_LastCol.Rows(i_Inv)("Invdate"), "dd/MM/yy")
                                            dr_Main(2) = Format(dt_LastCol.Rows(i_Inv)("Gross"), "########0.00")

                                            d_RunGross = Val(d_RunGross) + Val(dr_Main(2))
                                            d_DrGross = Val(d_DrGross) + Val(dr_Main(2))
                                            d_GGross = Val(d_GGross) + Val(dr_Main(2))
                                            i_InvFlag = 0
                                            i_InvCnt = i_InvCnt + 1
                                        End If

                                        ' Cells are written as two-decimal strings, and the
                                        ' accumulators add Val of the written string, so totals
                                        ' are sums of displayed figures. A commission of 14.456
                                        ' shows as 14.46 and adds 14.46. The format has no
                                        ' grouping separators, so Val reads the whole number.
                                        d_TAmt = Val(d_TAmt) + Val(d_PAmt)
                                        s_Comp = Val(s_Comp) + Val(d_Comm)
                                        dr_Main(i_Col) = Format(Val(d_PAmt), "########0.00")
                                        d_DrAmt(i_DrCol) = Val(d_DrAmt(i_DrCol)) + Val(dr_Main(i_Col))
                                        o_GAmtArr(i_DrCol) = Val(o_GAmtArr(i_DrCol)) + Val(dr_Main(i_Col))
                                        dr_Main(i_Col + 1) = Format(Val(d_Comm), "########0.00")
                                        o_DrComm(i_DrCol) = Val(o_DrComm(i_DrCol)) + Val(dr_Main(i_Col + 1))
                                        o_GComm(i_DrCol) = Val(o_GComm(i_DrCol)) + Val(dr_Main(i_Col + 1))
                                    End If

                                    ' i_Col moves two places for every column, even when nothing
                                    ' was written, which keeps key k at column 3 + 2k.
                                    i_Col = i_Col + 2
                                Next

                                ' After the loop, i_Col is 3 + 2n, the TOTAL AMT column (7 with
                                ' two companies). Amounts of 145 and 60 with commissions of 14.5
                                ' and 6 give 205.00 and 20.50, written into the last invoice row
                                ' created.
                                If Val(d_TAmt) > 0 Or Val(s_Comp) > 0 Then
                                    dr_Main(i_Col) = Format(Val(d_TAmt), "########0.00")
                                    o_GAmt = Val(o_GAmt) + Val(dr_Main(i_Col))
                                    d_RunAmt = Val(d_RunAmt) + Val(dr_Main(i_Col))
                                    o_DrTot = Val(o_DrTot) + Val(dr_Main(i_Col))
                                    dr_Main(i_Col + 1) = Format(Val(s_Comp), "########0.00")
                                    s_RunComm = Val(s_RunComm) + Val(dr_Main(i_Col + 1))
                                    s_TotComm = Val(s_TotComm) + Val(dr_Main(i_Col + 1))
                                    o_GTotComm = Val(o_GTotComm) + Val(dr_Main(i_Col + 1))
                                End If
                            Next
                        End If
                        ' A doctor TOTAL row is added only when more than one invoice was printed;
                        ' a single invoice row already shows the same figures.
                        If i_InvCnt > 1 Then
                            dr_Main = dtMain.NewRow
                            dtMain.Rows.Add(dr_Main)
                            dr_Main(0) = "TOTAL : "
                            dr_Main(2) = Format(Val(d_DrGross), "########0.00")
                            i_Col = 3
                        For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                            dr_Main(i_Col) = Format(Val(d_DrAmt(i_DrCol)), "########0.00")
                            dr_Main(i_Col + 1) = Format(Val(o_DrComm(i_DrCol)), "########0.00")
                            i_Col = i_Col + 2
                        Next
                            dr_Main(i_Col) = Format(Val(o_DrTot), "########0.00")
                            dr_Main(i_Col + 1) = Format(Val(s_TotComm), "########0.00")
                        End If
                    ' A blank separator row follows each doctor that printed at least one invoice.
                    If i_InvCnt > 0 Then
                        dr_Main = dtMain.NewRow
                        dtMain.Rows.Add(dr_Main)
                    End If
                    End If
                Next

                '----------Split Summary---------
            ElseIf s_Type = 2 Then

                ' Group layout. The discovery is the same as the company layout but returns
                ' Product.Groupname as Company and has no code column, so the group name serves as
                ' both column header and key. It matches through product-level, company-level and
                ' group-level rules and the doctor default rule.
                s_col1 = "Select Distinct Product.Groupname As Company  From Sale ,Saledetail,Product,Commissiondetail,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Pno1 = Commissiondetail.Pno1 And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_col2 = "Select Distinct Product.Groupname As Company  From Sale ,Saledetail,Product,Commissiondetail,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Company = Commissiondetail.Company And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_col3 = "Select Distinct Product.Groupname As Company  From Sale ,Saledetail,Product,Commissiondetail,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Product.Groupname = Commissiondetail.Gno And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

                s_TrCol1 = "Select Distinct Product.Groupname As Company  From Transferout ,Transferoutdetail,Product,Commissiondetail,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Pno1 = Commissiondetail.Pno1 And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_TrCol2 = "Select Distinct Product.Groupname As Company  From Transferout ,Transferoutdetail,Product,Commissiondetail,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Company = Commissiondetail.Company And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                s_TrCol3 = "Select Distinct Product.Groupname As Company  From Transferout ,Transferoutdetail,Product,Commissiondetail,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Product.Groupname = Commissiondetail.Gno And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"

                s_col4 = "Select Distinct Product.Groupname As Company From Sale ,Saledetail,Product,Commissiondetail,Party,Commission Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Sale.Doctorno = Commission.Doctor And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Sale.Doctorno)In (" & ar_CseqNo & ") And Val(Sale.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"
                s_col5 = "Select Distinct Product.Groupname As Company From Transferout ,Transferoutdetail,Product,Commissiondetail,Party,Commission Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Doctorno = Commission.Doctor And Product.Company = Party.Pcode And Commission.Sno = Commissiondetail.Sno And Val(Transferout.Doctorno)In (" & ar_CseqNo & ") And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Val(Commission.Doctor)In (" & ar_CseqNo & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"

                ' Same union and ordering as the company layout, with 4 or 8 s_TrDoc placeholder
                ' lists.
                If i_Prog = 1 Then
                    s_Rpt = s_col1 & " Union " & s_col2 & " Union " & s_col3 & " Union " & s_col4 & " Order By Company ASC"
                ElseIf i_Prog = 2 Then
                    s_Rpt = s_TrCol1 & " Union " & s_TrCol2 & " Union " & s_TrCol3 & " Union " & s_col5 & " Order By Company ASC"
                ElseIf i_Prog = 3 Then
                    s_Rpt = s_col1 & " Union " & s_col2 & " Union " & s_col3 & " Union " & s_TrCol1 & " Union " & s_TrCol2 & " Union " & s_TrCol3 & " Union " & s_col4 & " Union " & s_col5 & " Order By Company ASC"
                End If

                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_Rpt, pmsConnection)
                ' lst_TrDoc is bound once per placeholder list, as in the company layout.
                AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, If(i_Prog = 3, 8, 4))
                dt_Head = New DataTable
                da_CenterRep.Fill(dt_Head)
                i_Cnt = dt_Head.Rows.Count
                i_LastCol = i_Cnt - 1
                ' i_LastCol is the last group index. With no groups it is -1, and the arrays and
                ' column loops are empty.
                ReDim y_sar_Item(i_LastCol), d_DrAmt(i_LastCol), o_GAmtArr(i_LastCol), o_DrComm(i_LastCol), o_GComm(i_LastCol)

                dtMain = Nothing
                dtMain = New DataTable

                dtMain.Columns.Add(New DataColumn("DOCTOR / INV NO", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("INV DATE", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("GROSS", GetType(System.String)))

                i_DtRow = 0
                ' For each group, this adds the amount and COMM column pair, stores the group name
                ' in y_sar_Item and queues it in lst_gPno with a placeholder. i_RowIdx is 0 here,
                ' so the test holds whenever groups exist.
                For i_Grp2 = 0 To i_LastCol
                    dtMain.Columns.Add(New DataColumn(dt_Head.Rows(i_Grp2)("Company") & "(AMT)", GetType(System.String)))
                    dtMain.Columns.Add(New DataColumn("COMM" & i_Grp2.ToString, GetType(System.String)))
                    y_sar_Item(i_Grp2) = dt_Head.Rows(i_Grp2)("Company")
                    If i_RowIdx < dt_Head.Rows.Count Then
                        lst_gPno.Add(dt_Head.Rows(i_Grp2)("Company"))
                        If s_gPno = "" Then
                            s_gPno = "?"
                        Else
                            s_gPno = s_gPno & ",?"
                        End If
                    End If
                    myform.dg.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    myform.dg.Columns.Item(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                Next

                ' Totals columns come after the group pairs, at 3 + 2n and 4 + 2n.
                dtMain.Columns.Add(New DataColumn("TOTAL AMT", GetType(System.String)))
                dtMain.Columns.Add(New DataColumn("TOTAL COMM", GetType(System.String)))

                myform.dg.Rows.Clear()
                myform.dg.Columns.Clear()

                ' Rebinds and sizes columns up to index 6. One group already yields 7 columns, so
                ' these indexes exist whenever a group pair was added.
                myform.dg.DataSource = dtMain
                myform.dg.Columns(0).Width = 250
                myform.dg.Columns(1).Width = 150
                myform.dg.Columns(2).Width = 80
                myform.dg.Columns(3).Width = 100
                myform.dg.Columns(4).Width = 100
                myform.dg.Columns(5).Width = 100
                myform.dg.Columns(6).Width = 100

                myform.dg.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                myform.dg.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

                ' Two blank rows precede the first doctor heading, as in the company layout.
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)
                dr_Main = dtMain.NewRow
                dtMain.Rows.Add(dr_Main)

                '-----------Common---------
                For i_DtRow = 0 To SK_FrmCusparty.DataGridView1.RowCount - 1
                    If JK_ReSetProgressbar("Doctor Sales Commison ", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub
                    ' Per-doctor pass mirroring the company layout. The differences are the
                    ' group-keyed invoice filter and amounts computed from individual invoice
                    ' lines.
                    If i_Flag = 0 Or SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(0).Value = True Then
                        i_DocFlag = 5
                        i_InvCnt = 0
                        s_TotComm = 0
                        o_DrTot = 0
                        d_DrGross = 0
                        s_RunComm = 0
                        d_RunAmt = 0
                        d_RunGross = 0

                        For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                            o_DrComm(i_DrCol) = 0
                            d_DrAmt(i_DrCol) = 0
                        Next

                        ' Looks up the doctor's Sno by name for the spliced literals below.
                        s_DrItem = "select * from doctor where pname= ?"
                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_DrItem, pmsConnection)
                        da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(1).Value))
                        dt_Head = New DataTable
                        da_CenterRep.Fill(dt_Head)
                        If dt_Head.Rows(i_RowIdx)("Sno") <> "" Then
                            i_DrSno = dt_Head.Rows(i_RowIdx)("Sno")
                        End If

                        ' The zero-code Sale subquery here filters on Product.pno1 = 0 rather than
                        ' on the company. The s_col1 and s_col2 queries filter products by
                        ' Groupname against s_gPno.
                        s_col3 = "Select Distinct Sale.Type + '-' + Sale.Invno As Invoice, Sale.Invno As Invno ,Sale.Type As Type, Sale.Invdate As Invdate, Sale.Gross As Gross From Sale ,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Val(Sale.Doctorno) = '" & i_DrSno & "' And Sale.Pcode = (0) And Product.pno1 = (0) And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                        s_col1 = "Select Distinct Sale.Type + '-' + Sale.Invno As Invoice, Sale.Invno As Invno ,Sale.Type As Type, Sale.Invdate As Invdate, Sale.Gross As Gross From Sale ,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Val(Sale.Doctorno) = '" & i_DrSno & "' And Val(Sale.Pcode) In (" & s_TrDoc & ") And Product.Groupname In (" & s_gPno & ") And Sale.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                        s_col2 = "Select Distinct Transferout.Type + '-' + Transferout.Invno As Invoice, Transferout.Invno As Invno ,Transferout.Type As Type, Transferout.Invdate As Invdate, Transferout.Gross As Gross From Transferout ,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Val(Transferout.Doctorno) = '" & i_DrSno & "' And Val(Transferout.Pcode) In (" & s_TrDoc & ") And Product.Groupname In (" & s_gPno & ") And Transferout.Invdate Between #" & P_Dt1 & "# And #" & P_Dt2 & "#"
                        If i_Prog = 1 Then
                            s_Rpt = s_col1 & " Union " & s_col3 & " Order By Invdate,Type,Invno ASC"
                        ElseIf i_Prog = 2 Then
                            s_Rpt = s_col2 & " Union " & s_col3 & " Order By Invdate,Type,Invno ASC"
                        ElseIf i_Prog = 3 Then
                            s_Rpt = s_col1 & " Union " & s_col2 & " Order By Invdate,Type,Invno ASC"
                        End If

                        ' Binds the party list, then the group list, and repeats both for the
                        ' Transferout subquery when both sources are selected.
                        da_CenterRep.SelectCommand = New OleDb.OleDbCommand(s_Rpt, pmsConnection)
                        AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, 1)
                        AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_gPno, 1)
                        If i_Prog = 3 Then
                            AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_TrDoc, 1)
                            AddDoctorCommListParameters(da_CenterRep.SelectCommand, lst_gPno, 1)
                        End If
                        dt_LastCol = New DataTable
                        da_CenterRep.Fill(dt_LastCol)

                        ' Invoices are processed only when the doctor has any in range.
                        i_Cnt = dt_LastCol.Rows.Count
                        If i_Cnt > 0 Then
                            i_DocRow = 5
                            i_DocFlag = 0
                            ' i_RowIdx is set to 0, so the rule reads below take the first row of
                            ' dt_CDeal.
                            i_RowIdx = 0

                            For i_Loop = 0 To dt_LastCol.Rows.Count - 1
                                If JK_ReSetProgressbar("Doctor Sales Commison ", "Preparing...", 0, 0, "", -1) Then pmsConnection.Close() : Exit Sub
                                s_Comp = 0
                                d_TAmt = 0
                                d_PAmt = 0
                                sar_ComPer = 0
                                d_Comm = 0
                                s_Comp1 = ""
                                i_Invno = dt_LastCol.Rows(i_Loop)("InvNo")
                                s_InvType = dt_LastCol.Rows(i_Loop)("Type")
                                i_InvFlag = 5
                                i_Col = 3

                                ' For each group column, the query returns this invoice's detail
                                ' lines for products in that group, one row per line and not
                                ' summed.
                                For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                                    d_PAmt = 0
                                    sar_ComPer = 0
                                    d_Comm = 0
                                    d_NAmt = 0
                                    If i_Prog = 1 Or i_Prog = 3 Then
                                        sar_GrpStr = "Select Saledetail.Pno1 As Pno, Saledetail.Rate As Rate , Saledetail.quantity As Qty , Saledetail.Discount As Discount ,Product.groupname As Gno , Product.Company As Company From Sale,Saledetail,Product Where Sale.Invno = Saledetail.Invno And Saledetail.Pno1 = Product.Pno1 And Sale.Invno = '" & i_Invno & "' And Sale.Type = ? And Product.groupname = ?"
                                    ElseIf i_Prog = 2 Then
                                        sar_GrpStr = "Select Transferoutdetail.Pno1 As Pno, Transferoutdetail.Rate As Rate , Transferoutdetail.quantity As Qty , Transferoutdetail.Discount As Discount ,Product.groupname As Gno , Product.Company As Company From Transferout,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invno = '" & i_Invno & "' And Transferout.Type = ? And Product.groupname = ?"
                                    End If
                                    ' The first two parameters bind the invoice type and then the
                                    ' group name, matching the order of the two placeholders.
                                    dt_Head = New DataTable
                                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GrpStr, pmsConnection)
                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_InvType, String.Empty))
                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(y_sar_Item(i_DrCol)))
                                    da_CenterRep.Fill(dt_Head)
                                        i_Row = dt_Head.Rows.Count
                                        ' With both sources selected, Transferout is tried only
                                        ' when Sale had no lines for this invoice and group.
                                        If i_Prog = 3 And i_Row = 0 Then
                                            sar_GrpStr = "Select Transferoutdetail.Pno1 As Pno, Transferoutdetail.Rate As Rate , Transferoutdetail.quantity As Qty , Transferoutdetail.Discount As Discount ,Product.groupname As Gno , Product.Company As Company From Transferout,Transferoutdetail,Product Where Transferout.Invno = Transferoutdetail.Invno And Transferoutdetail.Pno1 = Product.Pno1 And Transferout.Invno = '" & i_Invno & "' And Transferout.Type = ? And Product.groupname = ?"
                                            da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GrpStr, pmsConnection)
                                            da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_InvType, String.Empty))
                                            da_CenterRep.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(y_sar_Item(i_DrCol)))
                                            da_CenterRep.Fill(dt_Head)
                                        End If

                                    ' The line count is held in the string s_Item and compared
                                    ' numerically.
                                    s_Item = dt_Head.Rows.Count
                                    If s_Item > 0 Then
                                        d_PAmt = 0
                                        d_Comm = 0
                                        d_NAmt = 0
                                        i_RowIdx = 0

                                        For i_Prd2 = 0 To dt_Head.Rows.Count - 1
                                            i_Pno1 = dt_Head.Rows(i_Prd2)("Pno")
                                            s_GrpName = dt_Head.Rows(i_Prd2)("Gno")
                                            s_CompName = dt_Head.Rows(i_Prd2)("Company")

                                            If dt_Head.Rows(i_Prd2)("Qty") <> "" Then
                                                d_PQty = dt_Head.Rows(i_Prd2)("Qty")
                                            Else
                                                d_PQty = 0
                                            End If

                                            If dt_Head.Rows(i_Prd2)("Rate") <> "" Then
                                                d_TRate = dt_Head.Rows(i_Prd2)("Rate")
                                            Else
                                                d_TRate = 0
                                            End If

                                            If dt_Head.Rows(i_Prd2)("Discount") <> "" Then
                                                d_Disc = dt_Head.Rows(i_Prd2)("Discount")
                                            Else
                                                d_Disc = 0
                                            End If

                                            ' Line amount is quantity × rate − discount. A line
                                            ' with qty 2, rate 50 and discount 5 gives 95.
                                            d_SAmt = Val(d_PQty) * Val(d_TRate) - Val(d_Disc)

                                            sar_chk = dt_Head.Rows(i_Prd2)("Pno")
                                            ' Because lines are not grouped, consecutive lines of
                                            ' the same product reuse the rate just found. s_Comp1
                                            ' is cleared per invoice, not per group column.
                                            If Val(sar_chk) <> Val(s_Comp1) Then
                                                sar_Date = Format(dt_LastCol.Rows(i_Loop)("Invdate"), "MM/dd/yy")

                                                d_NAmt = 0
                                                sar_ComPer = 0
                                                sar_ComAmt = 0

                                                ' Same precedence as the company layout: a product
                                                ' rule, then a company rule, then a group rule, all
                                                ' valid on the invoice date.
                                                sar_GStr = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Val(Commissiondetail.Pno1) = '" & i_Pno1 & "' And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GStr, pmsConnection)
                                                dt_CDeal.Clear()
                                                da_CenterRep.Fill(dt_CDeal)
                                                i_Doccnt = dt_CDeal.Rows.Count
                                                If i_Doccnt = 0 Then
                                                    sar_GStr = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Val(Commissiondetail.Company) = ? And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GStr, pmsConnection)
                                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_CompName, String.Empty))
                                                    da_CenterRep.Fill(dt_CDeal)
                                                    i_Doccnt = dt_CDeal.Rows.Count
                                                End If
                                                If i_Doccnt = 0 Then
                                                    sar_GStr = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission,Commissiondetail Where Commission.Sno = Commissiondetail.Sno And Val(Commission.Doctor) = '" & i_DrSno & "' And Commissiondetail.gno = ? And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "#"
                                                    da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GStr, pmsConnection)
                                                    da_CenterRep.SelectCommand.Parameters.AddWithValue("?", If(s_GrpName, String.Empty))
                                                    da_CenterRep.Fill(dt_CDeal)
                                                    i_Doccnt = dt_CDeal.Rows.Count
                                                End If
                                                If i_Doccnt > 0 Then
                                                    If dt_CDeal.Rows(i_RowIdx)("Comper") <> "" Then
                                                        sar_ComPer = dt_CDeal.Rows(i_RowIdx)("Comper")
                                                    Else
                                                        sar_ComPer = 0
                                                    End If

                                                    If dt_CDeal.Rows(i_RowIdx)("ComAmt") <> "" Then
                                                        sar_ComAmt = dt_CDeal.Rows(i_RowIdx)("ComAmt")
                                                    Else
                                                        sar_ComAmt = 0
                                                    End If
                                                End If
                                            End If

                                            ' Falls back to the doctor's default rule when neither
                                            ' a percent nor an amount was found.
                                            If Val(sar_ComPer) = 0 And Val(sar_ComAmt) = 0 Then
                                                sar_GStr = "Select Commissiondetail.Commissionper As Comper,Commissiondetail.CommissionAmt As ComAmt From Commission INNER JOIN Commissiondetail On Commission.Sno = Commissiondetail.Sno Where Commission.Doctor = (" & Val(i_DrSno) & ") And Commission.Fromdate <= #" & sar_Date & "# And Commission.Todate >= #" & sar_Date & "# And Commissiondetail.Company = (0) And Commissiondetail.pno1 = (0) And Commissiondetail.Gno is Null"
                                                da_CenterRep.SelectCommand = New OleDb.OleDbCommand(sar_GStr, pmsConnection)
                                                da_CenterRep.Fill(dt_CDeal)
                                                i_Doccnt = dt_CDeal.Rows.Count
                                            End If
                                            ' Re-reads the first row of dt_CDeal whenever it holds
                                            ' rows, including for lines that skipped the lookup.
                                            If i_Doccnt > 0 Then
                                                If dt_CDeal.Rows(i_RowIdx)("Comper") <> "" Then
                                                    sar_ComPer = dt_CDeal.Rows(i_RowIdx)("Comper")
                                                Else
                                                    sar_ComPer = 0
                                                End If

                                                If dt_CDeal.Rows(i_RowIdx)("ComAmt") <> "" Then
                                                    sar_ComAmt = dt_CDeal.Rows(i_RowIdx)("ComAmt")
                                                Else
                                                    sar_ComAmt = 0
                                                End If
                                            End If

                                            s_Comp1 = dt_Head.Rows(i_Prd2)("Pno")

                                            ' Same formula per line: the percent of the line
                                            ' amount, or otherwise quantity × fixed amount. d_PAmt
                                            ' adds up the commissionable line amounts in the
                                            ' group.
                                            If Val(sar_ComPer) > 0 Or Val(sar_ComAmt) > 0 Then
                                                i_TotQty = Val(i_TotQty) + Val(d_PQty)
                                                d_PAmt = Val(d_PAmt) + Val(d_SAmt)

                                                If Val(d_SAmt) > 0 And Val(sar_ComPer) > 0 Then
                                                    d_NAmt = Val(d_SAmt) * Val(sar_ComPer) / 100
                                                Else
                                                    d_NAmt = Val(d_PQty) * Val(sar_ComAmt)
                                                End If

                                                If i_Grp = 1 Then
                                                    d_NAmt = Val(d_NAmt)
                                                End If
                                                d_Comm = Val(d_Comm) + Val(d_NAmt)
                                            End If
                                        Next
                                    End If

                                    ' Row writing follows the company layout: the doctor heading
                                    ' and invoice row are written on the first positive column,
                                    ' and later columns fill the same row.
                                    If d_Comm > 0 Then
                                        If Val(i_DocRow) > 0 Then
                                            dr_Main = dtMain.NewRow
                                            dtMain.Rows.Add(dr_Main)
                                            dr_Main(0) = SK_FrmCusparty.DataGridView1.Rows(i_DtRow).Cells(1).Value
                                            i_DocRow = 0
                                            i_GRow = i_GRow + 1
                                        End If
                                        If Val(i_InvFlag) > 0 Then
                                            dr_Main = dtMain.NewRow
                                            dtMain.Rows.Add(dr_Main)
                                            dr_Main(0) = dt_LastCol.Rows(i_Loop)("Invoice")
                                            dr_Main(1) = Format(dt_LastCol.Rows(i_Loop)("Invdate"), "dd/MM/yy")
                                            dr_Main(2) = Format(dt_LastCol.Rows(i_Loop)("Gross"), "########0.00")

                                            d_RunGross = Val(d_RunGross) + Val(dr_Main(2))
                                            d_DrGross = Val(d_DrGross) + Val(dr_Main(2))
                                            d_GGross = Val(d_GGross) + Val(dr_Main(2))
                                            i_InvFlag = 0
                                            i_InvCnt = i_InvCnt + 1
                                        End If
                                        ' Invoice totals across group columns, accumulated from
                                        ' the displayed two-decimal strings.
                                        d_TAmt = Val(d_TAmt) + Val(d_PAmt)
                                        s_Comp = Val(s_Comp) + Val(d_Comm)
                                        dr_Main(i_Col) = Format(Val(d_PAmt), "########0.00")
                                        d_DrAmt(i_DrCol) = Val(d_DrAmt(i_DrCol)) + Val(dr_Main(i_Col))
                                        o_GAmtArr(i_DrCol) = Val(o_GAmtArr(i_DrCol)) + Val(dr_Main(i_Col))
                                        dr_Main(i_Col + 1) = Format(Val(d_Comm), "########0.00")
                                        o_DrComm(i_DrCol) = Val(o_DrComm(i_DrCol)) + Val(dr_Main(i_Col + 1))
                                        o_GComm(i_DrCol) = Val(o_GComm(i_DrCol)) + Val(dr_Main(i_Col + 1))
                                    End If

                                    i_Col = i_Col + 2
                                Next

                                ' Writes TOTAL AMT and TOTAL COMM at 3 + 2n on the invoice row and
                                ' adds them to the doctor, running and grand totals.
                                If Val(d_TAmt) > 0 Or Val(s_Comp) > 0 Then
                                    dr_Main(i_Col) = Format(Val(d_TAmt), "########0.00")
                                    d_RunAmt = Val(d_RunAmt) + Val(dr_Main(i_Col))
                                    o_DrTot = Val(o_DrTot) + Val(dr_Main(i_Col))
                                    o_GAmt = Val(o_GAmt) + Val(dr_Main(i_Col))
                                    dr_Main(i_Col + 1) = Format(Val(s_Comp), "########0.00")
                                    s_RunComm = Val(s_RunComm) + Val(dr_Main(i_Col + 1))
                                    s_TotComm = Val(s_TotComm) + Val(dr_Main(i_Col + 1))
                                    o_GTotComm = Val(o_GTotComm) + Val(dr_Main(i_Col + 1))
                                End If
                            Next
                        End If
                        ' A doctor TOTAL row appears only for doctors with more than one printed
                        ' invoice.
                        If i_InvCnt > 1 Then
                            dr_Main = dtMain.NewRow
                            dtMain.Rows.Add(dr_Main)
                            dr_Main(0) = "TOTAL : "
                            dr_Main(2) = Format(Val(d_DrGross), "########0.00")
                            i_Col = 3
                            For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                                dr_Main(i_Col) = Format(Val(d_DrAmt(i_DrCol)), "########0.00")
                                dr_Main(i_Col + 1) = Format(Val(o_DrComm(i_DrCol)), "########0.00")
                                i_Col = i_Col + 2
                            Next
                            dr_Main(i_Col) = Format(Val(o_DrTot), "########0.00")
                            dr_Main(i_Col + 1) = Format(Val(s_TotComm), "########0.00")
                        End If
                        ' A blank separator follows each doctor with printed invoices.
                        If i_InvCnt > 0 Then
                            dr_Main = dtMain.NewRow
                            dtMain.Rows.Add(dr_Main)
                        End If
                    End If
                Next
            End If

                ' A grand total is added after either layout, only when more than one doctor
                ' heading was written. Per-column values come from o_GAmtArr and o_GComm, which
                ' collect across all doctors. Doctors with total commissions of 20.50 and 9.00
                ' give 29.50 under TOTAL COMM.
                If i_GRow > 1 Then
                    dr_Main = dtMain.NewRow
                    dtMain.Rows.Add(dr_Main)
                    dr_Main(0) = "G TOTAL : "
                    dr_Main(2) = Format(Val(d_GGross), "########0.00")
                    i_Col = 3
                    For i_DrCol = LBound(y_sar_Item) To UBound(y_sar_Item)
                        dr_Main(i_Col) = Format(Val(o_GAmtArr(i_DrCol)), "########0.00")
                        dr_Main(i_Col + 1) = Format(Val(o_GComm(i_DrCol)), "########0.00")
                        i_Col = i_Col + 2
                    Next
                    dr_Main(i_Col) = Format(Val(o_GAmt), "########0.00")
                    dr_Main(i_Col + 1) = Format(Val(o_GTotComm), "########0.00")
                End If

            ' Applies legend entries by grid row index: "Y:5" paints the first cell of row 5
            ' yellow, and "B:7" sets Tahoma 8 bold on row 7's first cell.
            For i_Lg As Integer = 0 To arr_RptLegend.Count - 1
                If arr_RptLegend(i_Lg).ToString.Substring(0, 1) = "Y" Then
                    myform.dg.Rows(CInt(arr_RptLegend(i_Lg).ToString.Replace("Y:", ""))).Cells(0).Style.BackColor = Color.Yellow
                ElseIf arr_RptLegend(i_Lg).ToString.Substring(0, 1) = "B" Then
                    fontHead = New Font("Tahoma", 8, FontStyle.Bold)
                    myform.dg.Rows(CInt(arr_RptLegend(i_Lg).ToString.Replace("B:", ""))).Cells(0).Style.font = fontHead
                End If
            Next
        End If
        ' Reached after normal completion and also when the doctor table or DOCTORNO column checks
        ' fail. It closes the progress bar and the connection.
        JK_CloseProgressbar()
        pmsConnection.Close()
    End Sub

    ''' <summary>
    ''' OLE DB "?" placeholders are positional, so this helper appends each value of the list as a
    ''' string and repeats the whole list `times` times, in order.
    ''' </summary>
    Private Sub AddDoctorCommListParameters(ByVal cmd As OleDb.OleDbCommand, ByVal values As System.Collections.ArrayList, ByVal times As Integer)
        ' Values {101, 205} with times 2 are added as 101, 205, 101, 205, matching two consecutive
        ' placeholder lists.
        For i_Rep As Integer = 1 To times
            For Each o_Val As Object In values
                cmd.Parameters.AddWithValue("?", Convert.ToString(o_Val))
            Next
        Next
    End Sub

End Class
