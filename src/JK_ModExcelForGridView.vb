' Exports the contents of a DataGridView to Excel, Word or an HTML file, and saves and restores
' per-report column order, widths and top-cell colours through an ADODB connection. Each export
' first checks row 0 for cells whose back colour is Color.Red. When any exist, only those columns
' are exported; otherwise only the visible columns are, or all columns when none is hidden. Excel
' and Word are driven through automation and left open and visible for the user, while the HTML
' routines write a table to a fixed file name and pass it to the shell to open.
' Sk_GetReportDefColPosOnDgv writes saved colours back into row 0, which in turn changes which
' columns the exports pick.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module JK_ModExcelForGridView
    ''' <summary>
    ''' Win32 ShellExecute in its ANSI form, used by K_OpenInExplorer to ask the shell to open a
    ''' file with its associated program.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' Copies the chosen grid columns into a new Excel workbook: a header row at StRow1 (default 2)
    ''' starting at sheet column StCol1 and the data below it, followed by borders, bold headers,
    ''' alignment and autofit, with cell A1 set to the text of a label named lblGSTR. StRow1 is
    ''' ByRef and is advanced while writing, so a variable passed for it comes back changed. When
    ''' myform is given it must expose lblGSTR; otherwise the label is looked up on the grid's own
    ''' form.
    ''' </summary>
    Public Sub JK_CopyToExcelOnDgv(ByRef target As DataGridView, Optional ByRef StRow1 As Object = 2, Optional ByRef StCol1 As Object = 1, Optional ByRef RTitle As Object = Nothing, Optional ByVal myform As Object = Nothing)

        Dim cntRow, sRow, CellArray, ktm, sel1Cell, sel2Cell, ejt As Object
        Dim ii, ij, ik As Integer
        Dim JkWAl As Integer = 0
        ' Every error jumps to SkError, which shows the message and resumes at the statement after
        ' the failing one, so the export carries on past a failed step instead of stopping.
        On Error GoTo SkError
        Dim SkxlApp, SkReng, jrect As Object
        ' This first Excel instance is started only to read its version and is quit at once; the
        ' workbook is built in a second instance created further down.
        SkxlApp = CreateObject("Excel.Application")
        Dim SkMaxRow As Object = 65535

        ' SkMaxRow is the number of grid rows written per block when the grid is larger than it:
        ' 1,000,000 for version 12 and later, 65535 for earlier versions.
        If SkxlApp.Version >= 12 Then
            SkMaxRow = 1000000
        Else
            SkMaxRow = 65535
        End If
        SkxlApp.Quit()

        cntRow = 0
        ' sRow and eCol are the last row and column indexes, and sCol 0 means every column scan
        ' starts at the first column.
        sRow = target.Rows.Count - 1
        Dim sCol, eCol As Object
        sCol = 0
        eCol = target.ColumnCount - 1
        Dim SkCnt As Object
        Dim SkSubCol As Object
        ' SkRowTop starts as the last row index and later becomes the last row of the block being
        ' written.
        Dim SkRowTop As Integer = target.RowCount - 1
        Dim SkColCnt As Integer = target.ColumnCount - 1
        Dim isCol As Boolean
        ' A red back colour on a row-0 cell marks its column for export, and one marked column is
        ' enough to switch the method to marked columns only. The grid needs at least one row,
        ' since row 0 is read here.
        For ii = 0 To target.ColumnCount - 1
            If target(ii, 0).Style.BackColor.Equals(Color.Red) Then
                isCol = True
                Exit For
            End If
        Next

        If isCol = True Then

            ktm = 0
            For ii = sCol To eCol
                ' Tag 50 flags a marked column for the selection tests below. Every other column
                ' gets Tag 0, so a flag left over from an earlier call is cleared.
                If target(ii, 0).Style.BackColor.Equals(Color.Red) And ii <= target.ColumnCount - 1 Then
                    ktm = ktm + 1
                    target.Columns(ii).Tag = 50
                Else
                    target.Columns(ii).Tag = 0
                End If
            Next
            ' In marked mode SkColCnt becomes the number of marked columns, and JkWAl stays 0.
            SkColCnt = Val(ktm)

        Else

            SkSubCol = 0
            ' Without marks, hidden columns are counted so that SkColCnt drops to the last index
            ' among the visible ones. With 5 columns and 1 hidden, SkColCnt goes from 4 to 3,
            ' which gives four header slots in aCellArray(0, 3).
            For ii = sCol To eCol
                If target.Columns(ii).Visible = False Then
                    SkSubCol = SkSubCol + 1
                End If
            Next
            JkWAl = Val(SkSubCol)

        End If

        ' JkWAl is non-zero only in the unmarked case, so only that case is reduced here.
        SkColCnt = SkColCnt - JkWAl


        Dim SkOBook As Object

        ' SkOBook holds an Excel.Application rather than a workbook. The added workbook becomes
        ' the active one, and its first sheet receives all the data.
        SkOBook = CreateObject("Excel.Application")
        SkOBook.Workbooks.Add()
        SkReng = SkOBook.ActiveWorkbook.Sheets(1)

        Dim aCellArray(0, SkColCnt) As Object, aacnt As Object, Skj As Integer
        aacnt = 0

        ' Header texts are packed left to right in Columns index order, with no gaps for skipped
        ' columns, so sheet column StCol1 + k receives the k-th selected column.
        For Skj = sCol To eCol
            If (Not isCol Or target.Columns(Skj).Tag = 50) And target.Columns(Skj).Visible Then
                aCellArray(0, aacnt) = target.Columns(Skj).HeaderText
                aacnt = aacnt + 1
            End If
        Next

        ' The whole header row is assigned in one Range call from a 1 x (SkColCnt + 1) array,
        ' instead of one automation call per cell.
        SkReng.Range(SkReng.cells(StRow1, StCol1), SkReng.cells(StRow1, SkColCnt + StCol1)).Value = VB6.CopyArray(aCellArray)
        ' CellArray keeps the header row number for the border and bold pass at the end, because
        ' StRow1 moves on from here.
        CellArray = StRow1
        ' Grids with more rows than SkMaxRow are written in blocks of SkMaxRow rows per column;
        ' smaller grids take the single-pass branch further down.
        If SkRowTop > SkMaxRow Then
            Dim Skr As Object
            Skr = SkRowTop
            StRow1 = StRow1 + 1
            SkRowTop = SkMaxRow
            sel1Cell = 1 : sel2Cell = SkMaxRow
            cntRow = 1 : sRow = SkRowTop : SkCnt = 0
            ' Trace with SkMaxRow 65535 and 100000 grid rows: Skr is 99999, and the first pass
            ' writes grid rows 1 to 65535. SkRowTop + 65535 then exceeds 99999, so the second pass
            ' covers rows 65536 to 99999, and the loop ends because SkRowTop equals Skr. Each
            ' later block starts SkMaxRow sheet rows below the previous one.
            Do Until Val(SkRowTop) > Val(Skr)

                ' The column offset restarts at StCol1 for every block, because each block covers
                ' all selected columns for a new run of rows.
                SkCnt = 0
                For ii = sCol To eCol
                    SkSubCol = 0

                    If (Not isCol Or target.Columns(ii).Tag = 50) And target.Columns(ii).Visible Then
                        ' Each selected column becomes a one-column 2-D array, the rows x columns
                        ' shape Range.Value accepts. Its row count is SkRowTop - cntRow + 1.
                        ReDim aCellArray(SkRowTop - cntRow, 0)

                        Dim jj, jjc As Object
                        jj = 0
                        jjc = 0
                        For ik = cntRow To sRow
                            aCellArray(jjc, jj) = target(ii, ik).Value
                            ' A value containing a hyphen marks the column for text format, so
                            ' that Excel keeps such entries as typed instead of reinterpreting
                            ' them, for example as dates or negative numbers.
                            If InStr(Convert.ToString(target(ii, ik).Value).ToUpper, "-") > 0 Then
                                SkSubCol = 5
                            End If
                            jjc = jjc + 1
                        Next
                        ' Alignment values 0 to 32 cover NotSet, the three Top alignments,
                        ' MiddleLeft and MiddleCenter, so columns with any of these alignments are
                        ' written as text too.
                        If target.Columns(ii).DefaultCellStyle.Alignment >= 0 And target.Columns(ii).DefaultCellStyle.Alignment <= 32 Then
                            SkSubCol = 5
                        End If
                        If Val(SkSubCol) > 0 Then
                            ' The text format is set before the values are written, because Excel
                            ' converts values as they are assigned.
                            SkReng.Range(SkReng.cells(StRow1, StCol1 + SkCnt), SkReng.cells(StRow1 + SkRowTop - cntRow, StCol1 + SkCnt)).NumberFormat = "@"
                        End If

                        ' The block's values go into sheet rows StRow1 to StRow1 + SkRowTop -
                        ' cntRow of sheet column StCol1 + SkCnt in a single assignment.
                        SkReng.Range(SkReng.cells(StRow1, StCol1 + SkCnt), SkReng.cells(StRow1 + SkRowTop - cntRow, StCol1 + SkCnt)).Value = VB6.CopyArray(aCellArray)

                        SkCnt = SkCnt + 1
                    End If
                Next

                ' The loop leaves after the block that reached the last row index. Otherwise the
                ' next block either runs to the end (Skr) or spans another SkMaxRow rows.
                If SkRowTop = Skr Then Exit Do
                If SkRowTop + SkMaxRow > Skr Then
                    SkRowTop = Skr
                    StRow1 = StRow1 + SkMaxRow
                    cntRow = cntRow + SkMaxRow
                    sRow = SkRowTop
                Else
                    SkRowTop = SkRowTop + SkMaxRow
                    StRow1 = StRow1 + SkMaxRow
                    cntRow = cntRow + SkMaxRow
                    sRow = SkRowTop
                End If

            Loop
        Else
            ' In the single pass, data starts on the row under the header and covers grid rows 0
            ' to Rows.Count - 1. With StRow1 2 and 10 rows, the header sits on sheet row 2 and the
            ' data on rows 3 to 12.
            StRow1 = StRow1 + 1

            SkCnt = 0
            For ii = sCol To eCol
                SkSubCol = 0

                If (Not isCol Or target.Columns(ii).Tag = 50) And target.Columns(ii).Visible Then
                    ' This is the same per-column array, text-format test and bulk write as in the
                    ' block loop, here with cntRow 0 and sRow as the last row index.
                    ReDim aCellArray(SkRowTop - cntRow, 0)
                    Dim jj, jjc As Object
                    jj = 0
                    jjc = 0
                    For ik = cntRow To sRow
                        aCellArray(jjc, jj) = target(ii, ik).Value
                        If InStr(Convert.ToString(target(ii, ik).Value).ToUpper, "-") > 0 Then
                            SkSubCol = 5
                        End If
                        jjc = jjc + 1
                    Next
                    If target.Columns(ii).DefaultCellStyle.Alignment >= 0 And target.Columns(ii).DefaultCellStyle.Alignment <= 32 Then
                        SkSubCol = 5
                    End If
                    If Val(SkSubCol) > 0 Then
                        SkReng.Range(SkReng.cells(StRow1, StCol1 + SkCnt), SkReng.cells(StRow1 + SkRowTop - cntRow, StCol1 + SkCnt)).NumberFormat = "@"
                    End If

                    SkReng.Range(SkReng.cells(StRow1, StCol1 + SkCnt), SkReng.cells(StRow1 + SkRowTop - cntRow, StCol1 + SkCnt)).Value = VB6.CopyArray(aCellArray)

                    SkCnt = SkCnt + 1
                End If
            Next

        End If
        ' The finishing pass runs over SkColCnt + 1 sheet columns counted from 1. The header cell
        ' on row CellArray gets a thin border and a bold font, and the whole sheet column takes
        ' the horizontal alignment of grid column ij - 1.
        For ij = 1 To SkColCnt + 1
            With SkReng.cells(CellArray, ij)
                .BorderAround(1)
                .Font.Bold = True
            End With
            Dim S_btmrow
            ' rows.Count of the sheet is its full row count, so the alignment covers the entire
            ' column, the header included.
            S_btmrow = SkReng.rows.Count

            ' Left, centre and right alignments of the grid column map to HorizontalAlignment
            ' codes 2, 3 and 4. NotSet matches none of the three and leaves Excel's default
            ' alignment.
            If target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft Then
                SkReng.Range(SkReng.cells(1, ij), SkReng.cells(S_btmrow, ij)).HorizontalAlignment = 2
            End If
            If target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopCenter Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter Then
                SkReng.Range(SkReng.cells(1, ij), SkReng.cells(S_btmrow, ij)).HorizontalAlignment = 3
            End If
            If target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight Or target.Columns.Item(ij - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomRight Then
                SkReng.Range(SkReng.cells(1, ij), SkReng.cells(S_btmrow, ij)).HorizontalAlignment = 4
            End If
        Next
        ' AutoFit runs after all values are in place, so each width follows the longest entry in
        ' its column.
        SkOBook.cells.EntireColumn.AutoFit()
        ' Cell A1 of the active sheet receives the lblGSTR text, above the default header row 2.
        ' When the grid's form has exactly one control, the label is searched two container levels
        ' below it, in the first child of that control; otherwise it is searched directly among
        ' the form's controls.
        If Not IsNothing(myform) Then
            SkOBook.cells(1, 1) = myform.lblGSTR.Text
        Else
            If target.FindForm.Controls.Count = 1 Then
                SkOBook.cells(1, 1) = target.FindForm.Controls(0).Controls(0).Controls("lblGSTR").Text
            Else
                SkOBook.cells(1, 1) = target.FindForm.Controls("lblGSTR").Text
            End If
        End If
        SkOBook.cells(1, 1).Font.Bold = True

        ' Excel is shown only after everything is written, and the references are then released
        ' while the application stays open for the user.
        SkOBook.Visible = True
        SkReng = Nothing : jrect = Nothing : SkOBook = Nothing
        Exit Sub
SkError:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Entry point for the Word export. Marked (red row-0) columns go to CopyToWordSelectedOnDgv;
    ''' otherwise any hidden column sends the visible columns to CopyToWord_widthOnDgv; and only a
    ''' grid with every column visible and none marked is exported here in full. On Error Resume
    ''' Next passes over any failing statement silently.
    ''' </summary>
    Public Sub ExportToWordOnDgv(ByRef target As DataGridView)
        On Error Resume Next
        Dim s2r, s2c As Object
        Dim jj, jcnt As Integer
        Dim JkWAl As Integer = 0
        Dim sRowLast As Integer = target.Rows.Count - 1
        Dim sRow1 As Integer = 0
        Dim sColLast As Integer = target.ColumnCount - 1
        Dim isCol As Boolean
        For jcnt = 0 To target.ColumnCount - 1
            If target(jcnt, 0).Style.BackColor.Equals(Color.Red) Then
                isCol = True
                Exit For
            End If
        Next

        If isCol = True Then

            Call CopyToWordSelectedOnDgv(target, s2r, s2c)

        Else
            ' The same isCol flag is reused to record whether any column is hidden.
            For jj = 0 To target.ColumnCount - 1
                If target.Columns(jj).Visible = False Then
                    isCol = True
                    Exit For
                End If
            Next
            If isCol = True Then
                Call CopyToWord_widthOnDgv(target, s2r, s2c)
            Else

                Dim rng As Word.Range
                ' Word is started through CreateObject and held in the interop type, so the Word
                ' interop assembly must be referenced by the project.
                Dim wApp As Word.Application = CreateObject("Word.Application")
                Dim wDoc As Word.Document
                Dim L_RowTD, L_Col As Object
                Dim sRow, sRow01, eRow, scol, eCol As Object
                'Row
                sRow = 0
                sRow01 = 0
                eRow = target.RowCount
                L_RowTD = eRow - sRow01
                'Column
                scol = 0
                eCol = target.ColumnCount
                L_Col = eCol - scol
                'Add New
                wDoc = wApp.Documents.Add
                wApp.Visible = True
                wApp.WindowState = Word.WdWindowState.wdWindowStateMaximize

                Dim sc
                sc = 0
                ' The table gets RowCount + 2 rows and one column per grid column, with row 1 for
                ' headers and rows 2 onward for data. The border lines that follow remove every
                ' border kind, leaving a table without gridlines.
                wDoc.Tables.Add(wDoc.Range(0, 0), L_RowTD + 2, L_Col)

                'Loop through the grid and store the values in the cells of the word document

                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderBottom).LineStyle = Word.WdLineStyle.wdLineStyleNone
                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderHorizontal).LineStyle = Word.WdLineStyle.wdLineStyleNone
                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderLeft).LineStyle = Word.WdLineStyle.wdLineStyleNone
                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderRight).LineStyle = Word.WdLineStyle.wdLineStyleNone
                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderTop).LineStyle = Word.WdLineStyle.wdLineStyleNone
                wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderVertical).LineStyle = Word.WdLineStyle.wdLineStyleNone
                Dim I, j, j1, j2 As Object
                I = -1 : j = -1 : j1 = 0 : j2 = 0
                j = -1 : j1 = 0
                ' Header cells are filled one at a time through Cell(1, c).Range, so each cell
                ' costs its own automation call.
                For sc = 0 To L_Col - 1
                    j = j + 1
                    j1 = scol + j
                    rng = wDoc.Tables.Item(1).Cell(1, j + 1).Range
                    rng.Text = target.Columns.Item(j1).HeaderText
                Next


                I = 0 : j = -1 : j1 = 0 : j2 = 0
                Dim sr

                For sr = 0 To L_RowTD
                    j = -1
                    j2 = sRow01 + I
                    I = I + 1
                    j1 = 0
                    For sc = 0 To L_Col - 1

                        j = j + 1
                        j1 = scol + j
                        wDoc.Tables.Item(1).Cell(I + 1, j + 1).Range.Text = target(CInt(j1), CInt(j2 + sRow)).Value
                    Next
                Next

                ' Only the .NET references are dropped; Word and the new document stay open and
                ' visible.
                wDoc = Nothing
                wApp = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes only the columns whose row-0 cell is red to a new Word table, in Columns index order,
    ''' under a header row of their header texts.
    ''' </summary>
    Public Sub CopyToWordSelectedOnDgv(ByRef target As DataGridView, Optional ByRef StRow1 As Object = 1, Optional ByRef StCol1 As Object = 1)
        On Error Resume Next
        Dim wApp As Word.Application = CreateObject("Word.Application")
        Dim wDoc As Word.Document
        Dim L_RowTD, LRow, firstCol, LCol As Object
        Dim sRow, sRow01, eRow, sCol, eCol As Object

        'Row
        sRow = 0
        sRow01 = 0
        eRow = target.RowCount
        L_RowTD = eRow - sRow01
        ' L_RowTD is the full RowCount, and LRow 1 trims the row loop below to exactly RowCount
        ' passes.
        LRow = 1
        firstCol = 0

        Dim ii
        Dim kii As Short = -1
        Dim mCol() As Object
        Dim isCol01 As Boolean

        ' mCol collects the Columns indexes of the marked columns and grows by one element per
        ' match through ReDim Preserve; kii is its last index.
        For ii = 0 To target.ColumnCount - 1
            If target.Item(ii, 0).Style.BackColor.Equals(Color.Red) Then
                kii = kii + 1
                ReDim Preserve mCol(kii)
                mCol(kii) = ii
                isCol01 = True
            End If
        Next

        ' With no marked column mCol is never allocated, so the method must stop here before
        ' mCol(0) is read.
        If isCol01 = False Then Exit Sub


        'Column
        sCol = mCol(0)
        eCol = mCol(UBound(mCol))
        ' LCol is the number of marked columns, which can be fewer than eCol - sCol + 1 when
        ' unmarked columns lie between them. Only the indexes stored in mCol are used.
        LCol = UBound(mCol) - LBound(mCol) + 1
        'Add New
        wDoc = wApp.Documents.Add
        wApp.Visible = True
        wApp.WindowState = Word.WdWindowState.wdWindowStateMaximize

        Dim sc
        sc = 0
        ' The table has RowCount + 1 rows: the header plus grid rows 0 to RowCount-1, filled by
        ' the loop below. For 10 grid rows that is a header and 10 data rows.
        wDoc.Tables.Add(wDoc.Range(0, 0), L_RowTD + 1 + firstCol, LCol)

        'Loop through the grid and store the values in the cells of the word document
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderBottom).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderHorizontal).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderLeft).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderRight).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderTop).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderVertical).LineStyle = Word.WdLineStyle.wdLineStyleNone

        Dim I, j, j1, j2 As Object
        I = -1 : j = -1 : j1 = 0 : j2 = 0

        j = -1 : j1 = 0
        ' Header cell sc + 1 takes the header of the sc-th marked column, so marked columns appear
        ' side by side without gaps.
        For sc = 0 To LCol - 1
            j = j + 1
            j1 = mCol(sc)
            wDoc.Tables.Item(1).Cell(1, j + 1).Range.Text = target.Columns(CInt(j1)).HeaderText
        Next


        I = 0 : j = -1 : j1 = 0 : j2 = 0
        Dim sr

        ' sr runs from 0 to RowCount - 1, one pass per grid row, and table row I + 1 takes grid
        ' row I - 1, so grid row 0 goes to table row 2.
        For sr = 0 To L_RowTD - LRow
            j = -1
            j2 = sRow01 + I
            I = I + 1
            j1 = 0
            For sc = 0 To LCol - 1

                j = j + 1
                j1 = mCol(sc)
                wDoc.Tables.Item(1).Cell(I + 1, j + 1).Range.Text = target(CInt(j1), CInt(j2 + sRow)).Value

            Next
        Next
        wDoc = Nothing
        wApp = Nothing


    End Sub
    ''' <summary>
    ''' Word export of the visible columns only. It is built like CopyToWordSelectedOnDgv, with
    ''' visibility as the selection test instead of the red mark, and its table has a header row
    ''' plus one row per grid row.
    ''' </summary>
    Public Sub CopyToWord_widthOnDgv(ByRef target As DataGridView, Optional ByRef StRow1 As Object = 1, Optional ByRef StCol1 As Object = 1)
        On Error Resume Next

        Dim wApp As Word.Application = CreateObject("Word.Application")
        Dim wDoc As Word.Document
        Dim L_RowTD, LRow, firstCol, LCol As Object
        Dim sRow, sRow01, eRow, sCol, eCol As Object

        'Row
        sRow = 0
        sRow01 = 0
        eRow = target.RowCount
        L_RowTD = eRow - sRow01
        LRow = 1
        firstCol = 0

        Dim ii
        Dim kii As Short = -1
        Dim mCol() As Object
        Dim isCol01 As Boolean

        ' Visible columns are listed by Columns index rather than by DisplayIndex, so a reordered
        ' grid exports in its underlying column order.
        For ii = 0 To target.ColumnCount - 1
            If target.Columns.Item(ii).Visible = True Then
                kii = kii + 1
                ReDim Preserve mCol(kii)
                mCol(kii) = ii
                isCol01 = True
            End If
        Next

        ' The method stops when every column is hidden, since mCol would then be empty.
        If isCol01 = False Then Exit Sub


        'Column
        sCol = mCol(0)
        eCol = mCol(UBound(mCol))
        LCol = UBound(mCol) - LBound(mCol) + 1
        'Add New
        wDoc = wApp.Documents.Add
        wApp.Visible = True
        wApp.WindowState = Word.WdWindowState.wdWindowStateMaximize

        Dim sc
        sc = 0
        wDoc.Tables.Add(wDoc.Range(0, 0), L_RowTD + 1 + firstCol, LCol)

        'Loop through the grid and store the values in the cells of the word document
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderBottom).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderHorizontal).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderLeft).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderRight).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderTop).LineStyle = Word.WdLineStyle.wdLineStyleNone
        wDoc.Tables(1).Borders(Word.WdBorderType.wdBorderVertical).LineStyle = Word.WdLineStyle.wdLineStyleNone

        Dim I, j, j1, j2 As Object
        I = -1 : j = -1 : j1 = 0 : j2 = 0

        j = -1 : j1 = 0
        For sc = 0 To LCol - 1
            j = j + 1
            j1 = mCol(sc)
            wDoc.Tables.Item(1).Cell(1, j + 1).Range.Text = target.Columns(CInt(j1)).HeaderText
        Next


        I = 0 : j = -1 : j1 = 0 : j2 = 0
        Dim sr

        ' Grid row r, for r from 0 to RowCount - 1, is written to table row r + 2.
        For sr = 0 To L_RowTD - LRow
            j = -1
            j2 = sRow01 + I
            I = I + 1
            j1 = 0
            For sc = 0 To LCol - 1

                j = j + 1
                j1 = mCol(sc)
                wDoc.Tables.Item(1).Cell(I + 1, j + 1).Range.Text = target(CInt(j1), CInt(j2 + sRow)).Value

            Next
        Next
        wDoc = Nothing
        wApp = Nothing

    End Sub
    ''' <summary>
    ''' Entry point for the HTML export, with the same three-way choice as the Word export: marked
    ''' columns go to CopyToHTMLSelectedOnDgv, visible columns go to CopyToHTML_WIDTHOnDgv when any
    ''' column is hidden, and otherwise every column is written here.
    ''' </summary>
    Public Sub ExportToHTMLKOnDgv(ByVal target As DataGridView)
        On Error Resume Next
        Dim s2r, s2c As Object

        'Printing To HTML

        Dim ic, id As Integer
        Dim isCol As Boolean
        ' As in the other exports, row 0 must exist for this test.
        For ic = 0 To target.ColumnCount - 1
            If target(ic, 0).Style.BackColor.Equals(Color.Red) Then
                isCol = True
                Exit For
            End If
        Next

        If isCol = True Then

            Call CopyToHTMLSelectedOnDgv(target, s2r, s2c)

        Else
            For id = 0 To target.ColumnCount - 1
                If target.Columns(id).Visible = False Then
                    isCol = True
                    Exit For
                End If
            Next
            If isCol = True Then
                Call CopyToHTML_WIDTHOnDgv(target, s2r, s2c)
            Else

                Dim sRow1, sRow01, sRow, eRow, SkRowCnt, scol, eCol, SkColCnt As Object
                'Row
                sRow1 = 0
                sRow01 = 0
                sRow = 0
                ' RowCount includes the grid's new-row placeholder when one is shown, which then
                ' comes out as an empty table row.
                eRow = target.RowCount
                SkRowCnt = eRow - sRow
                'Column
                scol = 0
                eCol = target.ColumnCount
                SkColCnt = eCol - scol



                Dim tArr() As Object
                Dim sr, sc As Integer
                Dim j, jj, j1, j2 As Object
                ' tArr(0) is the header row, tArr(1) to tArr(RowCount) hold grid rows 0 to
                ' RowCount-1, and indexes up to RowCount are printed. With RowCount 5, grid rows 0
                ' to 4 go to tArr(1) to tArr(5).
                ReDim tArr(SkRowCnt + 1)
                j = -1 : jj = -1 : j1 = 0 : j2 = 0
                jj = -1 : j1 = 0
                ' tArr(0) opens the table and holds the bold header cells; each later element is
                ' one complete <tr> row.
                tArr(0) = "<TABLE Align=center CELLSPACING=0 BORDER=0 CELLPADDING=3 style=" & ControlChars.Quote & "FONT-SIZE: smaller" & ControlChars.Quote & "><tr>"
                For sc = 0 To SkColCnt - 1
                    jj = jj + 1
                    j1 = scol + jj
                    tArr(0) = tArr(0) & "<td><b>" & target.Columns.Item(j1).HeaderText & "</b></td>"
                Next

                tArr(0) = tArr(0) & "</tr>"

                j = 0 : jj = -1 : j1 = 0 : j2 = 1
                For sr = 0 To SkRowCnt - (1 - sRow01)
                    j2 = sRow + j + sRow1
                    jj = -1
                    j = j + 1
                    j1 = 0
                    tArr(j) = "<tr>"
                    For sc = 0 To SkColCnt - 1
                        jj = jj + 1
                        j1 = scol + jj
                        tArr(j) = tArr(j) & "<td >" & target(CInt(j1), CInt(j2)).Value & "</td>"
                    Next
                    tArr(j) = tArr(j) & "</tr>"
                Next
                ' The closing tags are appended to the last row written. With an empty grid j
                ' stays 0, and they close the header element instead.
                tArr(j) = tArr(j) & "</TABLE></FONT>"
                Dim barea
                barea = WArea & "/exhtml.htm"
                ' The page is saved as exhtml.htm in the folder held in WArea. File number 1 is
                ' opened for output, which creates or empties the file, so that number must not be
                ' open elsewhere when this runs.
                FileOpen(1, barea, OpenMode.Output)
                PrintLine(1, "<HTML><TITLE> Imported From ALVERO</TITLE><BODY>")
                Dim jg As Integer
                For jg = 0 To UBound(tArr) - 1
                    PrintLine(1, tArr(jg))
                Next
                PrintLine(1, "</BODY></HTML>")
                FileClose(1)

                ' The finished file goes to the shell, which opens it with the program registered
                ' for .htm files.
                K_OpenInExplorer(barea)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens kurl with the shell's "open" verb in a maximized window, showing a wait cursor while
    ''' the call runs. hWnd is never assigned, so the call receives a zero window handle.
    ''' </summary>
    Private Sub K_OpenInExplorer(ByRef kurl As Object)
        Const SW_MAXIMIZE As Integer = 3
        Dim hWnd As Object

        On Error GoTo OpenInExplorer_Error

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Call ShellExecute(hWnd, "open", kurl, vbNullString, vbNullString, SW_MAXIMIZE)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

OpenInExplorer_Error:

        ' An error raised by the call is reported with the path and the error number, and the
        ' cursor is restored on this path as well.
        MsgBox("Unable to load '" & kurl & "' : " & Err.Description & " (Error " & Err.Number & ")")
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' HTML export of the red-marked columns only, laid out as in ExportToHTMLKOnDgv. It returns
    ''' without writing a file when no column is marked.
    ''' </summary>
    Public Sub CopyToHTMLSelectedOnDgv(ByRef target As DataGridView, Optional ByRef StRow1 As Object = 1, Optional ByRef StCol1 As Object = 1)
        On Error Resume Next
        Dim tArr() As Object
        Dim sr, sc As Integer
        Dim j, jj, j1, j2 As Object
        Dim sRow1, sRow01, sRow, eRow, SkRowCnt, sCol, eCol, SkColCnt As Object
        Dim barea

        'Row
        sRow1 = 0
        sRow01 = 0
        sRow = 0
        eRow = target.RowCount
        SkRowCnt = eRow - sRow

        Dim ii
        Dim kii As Short = -1
        Dim mCol() As Object
        Dim isCol01 As Boolean

        ' mCol gathers the Columns indexes of the marked columns in index order. With none marked
        ' it stays unallocated, and the check below ends the method.
        For ii = 0 To target.ColumnCount - 1
            If target.Item(ii, 0).Style.BackColor.Equals(Color.Red) Then
                kii = kii + 1
                ReDim Preserve mCol(kii)
                mCol(kii) = ii
                isCol01 = True
            End If
        Next

        If isCol01 = False Then Exit Sub


        'Column
        sCol = mCol(0)
        eCol = mCol(UBound(mCol))
        SkColCnt = UBound(mCol) - LBound(mCol) + 1

        ' tArr has RowCount + 2 elements: the header in tArr(0), grid row r in tArr(r + 1), and a
        ' final element that stays empty and is not printed.
        ReDim tArr(SkRowCnt + 1)
        j = -1 : jj = -1 : j1 = 0 : j2 = 0
        jj = -1 : j1 = 0
        tArr(0) = "<TABLE Align=center CELLSPACING=0 BORDER=0 CELLPADDING=3 style=" & ControlChars.Quote & "FONT-SIZE: smaller" & ControlChars.Quote & "><tr>"
        For sc = 0 To SkColCnt - 1
            jj = jj + 1
            j1 = mCol(sc)
            tArr(0) = tArr(0) & "<td><b>" & target.Columns(CInt(j1)).HeaderText & "</b></td>"
        Next

        tArr(0) = tArr(0) & "</tr>"

        j = 0 : jj = -1 : j1 = 0 : j2 = 1
        ' j2 is read before j is incremented, so sr = 0 reads grid row 0 and fills tArr(1). Only
        ' the columns listed in mCol are read.
        For sr = 0 To SkRowCnt - (1 - sRow01)
            j2 = sRow + j + sRow1
            jj = -1
            j = j + 1
            j1 = 0
            tArr(j) = "<tr>"
            For sc = 0 To SkColCnt - 1
                jj = jj + 1
                j1 = mCol(sc)
                tArr(j) = tArr(j) & "<td >" & target(CInt(j1), CInt(j2)).Value & "</td>"
            Next
            tArr(j) = tArr(j) & "</tr>"
        Next
        ' The closing tags go on the last filled element; when the grid has no rows they end up on
        ' the header element tArr(0).
        tArr(j) = tArr(j) & "</TABLE></FONT>"
        ' The file name is shared with the other HTML exports, so each export overwrites the
        ' previous one.
        barea = WArea & "/exhtml.htm"
        FileOpen(1, barea, OpenMode.Output)
        PrintLine(1, "<HTML><TITLE> Imported From ALVERO</TITLE><BODY>")
        For ii = 0 To UBound(tArr) - 1
            PrintLine(1, tArr(ii))
        Next
        PrintLine(1, "</BODY></HTML>")
        FileClose(1)

        K_OpenInExplorer(barea)
    End Sub
    ''' <summary>
    ''' HTML export of the visible columns in Columns index order. It is otherwise identical to
    ''' CopyToHTMLSelectedOnDgv, including the early return when mCol stays empty.
    ''' </summary>
    Public Sub CopyToHTML_WIDTHOnDgv(ByRef target As DataGridView, Optional ByRef StRow1 As Object = 1, Optional ByRef StCol1 As Object = 1)
        On Error Resume Next
        Dim tArr() As Object
        Dim sr, sc As Integer
        Dim j, jj, j1, j2 As Object
        Dim sRow1, sRow01, sRow, eRow, SkRowCnt, sCol, eCol, SkColCnt As Object
        Dim barea

        'Row
        sRow1 = 0
        sRow01 = 0
        sRow = 0
        eRow = target.RowCount
        SkRowCnt = eRow - sRow

        Dim ii
        Dim kii As Short = -1
        Dim mCol() As Object
        Dim isCol01 As Boolean

        For ii = 0 To target.ColumnCount - 1
            If target.Columns.Item(ii).Visible = True Then
                kii = kii + 1
                ReDim Preserve mCol(kii)
                mCol(kii) = ii
                isCol01 = True
            End If
        Next

        If isCol01 = False Then Exit Sub


        'Column
        sCol = mCol(0)
        eCol = mCol(UBound(mCol))
        SkColCnt = UBound(mCol) - LBound(mCol) + 1

        ReDim tArr(SkRowCnt + 1)
        j = -1 : jj = -1 : j1 = 0 : j2 = 0
        jj = -1 : j1 = 0
        tArr(0) = "<TABLE Align=center CELLSPACING=0 BORDER=0 CELLPADDING=3 style=" & ControlChars.Quote & "FONT-SIZE: smaller" & ControlChars.Quote & "><tr>"
        For sc = 0 To SkColCnt - 1
            jj = jj + 1
            j1 = mCol(sc)
            tArr(0) = tArr(0) & "<td><b>" & target.Columns(CInt(j1)).HeaderText & "</b></td>"
        Next

        tArr(0) = tArr(0) & "</tr>"

        j = 0 : jj = -1 : j1 = 0 : j2 = 1
        ' tArr(r + 1) receives grid row r for r from 0 to RowCount - 1, reading only the visible
        ' columns listed in mCol.
        For sr = 0 To SkRowCnt - (1 - sRow01)
            j2 = sRow + j + sRow1
            jj = -1
            j = j + 1
            j1 = 0
            tArr(j) = "<tr>"
            For sc = 0 To SkColCnt - 1
                jj = jj + 1
                j1 = mCol(sc)
                tArr(j) = tArr(j) & "<td >" & target(CInt(j1), CInt(j2)).Value & "</td>"
            Next
            tArr(j) = tArr(j) & "</tr>"
        Next
        tArr(j) = tArr(j) & "</TABLE></FONT>"
        barea = WArea & "/exhtml.htm"
        FileOpen(1, barea, OpenMode.Output)
        PrintLine(1, "<HTML><TITLE> Imported From ALVERO</TITLE><BODY>")
        For ii = 0 To UBound(tArr) - 1
            PrintLine(1, tArr(ii))
        Next
        PrintLine(1, "</BODY></HTML>")
        FileClose(1)

        K_OpenInExplorer(barea)
    End Sub
    ''' <summary>
    ''' Saves the grid's column layout for a report as a row in table Report. DefColPos holds the
    ''' column keys in display order, and DefColWidth holds the widths and row-0 colours by Columns
    ''' index, joined as widths|P|M|S|colours. The save is refused unless at least one top-cell
    ''' colour value is 255. An existing row with the same report and setting name is replaced after
    ''' confirmation; with MakeNewOne, the user is prompted for a new name until a free one is
    ''' entered or the prompt is left empty.
    ''' </summary>
    Public Function Sk_SaveReportDefColPosOnDgv(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection, Optional ByVal X_RptName As String = "", Optional ByVal MakeNewOne As Boolean = False)
        On Error Resume Next
        Dim shno As Integer
        Dim savedsno As Integer
        Dim p_report1 As String = ""
        Dim p_repcol As String = ""
        Dim tp_repcol As String = ""

        Dim GetSno As String = ""
        Dim mystr1 As String = ""

        Dim conDefColPos As String = ""
        Dim conNewDefColWidth As String = ""
        Dim p_cols As Integer
        Dim rsSk As New ADODB.Recordset
        ' One pass per column builds the three lists in step, so entry k of each list comes from
        ' pass k. The key uses display position k, while the width and colour use Columns index k.
        For p_cols = 0 To P_Tgt.ColumnCount - 1
            tp_repcol = ""
            mystr1 = ""
            GetSno = ""
            ' The column's ToString text is its key, listed in display order. The load functions
            ' compare it trimmed and case-insensitively.
            mystr1 = P_Tgt.Columns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex).ElementAt(p_cols).ToString
            ' The width arrives as a string in GetSno and is turned back into a number by Val
            ' before it is listed.
            GetSno = P_Tgt.Columns(p_cols).Width

            ' Example: columns keyed A and B with widths 100 and 80 and colours 255 and 0 give
            ' DefColPos "A:RDCW:B" and, once joined below, DefColWidth "100,80|P|M|S|255,0".
            If conDefColPos = "" Then
                conDefColPos = mystr1
            Else
                conDefColPos = conDefColPos & ":RDCW:" & mystr1
            End If
            If conNewDefColWidth = "" Then
                conNewDefColWidth = Val(GetSno)
            Else
                conNewDefColWidth = conNewDefColWidth & "," & Val(GetSno)
            End If
            ' ToOle turns the row-0 cell's back colour into an integer colour value. That is the
            ' form compared against 255 below and turned back into a colour with FromOle on load.
            tp_repcol = ColorTranslator.ToOle(P_Tgt.Rows(0).Cells(p_cols).Style.BackColor)
            If p_repcol = "" Then
                p_repcol = tp_repcol
            Else
                p_repcol = p_repcol & "," & tp_repcol
            End If
        Next
        ' A trailing comma is added so that the last entry can match "255," too. Without such a
        ' value a hint is shown and nothing is saved.
        If InStr(p_repcol & ",", "255,") = 0 Then
            MsgBox("To Add Column On Report Customization Setting," + vbNewLine + "Press Enter Key On Any Cell To Save That Column On Current Setting That Will Be Reddish Top Cell. !!!", vbInformation, "PMS")
            Exit Function
        End If
        ' Nothing is written when the report name or the key list is blank.
        If LTrim(RTrim(P_REPORT)) <> "" And LTrim(RTrim(conDefColPos)) <> "" Then
            ' Report names are cut to 119 characters, the same cut the load functions apply, so
            ' both sides query the same reportname.
            If Len(Trim(P_REPORT)) > 119 Then
                p_report1 = Microsoft.VisualBasic.Left(P_REPORT, 119)
            Else
                p_report1 = P_REPORT
            End If
            ' The next Sno is one above the current maximum in the table, with an empty result
            ' counted as 0. It is used only when a new row is added.
            rsSk.Open("Select max(Sno) As Sn From Report", P_Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockUnspecified)
            If rsSk("Sn").Value <> "" Then
                savedsno = rsSk("Sn").Value
            Else
                savedsno = 0
            End If
            rsSk.Close()
            ' With no setting name given, the setting is named after the report itself.
            If X_RptName = "" Then
                X_RptName = p_report1
            End If
            shno = Val(savedsno) + 1
' BackXRpt is the retry point for when a new setting name turns out to be taken.
BackXRpt:
            If MakeNewOne = True Then
                X_RptName = InputBox("Enter New Custom Setting Name", "PMS", X_RptName)
                If X_RptName = "" Then
                    Exit Function
                End If
            End If
            ' Single quotes in both names are doubled so they stay inside the SQL string literals.
            ' A row with no xreportname is matched by its reportname, so a setting saved without a
            ' separate name is found under the report's own name.
            rsSk.Open("Select * From Report Where reportname = '" + Replace(LTrim(RTrim(p_report1)), "'", "''") + "' and iif(isnull(xreportname),reportname,xreportname)='" + Replace(LTrim(RTrim(X_RptName)), "'", "''") + "'", P_Con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
            Dim cntMatch As Integer
            cntMatch = rsSk.RecordCount
            ' For an existing setting without MakeNewOne, the user chooses whether to overwrite:
            ' No closes the recordset and leaves the stored row as it was, while any other answer
            ' falls through and overwrites the current row.
            If cntMatch > 0 And MakeNewOne = False Then
                Select Case MsgBox(p_report1 + " Setting already saved. " + vbNewLine + "Would you like to replace with current setting?", vbYesNo + vbQuestion + vbDefaultButton2, "PMS")
                    Case vbNo
                        rsSk.Close()
                        Exit Function
                End Select
            ElseIf cntMatch > 0 And MakeNewOne = True Then
                ' With MakeNewOne a taken name is never overwritten, and the prompt repeats
                ' through BackXRpt.
                rsSk.Close()
                MsgBox(X_RptName + " Setting already saved. " + vbNewLine + "Enter New Custom Setting Name !!!", vbInformation, "PMS")
                GoTo BackXRpt
            End If
            ' Key fields are set only on a new row. An existing row keeps its Sno and names and
            ' receives only the two layout fields.
            If cntMatch = 0 Then rsSk.AddNew()
            If cntMatch = 0 Then rsSk("Sno").Value = Val(shno)
            If cntMatch = 0 Then rsSk("reportname").Value = LTrim(RTrim(p_report1))
            If cntMatch = 0 Then rsSk("xreportname").Value = LTrim(RTrim(X_RptName))
            If LTrim(RTrim(conDefColPos)) <> "" Then rsSk("DefColPos").Value = conDefColPos
            If LTrim(RTrim(conNewDefColWidth)) <> "" Then rsSk("DefColWidth").Value = conNewDefColWidth + "|P|M|S|" + p_repcol
            ' New rows are committed with Update, and edits to an existing row with UpdateBatch
            ' limited to the current record.
            If cntMatch = 0 Then
                rsSk.Update()
            Else
                rsSk.UpdateBatch(ADODB.AffectEnum.adAffectCurrent)
            End If
            If cntMatch = 0 Then
                rsSk.Update()
            Else
                rsSk.UpdateBatch(ADODB.AffectEnum.adAffectCurrent)
            End If
            rsSk.Close()
        End If

    End Function
    ''' <summary>
    ''' Restores a report's saved layout from the Report row matched by report name only. Columns
    ''' are first moved to their saved display positions by key, then widths and row-0 colours are
    ''' set by Columns index. When several rows share the name, the fields are read from the first
    ''' record the query returns.
    ''' </summary>
    Public Function Sk_GetReportDefColPosOnDgv(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection)
        On Error Resume Next
        Dim P_RSall As New ADODB.Recordset
        Dim newcolpos As Integer
        Dim olddcolpos As Integer
        Dim p_col As String
        Dim tp_col As String
        Dim p_colmast As String
        Dim tp_colmast As String
        Dim p As Integer
        Dim dummy1 As Object
        Dim mycolwdt As String
        Dim mycolpos As String
        Dim p_report1 As String
        If Len(Trim(P_REPORT)) > 119 Then
            p_report1 = Microsoft.VisualBasic.Left(P_REPORT, 119)
        Else
            p_report1 = P_REPORT
        End If
        P_RSall.Open("Select * From Report Where reportname = '" + Replace(LTrim(RTrim(p_report1)), "'", "''") + "'", P_Con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
        Dim recCnt As Integer
        recCnt = P_RSall.RecordCount
        ' With no saved row the grid is left untouched, and only the recordset is closed.
        If recCnt > 0 Then
            If P_RSall.Fields("DefColPos").Value <> "" Then mycolpos = P_RSall.Fields("DefColPos").Value
            If P_RSall.Fields("DefColWidth").Value <> "" Then mycolwdt = P_RSall.Fields("DefColWidth").Value
            ' DefColWidth holds widths and colours joined by "|P|M|S|": element 0 is the width
            ' list and element 1 the colour list.
            dummy1 = Split(mycolwdt, "|P|M|S|")
            tp_colmast = dummy1(0)
            p_colmast = dummy1(1)

            Dim chk_col As Object
            chk_col = Split(mycolpos, ":RDCW:")

            Dim chk_colmast1 As Object
            chk_colmast1 = Split(tp_colmast, ",")

            Dim chk_colmast As Object
            chk_colmast = Split(p_colmast, ",")

            Dim kl As Integer
            ' The search for a saved key runs over all columns, and a match is moved to display
            ' position kl by DisplayIndex only (corrected where Mono's grid leaves it elsewhere). The
            ' Columns index stays unchanged.
            For kl = LBound(chk_col) To UBound(chk_col)
                p_col = chk_col(kl)
                For p = 0 To P_Tgt.ColumnCount - 1
                    tp_col = P_Tgt.Columns(p).ToString
                    If LTrim(RTrim(UCase(p_col))) = LTrim(RTrim(UCase(tp_col))) Then

                        If P_Tgt.Columns(p).DisplayIndex <> kl Then
                            P_Tgt.Columns(p).DisplayIndex = kl
                            JK_CorrectDisplayIndexInDataGrid(P_Tgt, P_Tgt.Columns(p), kl)
                        End If
                        Exit For
                    End If
                Next
            Next

            Dim ll As Integer
            ' Entry ll of each list goes to Columns index ll, the same index the save read it
            ' from, so widths and colours return to the same columns whatever their display order.
            ' Example: widths "100,80" with colours "255,0" give column 0 width 100 with its
            ' colour restored, and column 1 width 80 with its top cell left as it was, because
            ' only values above 0 are applied.
            For ll = LBound(chk_colmast1) To UBound(chk_colmast1)
                newcolpos = chk_colmast1(ll)
                olddcolpos = chk_colmast(ll)

                P_Tgt.Columns(ll).Width = Val(newcolpos)
                If olddcolpos > 0 Then
                    P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(olddcolpos)
                End If
            Next
        End If
        P_RSall.Close()
    End Function

    ''' <summary>
    ''' Loads a named custom setting for a report, matched on both the report name and the setting
    ''' name; the setting name defaults to the truncated report name. With applySetting 1 the
    ''' setting acts as a column selection, showing only columns saved with colour 255 and hiding
    ''' the rest. Any other value shows every column at its saved width. Top-cell colours are then
    ''' reset or restored column by column.
    ''' </summary>
    Public Function JK_GetReportDefColPosCustomizeOnDgv(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection, Optional ByVal applySetting As Integer = 1, Optional ByVal X_REPORT As String = "")
        On Error Resume Next
        Dim P_RSall As New ADODB.Recordset
        Dim newcolpos As Integer
        Dim olddcolpos As Integer
        Dim p_col As String
        Dim tp_col As String
        Dim p_colmast As String
        Dim tp_colmast As String
        Dim p As Integer
        Dim dummy1 As Object
        Dim mycolpos As String
        Dim mycolwdt As String
        Dim p_report1 As String

        If Len(Trim(P_REPORT)) > 119 Then
            p_report1 = Microsoft.VisualBasic.Left(P_REPORT, 119)
        Else
            p_report1 = P_REPORT
        End If

        If X_REPORT = "" Then X_REPORT = p_report1

        P_RSall.Open("Select * From Report Where reportname = '" & Replace(LTrim(RTrim(p_report1)), "'", "''") & "' and iif(isnull(xreportname),reportname,xreportname)='" & Replace(LTrim(RTrim(X_REPORT)), "'", "''") & "'", P_Con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        Dim recCnt As Integer
        recCnt = P_RSall.RecordCount
        If recCnt > 0 Then
            If P_RSall.Fields("DefColPos").Value <> "" Then mycolpos = P_RSall.Fields("DefColPos").Value
            If P_RSall.Fields("DefColWidth").Value <> "" Then mycolwdt = P_RSall.Fields("DefColWidth").Value
            ' This is the same DefColWidth layout the save writes: the width list before "|P|M|S|"
            ' and the colour list after it.
            dummy1 = Split(mycolwdt, "|P|M|S|")
            tp_colmast = dummy1(0) 'DefaultColumnWidth
            p_colmast = dummy1(1) 'infoCustomizeColor
            Dim chk_col As Object
            chk_col = Split(mycolpos, ":RDCW:")

            Dim chk_colmast1 As Object
            chk_colmast1 = Split(tp_colmast, ",")

            Dim chk_colmast As Object
            chk_colmast = Split(p_colmast, ",")

            Dim kl As Integer
            ' For saved position kl, the search starts at Columns index kl, and DisplayIndex is
            ' set only when the matching column's Columns index differs from kl.
            For kl = LBound(chk_col) To UBound(chk_col)

                p_col = chk_col(kl)

                For p = kl To P_Tgt.ColumnCount - 1
                    tp_col = P_Tgt.Columns(p).ToString
                    If LTrim(RTrim(UCase(p_col))) = LTrim(RTrim(UCase(tp_col))) Then

                        If p <> kl Then
                            P_Tgt.Columns(p).DisplayIndex = kl
                        End If
                        Exit For
                    End If
                Next
            Next

            Dim ll As Integer
            For ll = LBound(chk_colmast1) To UBound(chk_colmast1)

                newcolpos = chk_colmast1(ll)

                olddcolpos = chk_colmast(ll)
                ' With applySetting 1, a column saved with colour 255 is shown at its saved width,
                ' and any other value hides it with width 0. Example: widths "90,70,120" with
                ' colours "255,0,255" show columns 0 and 2 at widths 90 and 120 and hide column 1.
                If applySetting = 1 Then 'New Arrangement
                    If olddcolpos = "255" Then
                        P_Tgt.Columns(ll).Width = Val(newcolpos)
                        P_Tgt.Columns(ll).Visible = True
                    Else
                        P_Tgt.Columns(ll).Width = 0
                        P_Tgt.Columns(ll).Visible = False
                    End If
                Else
                    P_Tgt.Columns(ll).Width = Val(newcolpos)
                    P_Tgt.Columns(ll).Visible = True
                End If

                ' In mode 1 a saved 255 resets the top cell to 16777215, and other positive values
                ' are restored. In any other mode, 255 and 16777215 both become 16777215, and
                ' other positive values are restored. A value of 0 or below gives 16777215 in
                ' either mode.
                If olddcolpos > 0 Then
                    If applySetting = 1 Then 'New Arrangement
                        If olddcolpos = "255" Then
                            P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(16777215)
                        Else
                            P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(olddcolpos)
                        End If
                    Else
                        If olddcolpos = "255" Or olddcolpos = "16777215" Then
                            P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(16777215)
                        Else
                            P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(olddcolpos)
                        End If
                    End If
                Else
                    P_Tgt.Rows(0).Cells(ll).Style.BackColor = ColorTranslator.FromOle(16777215)
                End If
            Next
        End If
        P_RSall.Close()
    End Function
    ''' <summary>
    ''' Returns sp copies of "&amp;nbsp;" joined together, so 3 gives
    ''' "&amp;nbsp;&amp;nbsp;&amp;nbsp;"; a count of zero or less gives an empty string.
    ''' </summary>
    Private Function RG_FillSpace(ByVal sp As Integer) As String
        On Error Resume Next
        RG_FillSpace = ""
        Dim il As Integer
        For il = 1 To sp
            If RG_FillSpace = "" Then
                RG_FillSpace = "&nbsp;"
            Else
                RG_FillSpace = RG_FillSpace + "&nbsp;"
            End If
        Next

    End Function
End Module
