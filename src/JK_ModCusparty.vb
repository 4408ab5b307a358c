''' <summary>
''' Runs a modal range-selection dialog with up to four checkbox grids, each filled from an OLE DB
''' query or from a comma list of items, and arranges them in a two-by-two or enlarged layout.
''' JK_LoadCusparty creates the form in the shared SK_FrmCusparty and fills each grid through
''' JK_PrepareCuspartyGrid. When any default flag is set, it restores saved text and check-box state
''' from the Cusparty table before ShowDialog and writes grid, text and check-box state back after
''' the dialog closes. The other routines work on that same form instance or on grids passed in: a
''' header check-all handler, a prefix search, a refill of one grid filtered by the checked rows of
''' another, and Enter/Up keys mapped to Tab and Shift+Tab. Most routines use On Error Resume Next,
''' so a failing step is skipped rather than stopping the dialog.
''' </summary>
Module JK_ModCusparty
    ''' <summary>
    ''' Shows the dialog and returns only after it closes. Grid N is used only when P_SelTypeN &gt;
    ''' 0. When P_SqlTypeN is 0, P_RSqlN is a query, optionally followed by "::" and a caption;
    ''' otherwise it is a comma list of literal items. Header, width and alignment lists describe
    ''' the data columns only. A connection left as Nothing makes a query grid use a freshly opened
    ''' one. The P_GetXDef flags choose what is restored and stored for the pair P_ReportName and
    ''' P_CuspartyNo. A non-blank TitleH replaces ReportTitle in the caption.
    ''' </summary>
    Public Function JK_LoadCusparty(ByVal P_RSql1 As String, ByVal P_SqlType1 As Long, ByVal P_Header1 As String, ByVal P_ColWidth1 As String, ByVal P_Align1 As String, ByVal P_SelType1 As Long, ByVal P_Cnn1 As OleDb.OleDbConnection, Optional ByVal P_AutoResize As Long = 0, Optional ByVal P_Txthead As String = "", Optional ByVal P_ChkBoxCap As String = "", Optional ByVal P_RSql2 As String = "", Optional ByVal P_SqlType2 As Long = 0, Optional ByVal P_Header2 As String = "", Optional ByVal P_ColWidth2 As String = "", Optional ByVal P_Align2 As String = "", Optional ByVal P_SelType2 As Long = 0, Optional ByVal P_Cnn2 As OleDb.OleDbConnection = Nothing, Optional ByVal P_RSql3 As String = "", Optional ByVal P_SqlType3 As Long = 0, Optional ByVal P_Header3 As String = "", Optional ByVal P_ColWidth3 As String = "", Optional ByVal P_Align3 As String = "", Optional ByVal P_SelType3 As Long = 0, Optional ByVal P_Cnn3 As OleDb.OleDbConnection = Nothing, Optional ByVal P_RSql4 As String = "", Optional ByVal P_SqlType4 As Long = 0, Optional ByVal P_Header4 As String = "", Optional ByVal P_ColWidth4 As String = "", Optional ByVal P_Align4 As String = "", Optional ByVal P_SelType4 As Long = 0, Optional ByVal P_Cnn4 As OleDb.OleDbConnection = Nothing, Optional ByVal P_ReportName As String = "", Optional ByVal P_CuspartyNo As Long = 0, Optional ByVal P_GetGrid1Def As Long = 0, Optional ByVal P_GetGrid2Def As Long = 0, Optional ByVal P_GetGrid3Def As Long = 0, Optional ByVal P_GetGrid4Def As Long = 0, Optional ByVal P_GetTextDef As Long = 0, Optional ByVal P_GetCheckDef As Long = 0, Optional ByVal TitleH As String = "", Optional ByVal ReportTitle As String = "Select The Range") As Long
        ' Every failing statement here is skipped and the next one runs. For example, selecting a
        ' cell in a grid with no rows fails silently and leaves the rest of the form set up.
        On Error Resume Next
        ' A new form is stored in the module-wide SK_FrmCusparty on each call, and every other
        ' routine here reaches the controls through that variable, so they act on the most
        ' recently loaded dialog.
        SK_FrmCusparty = New JK_FrmCusparty
        Dim grid1Cusp As Long
        Dim grid2Cusp As Long
        Dim grid3Cusp As Long
        Dim grid4Cusp As Long
        With SK_FrmCusparty
            .Label1.Text = ReportTitle
            grid1Cusp = 0
            grid2Cusp = 0
            grid3Cusp = 0
            grid4Cusp = 0
            .Label5Label5.Text = ""
            ' Everything starts hidden. JK_PrepareCuspartyGrid makes a grid visible only when it
            ' fills it, and the label, text box and check box appear only when a caption is passed
            ' for them.
            .DataGridView1.Visible = False
            .DataGridView2.Visible = False
            .DataGridView3.Visible = False
            .DataGridView4.Visible = False
            .Label2.Visible = False
            .Text1.Visible = False
            .Check1.Visible = False

            If TitleH <> "" Then .Label1.Text = TitleH

            '' == Resetting Grid Size And Location To Single Column Itself
            .DataGridView1.Size = New System.Drawing.Size(265, 193)
            ' Default two-by-two layout: columns at x 5 and 273, each 265 wide, leave a 3 pixel
            ' gap (5 + 265 = 270). The top row spans y 26 to 219, and the bottom row, 117 tall
            ' from y 222, ends at 339.
            .DataGridView1.Location = New System.Drawing.Point(5, 26)

            .DataGridView2.Size = New System.Drawing.Size(265, 193)
            .DataGridView2.Location = New System.Drawing.Point(273, 26)

            .DataGridView3.Size = New System.Drawing.Size(265, 117)
            .DataGridView3.Location = New System.Drawing.Point(5, 222)

            .DataGridView4.Size = New System.Drawing.Size(265, 117)
            .DataGridView4.Location = New System.Drawing.Point(273, 222)

            '''''''''''''''''''''''''''''''''''Grid 4 Prepare
            Dim gridsel As Object
            ' Grids are filled in the order 4, 3, 2, 1. gridsel counts how many were filled so the
            ' layout step below can tell when only one grid is in use.
            If Val(P_SelType4) > 0 Then
                Dim P_ArrId1, P_CombinedSql1
                ' For a query grid, the part before "::" goes into LblGrid4.Tag and the part
                ' after, if present, into LblGrid4.Text. For example, "Select ...::1=0" gives Tag
                ' "Select ..." and Text "1=0", the query-plus-"n=m" pair that
                ' JK_ResetGridFerSelection reads from a label.
                If P_SqlType4 = 0 Then
                    '' Trap Invalid Contents In Combined Sql 
                    P_ArrId1 = Split(P_RSql4, "::")
                    P_CombinedSql1 = P_ArrId1(0)
                    .LblGrid4.Tag = P_CombinedSql1
                    If UBound(P_ArrId1) >= 1 Then
                        .LblGrid4.Text = P_ArrId1(1)
                    End If
                Else
                    P_CombinedSql1 = P_RSql4
                End If

                ' The result is the row index of the item marked "|CURP|" in a list grid, or 0,
                ' and it picks the starting cell further down.
                grid4Cusp = JK_PrepareCuspartyGrid(.DataGridView4, CStr(P_CombinedSql1), P_SqlType4, P_Header4, P_ColWidth4, P_Align4, P_SelType4, P_Cnn4, 4)
                gridsel = Val(gridsel) + 1
            End If

            '''''''''''''''''''''''''''''''''''Grid 3 Prepare
            If Val(P_SelType3) > 0 Then
                Dim P_ArrId, P_CombinedSql
                If P_SqlType3 = 0 Then
                    '' Trap Invalid Contents In Combined Sql 
                    P_ArrId = Split(P_RSql3, "::")
                    P_CombinedSql = P_ArrId(0)
                    .LblGrid3.Tag = P_CombinedSql
                    If UBound(P_ArrId) >= 1 Then
                        .LblGrid3.Text = P_ArrId(1)
                    End If
                Else
                    P_CombinedSql = P_RSql3
                End If


                grid3Cusp = JK_PrepareCuspartyGrid(.DataGridView3, CStr(P_CombinedSql), P_SqlType3, P_Header3, P_ColWidth3, P_Align3, P_SelType3, P_Cnn3, 3)
                gridsel = Val(gridsel) + 1
            End If

            '''''''''''''''''''''''''''''''''''Grid 2 Prepare
            If Val(P_SelType2) > 0 Then
                Dim P_ArrId, P_CombinedSql
                If P_SqlType2 = 0 Then
                    '' Trap Invalid Contents In Combined Sql 
                    P_ArrId = Split(P_RSql2, "::")
                    P_CombinedSql = P_ArrId(0)
                    .LblGrid2.Tag = P_CombinedSql
                    If UBound(P_ArrId) >= 1 Then
                        .LblGrid2.Text = P_ArrId(1)
                    End If
                Else
                    P_CombinedSql = P_RSql2
                End If


                grid2Cusp = JK_PrepareCuspartyGrid(.DataGridView2, CStr(P_CombinedSql), P_SqlType2, P_Header2, P_ColWidth2, P_Align2, P_SelType2, P_Cnn2, 2)
                gridsel = Val(gridsel) + 1
            End If

            '''''''''''''''''''''''''''''''''''Grid 1 Prepare
            If Val(P_SelType1) > 0 Then
                Dim P_ArrId, P_CombinedSql
                If P_SqlType1 = 0 Then
                    '' Trap Invalid Contents In Combined Sql 
                    P_ArrId = Split(P_RSql1, "::")
                    P_CombinedSql = P_ArrId(0)
                    .LblGrid1.Tag = P_CombinedSql
                    If UBound(P_ArrId) >= 1 Then
                        .LblGrid1.Text = P_ArrId(1)
                    End If
                Else
                    P_CombinedSql = P_RSql1
                End If

                grid1Cusp = JK_PrepareCuspartyGrid(.DataGridView1, CStr(P_CombinedSql), P_SqlType1, P_Header1, P_ColWidth1, P_Align1, P_SelType1, P_Cnn1, 1)
                gridsel = Val(gridsel) + 1
            End If

            ' A single grid fills the whole two-by-two area: 533 = 265 + 3 + 265 wide and 313 =
            ' 193 + 3 + 117 tall. Only one SelType is positive here, so exactly one of the four
            ' blocks runs.
            If Val(gridsel) = 1 And P_AutoResize > 0 Then ''' Only One Grid
                If Val(P_SelType1) > 0 Then
                    .DataGridView1.Size = New System.Drawing.Size(533, 313)
                    .DataGridView1.Location = New System.Drawing.Point(5, 26)
                End If
                If Val(P_SelType2) > 0 Then
                    .DataGridView2.Size = New System.Drawing.Size(533, 313)
                    .DataGridView2.Location = New System.Drawing.Point(5, 26)
                End If
                If Val(P_SelType3) > 0 Then
                    .DataGridView3.Size = New System.Drawing.Size(533, 313)
                    .DataGridView3.Location = New System.Drawing.Point(5, 26)
                End If
                If Val(P_SelType4) > 0 Then
                    .DataGridView4.Size = New System.Drawing.Size(533, 313)
                    .DataGridView4.Location = New System.Drawing.Point(5, 26)
                End If
            Else
                ' For two or three grids, grids 1 and 2 become two full-height columns when grid 3
                ' is not shown, and grids 1 and 3 become two full-width rows when grid 2 is not
                ' shown.
                If Val(gridsel) <= 3 And P_AutoResize > 0 Then
                    If Val(P_SelType1) > 0 And Val(P_SelType2) > 0 And Val(P_SelType3) = 0 Then
                        .DataGridView1.Size = New System.Drawing.Size(265, 313)
                        .DataGridView1.Location = New System.Drawing.Point(5, 26)

                        .DataGridView2.Size = New System.Drawing.Size(265, 313)
                        .DataGridView2.Location = New System.Drawing.Point(273, 26)
                    End If

                    ' The two full-width rows keep the default heights, 193 and 117, and the
                    ' default y positions, 26 and 222.
                    If Val(P_SelType1) > 0 And Val(P_SelType3) > 0 And Val(P_SelType2) = 0 Then
                        .DataGridView1.Size = New System.Drawing.Size(533, 193)
                        .DataGridView1.Location = New System.Drawing.Point(5, 26)

                        .DataGridView3.Size = New System.Drawing.Size(533, 117)
                        .DataGridView3.Location = New System.Drawing.Point(5, 222)
                    End If
                End If
            End If



            ' When a list grid returned a row index above 0, the current cell is column 2 (the
            ' flag column) of that row, so the "|CURP|" item is where the user starts. For
            ' example, "A, |CURP|B" returns 1 and gives Item(2, 1). Otherwise the cell is column 1
            ' of row 0, which also covers a "|CURP|" item sitting in row 0.
            If Val(P_SelType4) > 0 Then

                If Val(grid4Cusp) > 0 Then
                    .DataGridView4.CurrentCell = .DataGridView4.Item(2, CInt(grid4Cusp))
                Else
                    .DataGridView4.CurrentCell = .DataGridView4.Item(1, 0)
                End If
            End If

            If Val(P_SelType3) > 0 Then

                If Val(grid3Cusp) > 0 Then
                    .DataGridView3.CurrentCell = .DataGridView3.Item(2, CInt(grid3Cusp))
                Else
                    .DataGridView3.CurrentCell = .DataGridView3.Item(1, 0)
                End If

            End If


            If Val(P_SelType2) > 0 Then

                If Val(grid2Cusp) > 0 Then
                    .DataGridView2.CurrentCell = .DataGridView2.Item(2, CInt(grid2Cusp))
                Else
                    .DataGridView2.CurrentCell = .DataGridView2.Item(1, 0)
                End If
            End If

            If Val(P_SelType1) > 0 Then

                If Val(grid1Cusp) > 0 Then
                    .DataGridView1.CurrentCell = .DataGridView1.Item(2, CInt(grid1Cusp))
                Else
                    .DataGridView1.CurrentCell = .DataGridView1.Item(1, 0)
                End If
            End If

            ' Trimming both ends means a caption made only of spaces counts as absent.
            If LTrim(RTrim(P_ChkBoxCap)) <> "" Then
                .Check1.Text = P_ChkBoxCap
                .Check1.Visible = True
            End If

            If LTrim(RTrim(P_Txthead)) <> "" Then
                .Label2.Text = P_Txthead
                .Label2.Visible = True
                .Text1.Visible = True
            End If

            '' Perform Defaults
            Dim P_GetDefTot
            ' P_GetDefTot is the sum of the six flags, so one positive flag (only P_GetTextDef = 1
            ' gives 1) triggers both the restore before showing and the save after closing.
            P_GetDefTot = P_GetGrid1Def + P_GetGrid2Def + P_GetGrid3Def + P_GetGrid4Def + P_GetTextDef + P_GetCheckDef

            If Val(P_GetDefTot) > 0 Then
                ' Restoring runs after the grids, text box and check box are set up, so saved text
                ' and check state replace the initial values.
                JK_GetCuspartyDefault(P_ReportName, P_CuspartyNo, P_GetGrid1Def, P_GetGrid2Def, P_GetGrid3Def, P_GetGrid4Def, P_GetTextDef, P_GetCheckDef, P_SelType1, P_SelType2, P_SelType3, P_SelType4)
            End If

            ' ShowDialog blocks until the form closes, so the save below reads the controls as the
            ' user left them, including their check marks.
            .ShowDialog()
            If Val(P_GetDefTot) > 0 Then
                ' The save stores the text box and check box whatever their flags are, but it
                ' stores grid contents only for grids whose flags are positive.
                JK_SaveCuspartyDefault(P_ReportName, P_CuspartyNo, P_GetGrid1Def, P_GetGrid2Def, P_GetGrid3Def, P_GetGrid4Def)
            End If

        End With
    End Function
    ''' <summary>
    ''' Reads only the first row saved for this report name and number. It fills Text1 and Check1
    ''' from that row only when their flags are positive.
    ''' </summary>
    Public Function JK_GetCuspartyDefault(ByVal P_ReportName As String, ByVal P_CuspartyNo As Long, ByVal P_GetGrid1Def As Long, ByVal P_GetGrid2Def As Long, ByVal P_GetGrid3Def As Long, ByVal P_GetGrid4Def As Long, ByVal P_GetTextDef As Long, ByVal P_GetCheckDef As Long, ByVal P_SelType1 As Long, ByVal P_SelType2 As Long, ByVal P_SelType3 As Long, ByVal P_SelType4 As Long) As Long
        On Error Resume Next
        With SK_FrmCusparty
            ' A separate connection is opened here and closed at the end, independent of the
            ' grids' connections.
            Dim P_Dt1 As New DataTable, P_Cnn1 As New OleDb.OleDbConnection
            pmsOpenConnection(P_Cnn1)
            Dim sql As String
            ' Quotes in the report name are doubled so it stays one SQL literal, as in 'O''Brien'.
            ' The number is inserted as it is.
            sql = "Select * From Cusparty Where ReportName = '" & Replace(P_ReportName, "'", "''") & "' And cuspartyno = (" & P_CuspartyNo & ")"
            P_Dt1 = KE_as_TableDataListInDataTable(sql, P_Cnn1)
            Dim P_RowCount1
            P_RowCount1 = P_Dt1.Rows.Count
            If P_RowCount1 > 0 Then
                Dim P_Grid1Defval, P_Grid2Defval, P_Grid3Defval, P_Grid4Defval
                If P_Dt1.Rows(0).Item("Grid1").ToString <> "" Then
                    P_Grid1Defval = P_Dt1.Rows(0).Item("Grid1").ToString
                Else
                    P_Grid1Defval = ""
                End If
                If P_Dt1.Rows(0).Item("Grid2").ToString <> "" Then
                    P_Grid2Defval = P_Dt1.Rows(0).Item("Grid2").ToString
                Else
                    P_Grid2Defval = ""
                End If
                If P_Dt1.Rows(0).Item("Grid3").ToString <> "" Then
                    P_Grid3Defval = P_Dt1.Rows(0).Item("Grid3").ToString
                Else
                    P_Grid3Defval = ""
                End If
                If P_Dt1.Rows(0).Item("Grid4").ToString <> "" Then
                    P_Grid4Defval = P_Dt1.Rows(0).Item("Grid4").ToString
                Else
                    P_Grid4Defval = ""
                End If

                If P_GetTextDef > 0 Then
                    ' An empty saved text leaves Text1 unchanged rather than clearing it.
                    If P_Dt1.Rows(0).Item("Textvalue").ToString <> "" Then
                        .Text1.Text = P_Dt1.Rows(0).Item("Textvalue")
                    End If
                End If
                If P_GetCheckDef > 0 Then
                    If P_Dt1.Rows(0).Item("Checkbox") = True Then
                        .Check1.Checked = True
                    Else
                        .Check1.Checked = False
                    End If
                End If

            End If
            P_Dt1.Dispose()
            P_Cnn1.Close()

        End With
    End Function
    ''' <summary>
    ''' Replaces the stored defaults for this report name and number by deleting the matching rows
    ''' and then inserting one new row. If the insert fails, the error is skipped and the pair is
    ''' left with no saved row.
    ''' </summary>
    Public Function JK_SaveCuspartyDefault(ByVal P_ReportName As String, ByVal P_CuspartyNo As Long, ByVal P_GetGrid1Def As Long, ByVal P_GetGrid2Def As Long, ByVal P_GetGrid3Def As Long, ByVal P_GetGrid4Def As Long) As Long
        On Error Resume Next
        Dim sql As String
        With SK_FrmCusparty
            ' Only P_Grid4Val is declared As String. The other three are Object but hold strings
            ' here.
            Dim P_Grid1Val, P_Grid2Val, P_Grid3Val, P_Grid4Val As String
            P_Grid1Val = ""
            P_Grid2Val = ""
            P_Grid3Val = ""
            P_Grid4Val = ""
            Dim P_Ck1 As Boolean
            P_Ck1 = False
            Dim P_Cnn1 As New OleDb.OleDbConnection
            pmsOpenConnection(P_Cnn1)
            KE_ExecuteNonQuery("Delete * From Cusparty Where ReportName = '" & Replace(P_ReportName, "'", "''") & "' And cuspartyno = (" & P_CuspartyNo & ")", P_Cnn1)
            If .Check1.Checked = True Then
                P_Ck1 = True
            Else
                P_Ck1 = False
            End If

            ' Each grid is encoded by JK_GetCuspartyGridStatus as comma-joined numbers from column
            ' 1. A grid whose flag is 0 is stored as an empty string.
            If P_GetGrid1Def > 0 Then
                P_Grid1Val = JK_GetCuspartyGridStatus(.DataGridView1)
            End If

            If P_GetGrid2Def > 0 Then
                P_Grid2Val = JK_GetCuspartyGridStatus(.DataGridView2)
            End If

            If P_GetGrid3Def > 0 Then
                P_Grid3Val = JK_GetCuspartyGridStatus(.DataGridView3)
            End If

            If P_GetGrid4Def > 0 Then
                P_Grid4Val = JK_GetCuspartyGridStatus(.DataGridView4)
            End If

            ' P_Ck1 is a Boolean joined into the text, so it appears as the word True or False.
            ' Text1 has its quotes doubled, and the grid strings are Val results joined by commas,
            ' so they contain no quotes.
            sql = "INSERT INTO Cusparty (cuspartyno,ReportName,Textvalue,Checkbox,Grid1,Grid2,Grid3,Grid4)" _
            & "VALUES(" & P_CuspartyNo & ",'" & Replace(P_ReportName, "'", "''") & "','" & Replace(.Text1.Text, "'", "''") & "'," & P_Ck1 _
            & ",'" & P_Grid1Val & "','" & P_Grid2Val & "','" & P_Grid3Val & "','" & P_Grid4Val & "' )"

            KE_ExecuteNonQuery(sql, P_Cnn1)
            P_Cnn1.Close()

        End With
    End Function

    ''' <summary>
    ''' Joins Val of column 1 from the first row to the last row with commas, so values 3 and 7 give "3,7".
    ''' Text that does not start with a number gives 0.
    ''' </summary>
    Public Function JK_GetCuspartyGridStatus(ByVal P_Tgt As DataGridView) As String
        On Error Resume Next
        Dim Jkk12 As String
        JK_GetCuspartyGridStatus = ""
        Jkk12 = ""
        Dim Jkk11 As Integer
        ' For an empty grid the upper bound is -1, so the loop is skipped and "" is returned.
        Jkk11 = P_Tgt.Rows.Count - 1
        For i As Integer = 0 To Jkk11
            ' Column 1 is the first column after the checkbox column at index 0, so check marks
            ' themselves are not recorded.
            Jkk12 = Val(P_Tgt.Rows(i).Cells(1).Value)
            If JK_GetCuspartyGridStatus = "" Then
                JK_GetCuspartyGridStatus = Jkk12
            Else
                JK_GetCuspartyGridStatus = JK_GetCuspartyGridStatus & "," & Jkk12
            End If
        Next
    End Function

    ''' <summary>
    ''' Runs when the header checkbox of a grid prepared with selection type 1 is clicked. The grid
    ''' is found through the form's ActiveControl, not from the event, so nothing changes unless a
    ''' grid has focus. Every checkbox cell in every row is set, and in grids built here that is
    ''' column 0 only.
    ''' </summary>
    Public Sub JK_checkcell_OnCheckBoxClicked(ByVal _Checked As Boolean)
        ' Handle the OnCheckBoxClick Event Here and this will fire whenever the Header CheckBox is Clicked
        If TypeOf SK_FrmCusparty.ActiveControl Is DataGridView Then
            Dim targetGrid As DataGridView = DirectCast(SK_FrmCusparty.ActiveControl, DataGridView)

            '' Check Or Uncheck All Checkbox Present In A Column's Cell.
            For Each r2 As DataGridViewRow In targetGrid.Rows
                For Each c2 As DataGridViewCell In r2.Cells
                    If TypeOf (c2) Is DataGridViewCheckBoxCell Then
                        c2.Value = _Checked
                    End If
                Next
            Next
            If targetGrid.CurrentCell.ColumnIndex = 0 Then
                targetGrid.CurrentCell = targetGrid.Item(1, targetGrid.CurrentCell.RowIndex)
            End If
            targetGrid.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Fills one grid and returns the row index of a "|CURP|" item, or 0 if there is none. In query
    ''' mode the columns are the checkbox followed by the query's read-only fields. In list mode
    ''' they are the checkbox, the item text and a flag. The grid's Tag keeps P_SelType, and the
    ''' form's grid number P_GridNo is shown when done.
    ''' </summary>
    Public Function JK_PrepareCuspartyGrid(ByVal P_Tgt As DataGridView, ByVal P_Sql As String, ByVal P_SqlType As Long, ByVal P_Header As String, ByVal P_ColWidth As String, ByVal P_Align As String, ByVal P_SelType As Long, ByVal P_Cnn As OleDb.OleDbConnection, ByVal P_GridNo As Long)
        On Error Resume Next


        With SK_FrmCusparty
            ' P_Cnn1 is opened on every call but used only when a query grid gets no connection
            ' from the caller, and it is closed at the end.
            Dim P_Cnn1 As New OleDb.OleDbConnection
            Dim Ki1, Ki3, Ki5
            pmsOpenConnection(P_Cnn1)
            Dim P_CUstPartyno As Long
            P_CUstPartyno = 0
            Dim P_Dt1 As New DataTable


            '''''''''''''''''' Removing The Columns 
            P_Tgt.Columns.Clear()
            ' With AutoGenerateColumns on, binding the DataTable creates one column per field.
            P_Tgt.AutoGenerateColumns = True

            '' Setting The Both The Grids Accessible Description
            P_Tgt.AccessibleDescription = 0

            ' AccessibleDescription was set to 0 above and becomes 1 only for selection type 2,
            ' stored as text in both cases.
            If P_SqlType = 0 Then
                If P_Cnn IsNot Nothing Then
                    P_Dt1 = KE_as_TableDataListInDataTable(P_Sql, P_Cnn)
                Else
                    P_Dt1 = KE_as_TableDataListInDataTable(P_Sql, P_Cnn1)
                End If
                ' A query with no rows leaves the grid unbound, so it ends with only the checkbox
                ' column. The later Item(1, 0) then fails and is skipped.
                If P_Dt1.Rows.Count > 0 Then
                    P_Tgt.DataSource = P_Dt1
                End If
                '' Setting Column Headers To Display In The Grid.
                P_Tgt.ColumnHeadersHeight = 22

                If P_SelType = 2 Then ''Multi-Selection Then Set The Grids Accessible Description To 1
                    P_Tgt.AccessibleDescription = 1
                End If

                '' Definition & Initialisation of The Checkbox Column To Be Added In The Grid.
                Dim cbColumn1 As New DataGridViewCheckBoxColumn()
                ' The header checkbox cell is always created but is attached to the column, with
                ' its click handler, only for selection type 1. Other types keep a plain header.
                Dim cbHeaderCell1 As New JK_Ref.DatagridViewCheckBoxHeaderCell()
                ''If A Singel Column Is Present In The Grid Then The Header Checkbox Column Should Appear
                If P_SelType = 1 Then
                    '' Add an OnCheckBoxClicked Event Handler
                    AddHandler cbHeaderCell1.OnCheckBoxClicked, New JK_Ref.CheckBoxClickedHandler(AddressOf JK_checkcell_OnCheckBoxClicked)
                End If

                '' Setting the HeaderCell as the Checkbox Header Cell
                With cbColumn1
                    .FalseValue = False
                    .TrueValue = True
                    .Frozen = True
                    .ReadOnly = False
                    If P_SelType = 1 Then
                        .HeaderCell = cbHeaderCell1
                    End If
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .FlatStyle = FlatStyle.Standard
                    ' Cells created from this template start as False on a beige background.
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .CellTemplate.Style.BackColor = Color.Beige
                    .CellTemplate.Value = False
                    .CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                '' Settting The Column As ReadOnly In The Datagridview.
                Dim i As Integer
                ' Bound columns are made read-only before the checkbox column is inserted, leaving
                ' the checkbox as the only column the user can edit.
                For i = 0 To P_Tgt.Columns.Count - 1
                    P_Tgt.Columns(i).ReadOnly = True
                Next
                'Insert The Checkbox Column In The Checkbox Column.
                P_Tgt.Columns.Insert(0, cbColumn1)
            Else
                ' List mode creates two text columns and then inserts the checkbox before them:
                ' column 0 is the checkbox, 1 the item text, 2 the flag (1 for "|SL|", else 0).
                P_Tgt.ColumnCount = 2

                If P_SelType = 2 Then ''Multi-Selection Then Set The Grids Accessible Description To 1
                    P_Tgt.AccessibleDescription = 1
                End If

                Dim cbColumn1 As New DataGridViewCheckBoxColumn()
                Dim cbHeaderCell1 As New JK_Ref.DatagridViewCheckBoxHeaderCell()
                ''If A Singel Column Is Present In The Grid Then The Header Checkbox Column Should Appear
                If P_SelType = 1 Then
                    '' Add an OnCheckBoxClicked Event Handler
                    AddHandler cbHeaderCell1.OnCheckBoxClicked, New JK_Ref.CheckBoxClickedHandler(AddressOf JK_checkcell_OnCheckBoxClicked)
                End If

                '' Setting the HeaderCell as the Checkbox Header Cell
                With cbColumn1
                    .FalseValue = False
                    .TrueValue = True
                    .Frozen = True
                    .ReadOnly = False
                    If P_SelType = 1 Then
                        .HeaderCell = cbHeaderCell1
                    End If
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .FlatStyle = FlatStyle.Standard
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .CellTemplate.Value = False
                    .CellTemplate.Style.BackColor = Color.Beige
                    .CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With
                P_Tgt.Columns(0).Name = "Column1"
                P_Tgt.Columns(0).HeaderText = ""
                P_Tgt.Columns(0).ReadOnly = True
                P_Tgt.Columns(1).Name = "Column2"
                P_Tgt.Columns(1).HeaderText = ""
                P_Tgt.Columns(1).ReadOnly = True

                P_Tgt.Columns.Insert(0, cbColumn1)

                Dim p_Id
                ' Example: "North, |SL|South, |CURP|East" gives rows North/0, South/1 pre-checked
                ' and East/0, and returns 2.
                p_Id = Split(P_Sql, ",")
                For i As Integer = LBound(p_Id) To UBound(p_Id)
                    ' Rows.Add returns the new row's index, and the cells of that row are then set
                    ' through it.
                    Ki1 = P_Tgt.Rows.Add()
                    Ki3 = LTrim(RTrim(p_Id(i)))
                    Ki5 = Len(Ki3)

                    Dim idno
                    idno = 0
                    If Left(Ki3, 4) = "|SL|" Then
                        ' The markers are matched case-sensitively and only at the start of the
                        ' trimmed item, and Right with Len minus the marker length drops exactly
                        ' the marker.
                        Ki3 = Right(Ki3, Ki5 - 4)
                        idno = 1
                    Else
                        If Left(Ki3, 6) = "|CURP|" Then
                            Ki3 = Right(Ki3, Ki5 - 6)
                            idno = 0
                            ' If several items carry "|CURP|", the last one's row index is
                            ' returned.
                            P_CUstPartyno = Ki1
                        End If
                    End If


                    If idno = 0 Then
                        P_Tgt.Rows(Ki1).Cells(2).Value = idno
                        P_Tgt.Rows(Ki1).Cells(1).Value = Ki3
                    Else
                        P_Tgt.Rows(Ki1).Cells(2).Value = idno
                        P_Tgt.Rows(Ki1).Cells(1).Value = Ki3
                        ' Only "|SL|" items start checked; apart from that, both branches write
                        ' the flag and text the same way.
                        P_Tgt.Rows(Ki1).Cells(0).Value = True
                    End If
                Next i
            End If

            Dim P_ArrCol, P_ArrWidth, P_ArrAlign
            P_ArrCol = Split(P_Header, ",")
            P_ArrWidth = Split(P_ColWidth, ",")
            P_ArrAlign = Split(P_Align, ",")

            ' A leading entry is added to each list for column 0, the checkbox column, so the
            ' caller's lists begin with the first data column. For example, "80,200" becomes
            ' "100,80,200".
            KbSetWidthInDataGrid(P_Tgt, "100," & P_ColWidth)
            JK_SetAlignmentInDataGrid(P_Tgt, "32 ," & P_Align)
            JK_SetHeaderColInDataGrid(P_Tgt, " ," & P_Header)
            P_Tgt.Tag = P_SelType
            ' Column 1 of row 0 is the first data cell; on an empty grid this fails and is
            ' skipped.
            P_Tgt.CurrentCell = P_Tgt.Item(1, 0)
            P_Tgt.Focus()

            If P_GridNo = 1 Then
                .DataGridView1.Visible = True
            End If

            If P_GridNo = 2 Then
                .DataGridView2.Visible = True
            End If

            If P_GridNo = 3 Then
                .DataGridView3.Visible = True
            End If

            If P_GridNo = 4 Then
                .DataGridView4.Visible = True
            End If

            ' The caller treats 0 as having no "|CURP|" row.
            JK_PrepareCuspartyGrid = Val(P_CUstPartyno)
            P_Cnn1.Close()
        End With
    End Function
    ''' <summary>
    ''' Looks down the current cell's column for the first row whose value starts with P_Tx, trimmed
    ''' and ignoring case, and selects that cell; "ab" matches "ABC Traders". The search stops at
    ''' the first match and does not move the current cell. An empty P_Tx only redraws the grid.
    ''' </summary>
    Public Function JK_ResetCuspartygridtext(ByVal P_Tgt As DataGridView, ByVal P_Tx As String) As Long
        On Error Resume Next
        If P_Tx <> "" Then
            P_Tgt.Refresh()
            Dim totrec
            totrec = P_Tgt.Rows.Count
            Dim ColCtrl
            ColCtrl = P_Tgt.CurrentCell.ColumnIndex
            Dim Ki1, Ki3, Ki5
            For Ki1 = 0 To totrec - 1
                Ki3 = Len(Trim(P_Tx))
                Ki5 = P_Tgt.Rows(Ki1).Cells.Item(ColCtrl).Value
                If UCase(Left(Ki5, Ki3)) = UCase(Trim(P_Tx)) Then
                    P_Tgt.Rows(Ki1).Cells.Item(ColCtrl).Selected = True
                    Exit For
                End If
            Next
        Else
            P_Tgt.Refresh()
            P_Tgt.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Refills P_TTgt from the query in P_LblCrt.Tag, keeping only rows whose field matches values
    ''' from P_STgt. The label text "a=b" names target column a+2 as the field and source column b+2
    ''' as the value column. With "1=0", the field is target column 3's name and the values come
    ''' from source column 2. Nothing happens unless a &gt; 0 and the Tag is not blank.
    ''' </summary>
    Public Function JK_ResetGridFerSelection(ByVal P_STgt As DataGridView, ByVal P_TTgt As DataGridView, ByVal P_LblCrt As Label) As Long
        On Error Resume Next

        Dim P_Dt1 As New DataTable
        Dim P_Cnn1 As New OleDb.OleDbConnection

        pmsOpenConnection(P_Cnn1)
        Dim T1, T2, T3, T4, T5
        T1 = P_LblCrt.Text
        T2 = Split(T1, "=")
        T3 = Val(T2(0))
        T4 = Val(T2(1))
        T5 = P_LblCrt.Tag
        Dim colcnt
        colcnt = P_TTgt.Columns.Count - 1
        Dim wherecondStr
        Dim wherecondValues As String = ""
        If Val(T3) > 0 And LTrim(RTrim(T5)) <> "" Then
            Dim TotColCnt, TotRowCnt, totrerun

            Dim colname

            Dim GridVal
            TotColCnt = Val(T4) + 2
            TotRowCnt = 0
            totrerun = Val(T3) + 2
            colname = P_TTgt.Columns(totrerun).Name
            If LTrim(RTrim(colname)) <> "" Then
                ' If any source row is checked, only checked rows supply values. If none is
                ' checked, TotRowCnt stays 0 and every row supplies one; the 5 is only a marker.
                For i As Integer = 0 To P_STgt.Rows.Count - 1
                    If P_STgt.Rows(i).Cells(0).Value = True Then
                        TotRowCnt = 5
                        Exit For
                    End If
                Next
                For i As Integer = 0 To P_STgt.Rows.Count - 1
                    If TotRowCnt = 0 Or P_STgt.Rows(i).Cells(0).Value = True Then
                        GridVal = P_STgt.Rows(i).Cells.Item(TotColCnt).Value
                        If wherecondValues = "" Then
                            wherecondValues = GridVal
                        Else
                            wherecondValues = wherecondValues & "#" & GridVal
                        End If
                        ' Builds "Field = (v1) OR Field = (v2)" along with "v1#v2" for the type
                        ' check. Source values 4 and 9 for field Code give "Code = (4) OR Code =
                        ' (9)" and "4#9".
                        If wherecondStr = "" Then
                            wherecondStr = "" & colname & " = (" & GridVal & ")"
                        Else
                            wherecondStr = wherecondStr & " OR " & colname & " = (" & GridVal & ")"

                        End If
                    End If
                Next
                ' The result gains quotes around each value when any value is not numeric.
                Dim wherecondChecked As String = AS_Check_PCTextDataType_220411(wherecondStr, wherecondValues)
                ' These arrays capture the target's layout before rebinding, with column names
                ' reused as headers. Index 0, the checkbox column, stays empty, and
                ' JK_GetStrFromArr skips a leading empty element, so each joined list starts at
                ' column 1 and matches the prefixed entry below.
                Dim ColHeaders(colcnt), ColWidth(colcnt), ColAlign(colcnt), ColNames(colcnt)

                For i As Integer = 1 To P_TTgt.Columns.Count - 1
                    ColHeaders(i) = P_TTgt.Columns(i).Name()
                    ColWidth(i) = P_TTgt.Columns(i).Width
                    ColAlign(i) = P_TTgt.Columns(i).DefaultCellStyle.Alignment
                Next
                Dim cbColumn As New DataGridViewCheckBoxColumn()
                With cbColumn
                    .HeaderText = " "
                    .Name = "Column1"
                    .FalseValue = False
                    .TrueValue = True
                    .Frozen = True
                    .ReadOnly = False
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .FlatStyle = FlatStyle.Standard
                    .CellTemplate = New DataGridViewCheckBoxCell()
                    .CellTemplate.Style.BackColor = Color.Beige
                    .CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End With

                ' The full query runs again, and the DataView row filter then trims it in memory;
                ' ToTable copies the rows that pass into a new table.
                P_Dt1 = KE_as_TableDataListInDataTable(T5, P_Cnn1)
                P_Dt1.DefaultView.RowFilter = wherecondChecked
                P_Dt1 = P_Dt1.DefaultView.ToTable()
                ' If the filter leaves no rows, the target grid keeps its previous contents and
                ' check marks.
                If P_Dt1.Rows.Count > 0 Then
                    ' The old checkbox column is removed before rebinding and a fresh one is
                    ' inserted afterwards, so all check marks start cleared.
                    P_TTgt.Columns.RemoveAt(0)
                    P_TTgt.DataSource = P_Dt1
                    P_TTgt.ColumnHeadersHeight = 22
                    For i As Integer = 0 To P_TTgt.Columns.Count - 1

                        P_TTgt.Columns(i).ReadOnly = True

                    Next
                    'Insert The Checkbox Column In The Checkbox Column.
                    P_TTgt.Columns.Insert(0, cbColumn)
                    KbSetWidthInDataGrid(P_TTgt, "100," & JK_GetStrFromArr(ColWidth))
                    JK_SetAlignmentInDataGrid(P_TTgt, "32 ," & JK_GetStrFromArr(ColAlign))
                    JK_SetHeaderColInDataGrid(P_TTgt, " ," & JK_GetStrFromArr(ColHeaders))
                End If
            End If
        End If
        P_Cnn1.Close()
    End Function

    ''' <summary>
    ''' Joins elements with " , ". Empty or Nothing elements before the first non-empty one are
    ''' skipped, because the result is still empty when they are reached. Later empty elements leave
    ''' empty entries.
    ''' </summary>
    Public Function JK_GetStrFromArr(ByVal arr As Object) As String
        JK_GetStrFromArr = ""
        For ki1 As Integer = 0 To UBound(arr)
            If JK_GetStrFromArr = "" Then
                JK_GetStrFromArr = arr(ki1)
            Else
                JK_GetStrFromArr = JK_GetStrFromArr & " , " & arr(ki1)
            End If
        Next ki1
    End Function
    ''' <summary>
    ''' Returns PCText unchanged when every "#"-separated value is numeric. Otherwise it wraps each
    ''' parenthesised value in single quotes so the filter compares text: "Code = (A1) OR Code =
    ''' (7)" with "A1#7" becomes "Code = ('A1') OR Code = ('7')". An empty value list splits into
    ''' one empty element, which IsNumeric rejects.
    ''' </summary>
    Private Function AS_Check_PCTextDataType_220411(ByVal PCText As String, ByVal vToCheck As String) As String

        Dim arrval() As String = Split(vToCheck, "#")
        Dim aschk As Integer
        Dim boi8 As Boolean = False
        For aschk = LBound(arrval) To UBound(arrval)
            If IsNumeric(arrval(aschk)) = False Then
                boi8 = True
                Exit For
            End If
        Next aschk
        If boi8 = True Then
            AS_Check_PCTextDataType_220411 = Replace(PCText, "(", "('", 1, -1)
            AS_Check_PCTextDataType_220411 = Replace(AS_Check_PCTextDataType_220411, ")", "')", 1, -1)
        Else
            AS_Check_PCTextDataType_220411 = PCText
        End If
    End Function
    ''' <summary>
    ''' Meant for a KeyPress handler: the Enter character's code, 13, equals Keys.Enter, and sending
    ''' Tab moves focus to the next control in tab order.
    ''' </summary>
    Public Function KeyF(ByVal K As System.Windows.Forms.KeyPressEventArgs) As Integer
        On Error Resume Next
        If Asc(K.KeyChar) = Keys.Enter Then
            SendKeys.Send(vbTab)
        End If
    End Function
    ''' <summary>
    ''' Meant for a KeyDown handler: Up arrow sends Shift+Tab ("+" is Shift in SendKeys), which
    ''' moves focus to the previous control.
    ''' </summary>
    Public Function Keyb(ByVal K As System.Windows.Forms.KeyEventArgs) As Integer
        On Error Resume Next
        If K.KeyCode = Keys.Up Then
            SendKeys.Send("+" & vbTab)
        End If
    End Function
End Module
