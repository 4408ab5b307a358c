' Scales Windows Forms layouts up for primary screens wider than the 1366 by 786 design size.
' ResizeSelectionFormjk is the entry point: on its first call it reads a FULLSCREEN settings row
' through ADODB into module-wide flags and design offsets. It then derives horizontal and vertical
' factors from the screen size and hands the form to one of two walkers. Resize_For_Resolution
' scales the form font, lets WinForms auto-scale, then adjusts grids and fonts;
' Resize_For_ResolutionFull scales each control's bounds and font itself and recurses into tab
' controls. The public fields carry state between calls, so the settings row is read only while
' FullScreenChk is True.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Microsoft.VisualBasic.Compatibility.VB6
Module ResizeByResolutionjk
    ''' <summary>
    ''' True when the settings row asks for any scaling; ResizeSelectionFormjk does nothing unless
    ''' this is set.
    ''' </summary>
    Public PMSFullScreen As Boolean
    ''' <summary>
    ''' Chooses the walker: True sends forms to Resize_For_Resolution with design offsets applied,
    ''' False sends them to Resize_For_ResolutionFull with the plain 1366 by 786 base.
    ''' </summary>
    Public PMSFullScreenFill As Boolean
    ''' <summary>
    ''' Width offset from the settings row, subtracted from the 1366 base in fill mode so the
    ''' horizontal factor grows as it grows.
    ''' </summary>
    Public PmsDesignX As Double
    ''' <summary>
    ''' Height offset from the settings row, subtracted from the 786 base in fill mode.
    ''' </summary>
    Public PmsDesignY As Double
    ''' <summary>
    ''' Set True before either walker runs and never cleared in this module; the walkers only resize
    ''' the form or tab control itself when it is True.
    ''' </summary>
    Public Reposition As Boolean
    ''' <summary>
    ''' Starts True so the first resize call loads the settings row; it is then cleared and later
    ''' calls reuse the cached flags.
    ''' </summary>
    Public FullScreenChk As Boolean = True
    ''' <summary>
    ''' Untyped, so these hold Object; they get the primary screen's pixel size and are compared
    ''' against 1024x768 and 800x600 by both walkers.
    ''' </summary>
    Public KScreenX, KScreenY

    ''' <summary>
    ''' Loads the FULLSCREEN row and maps its first value to the two flags. Only the first matching
    ''' record is read. With On Error Resume Next a failing step just moves on: if the connection
    ''' cannot open, reading RecordCount fails, recCount stays 0 and both flags end up False.
    ''' </summary>
    Private Sub CheckFullScreen()

        On Error Resume Next
        Dim recCount As Integer = 0
        Dim sSQL As String = String.Empty
        Dim oRd As New ADODB.Recordset
        Dim oConn As New ADODB.Connection
        ' Falls back to pmsConnectionString when no connection string has been cached yet, and
        ' caches it in OLDBStrcnn; with neither available the flags keep their current values.
        If (OLDBStrcnn = String.Empty) Then
            If pmsConnectionString Is Nothing Then
                Exit Sub
            ElseIf pmsConnectionString = String.Empty Then
                Exit Sub
            Else
                OLDBStrcnn = pmsConnectionString
            End If
            If OLDBStrcnn = String.Empty Then Exit Sub
        End If
        oConn.Open(OLDBStrcnn)
        recCount = 0
        sSQL = "select * from parameter2 where UCASE(FieldName1)='FULLSCREEN'"
        ' Cursor type 3 is a static cursor, which gives a real RecordCount instead of -1, so the
        ' count test below can be relied on.
        oRd.Open(sSQL, oConn, 3, 1)        ' over here 1 means adLockReadOnly
        recCount = oRd.RecordCount
        ' FieldValue1 decides the mode: 0 turns scaling off, 2 turns on scaling with fill, and any
        ' other value turns on scaling without fill.
        If recCount > 0 Then
            If oRd.Fields("FieldValue1").Value = 0 Then
                PMSFullScreen = False
                PMSFullScreenFill = False
            ElseIf oRd.Fields("FieldValue1").Value = 2 Then
                PMSFullScreen = True
                PMSFullScreenFill = True
            Else
                PMSFullScreen = True
                PMSFullScreenFill = False
            End If
            ' The design offsets are read only when a row exists; with no row they keep their
            ' previous values, which is harmless because fill is then off.
            PmsDesignY = oRd.Fields("FiledValue2").Value
            PmsDesignX = oRd.Fields("FiledUsedName").Value
        Else
            PMSFullScreen = False
            PMSFullScreenFill = False
        End If
        If oRd IsNot Nothing Then
            oRd.Close()
        End If
        oConn.Close()

    End Sub
    ''' <summary>
    ''' Resizes asFrm for the current screen. onlyGrid limits the walkers to grid column work, and
    ''' lessW and lessH are added back to the base size in fill mode only. Screens 1366 pixels wide
    ''' or narrower leave the form untouched.
    ''' </summary>
    Public Sub ResizeSelectionFormjk(ByRef asFrm As Form, Optional ByVal onlyGrid As Boolean = False, Optional ByVal lessW As Integer = 0, Optional ByVal lessH As Integer = 0)
        On Error Resume Next
        Dim wctl
        ' Passed to the walkers as Wctl; Resize_For_ResolutionFull only walks child controls when
        ' it is 0.
        wctl = 0
        If FullScreenChk = True Then
            CheckFullScreen()
            FullScreenChk = False
        End If
        If PMSFullScreen = True Then
            Dim SFX, SFY As Double, RWP, TWP, TWPx, TWPy As Double
            Dim RHP As Double
            Dim MID_RES As Boolean
            Dim tXRes As Double
            Dim tYRes As Double
            ' Because of the Or, the width test alone decides: a 1440x900 screen qualifies, while
            ' 1366x1024 does not.
            If (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width > 1366 And System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height > 786) Or (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width > 1366) Then
                tXRes = 1366
                tYRes = 786
                ' Fill mode shrinks the base by the design offsets and widens it by lessW and
                ' lessH. With PmsDesignX 100, PmsDesignY 50 and no extras the base becomes 1266 by
                ' 736.
                If PMSFullScreenFill = True Then
                    tXRes = tXRes - PmsDesignX
                    tYRes = tYRes - PmsDesignY
                    tXRes = tXRes + lessW
                    tYRes = tYRes + lessH
                End If
                Reposition = True
                MID_RES = False
                TWPx = TwipsPerPixelX()
                TWPy = TwipsPerPixelY()
                RHP = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
                RWP = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                ' Recorded for the walkers, which read these to pick their screen-size branches.
                KScreenX = RWP
                KScreenY = RHP
                ' On a 1920x1080 screen without fill, SFX = 1920 / 1366 ≈ 1.4056 and SFY = 1080 /
                ' 786 ≈ 1.3740; with the 1266 by 736 fill base they are ≈1.5166 and ≈1.4674.
                SFX = RWP / tXRes
                SFY = RHP / tYRes
                ' The same walker is chosen either way; onlyGrid is only forwarded so the walker
                ' can skip everything but grid columns.
                If onlyGrid = False Then
                    If PMSFullScreenFill Then
                        Resize_For_Resolution(SFX, SFY, asFrm, wctl)
                    Else
                        Resize_For_ResolutionFull(SFX, SFY, asFrm, wctl)
                    End If
                Else
                    If PMSFullScreenFill Then
                        Resize_For_Resolution(SFX, SFY, asFrm, wctl, True)
                    Else
                        Resize_For_ResolutionFull(SFX, SFY, asFrm, wctl, True)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fill-mode walker. When repositioning, it scales the form font, runs WinForms auto-scaling
    ''' and measures how much the first control grew to get new factors. It then visits controls up
    ''' to three levels deep, through GroupBox and Panel containers: it resizes fonts of combo and
    ''' text boxes and grid columns and rows, and moves and resizes FlexGrids.
    ''' </summary>
    Public Sub Resize_For_Resolution(ByVal SFX As Double, ByVal SFY As Double, ByRef myform As Form, ByRef Wctl As Object, Optional ByVal onlyGrid As Boolean = False)

        On Error GoTo err_Renamed
        Dim k, i, j, kk As Integer
        Dim SF As Single

        ' The font factor is the mean of both axes; with 1.4056 and 1.3740 it is ≈1.3898, so an
        ' 8.25 point font becomes about 11.47 points.
        SF = (SFX + SFY) / 2

        Dim ih, ihx As Double
        With myform
            ' Auto-scaling is skipped in onlyGrid mode, so grid columns there are scaled by the
            ' factors the caller passed in.
            If Reposition = True And onlyGrid = False Then
                ' All three branches take the form's current height and width; the screen size
                ' makes no difference to the values stored.
                If KScreenX = 1024 And KScreenY = 768 Then
                    ih = .Height
                    ihx = .Width
                Else
                    If KScreenX = 800 And KScreenY = 600 Then
                        ih = .Height
                        ihx = .Width
                    Else
                        ih = .Height
                        ihx = .Width
                    End If
                End If
                ' The first child's size before auto-scaling is the yardstick for measuring what
                ' PerformAutoScale actually did.
                Dim smsz As Size = .Controls(0).Size
                .Font = New Font(.Font.FontFamily, .Font.Size * SF, .Font.Style)
                .PerformAutoScale()
                ' Replaces the caller's factors with the measured growth: a first control of
                ' 200x20 that becomes 280x27 gives SFX 1.4, SFY 1.35 and SF 1.375, so grid sizes
                ' below follow the auto-scaled layout.
                SFY = .Controls(0).Size.Height / smsz.Height
                SFX = .Controls(0).Size.Width / smsz.Width
                ' A 0/0 ratio gives NaN and a control that shrank to zero gives 0; both fall back
                ' to 1 so nothing is scaled to nothing.
                If Double.IsNaN(SFY) = True Or SFY = 0 Then SFY = 1
                If Double.IsNaN(SFX) = True Or SFX = 0 Then SFX = 1
                SF = (SFY + SFX) / 2
                If Double.IsNaN(SF) = True Or SF = 0 Then SF = 1
            End If
            ' Only the form, its GroupBox or Panel children and their GroupBox or Panel children
            ' are visited; controls nested deeper keep their size.
            For k = 0 To .Controls.Count - 1
                If TypeOf .Controls(k) Is System.Windows.Forms.GroupBox Or TypeOf .Controls(k) Is System.Windows.Forms.Panel Then
                    With .Controls(k)
                        For i = 0 To .Controls.Count - 1
                            If TypeOf .Controls(i) Is System.Windows.Forms.GroupBox Or TypeOf .Controls(i) Is System.Windows.Forms.Panel Then
                                With .Controls(i)
                                    For j = 0 To .Controls.Count - 1
                                        ' In full mode combo and text boxes only get a new font
                                        ' here, leaving their position to auto-scaling; FlexGrids
                                        ' also get scaled bounds and font, and DataGridViews only
                                        ' column widths and header and template row heights.
                                        If onlyGrid = False Then
                                            If TypeOf .Controls(j) Is System.Windows.Forms.ComboBox Then
                                                .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                            ElseIf TypeOf .Controls(j) Is System.Windows.Forms.TextBox Then
                                                .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                            ElseIf TypeOf .Controls(j) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                                With CType(.Controls(j), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                    For kk = 0 To .Cols - 1
                                                        .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                    Next kk
                                                    For kk = 0 To .Rows - 1
                                                        .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                                    Next kk
                                                    .SetBounds(.Left * SFX, .Top * SFY, .Width * SFX, .Height * SFY)
                                                    .Font = New Font(.Font.FontFamily, .Font.Size * SF, .Font.Style)
                                                End With
                                            ElseIf TypeOf .Controls(j) Is System.Windows.Forms.DataGridView Then
                                                With CType(.Controls(j), System.Windows.Forms.DataGridView)
                                                    For kk = 0 To .ColumnCount - 1
                                                            .Columns(kk).Width = .Columns(kk).Width * SFX
                                                    Next kk
                                                    .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                                    ' RowTemplate height applies to rows added
                                                    ' afterwards; rows already in the grid keep their
                                                    ' height.
                                                    .RowTemplate.Height = .RowTemplate.Height * SFY
                                                End With
                                            ElseIf TypeOf .Controls(j) Is System.Windows.Forms.TabControl Then
                                            End If
                                        Else
                                            ' In onlyGrid mode only FlexGrid column widths change;
                                            ' DataGridView branches at every level are left empty
                                            ' here.
                                            If TypeOf .Controls(j) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                                With CType(.Controls(j), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                    For kk = 0 To .Cols - 1
                                                            .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                    Next kk
                                                End With
                                            ElseIf TypeOf .Controls(j) Is System.Windows.Forms.DataGridView Then

                                            End If
                                        End If
                                    Next j

                                    If onlyGrid = False Then
                                    End If
                                End With
                            Else
                                If onlyGrid = False Then
                                    If TypeOf .Controls(i) Is System.Windows.Forms.ComboBox Then
                                        .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                    ElseIf TypeOf .Controls(i) Is System.Windows.Forms.TextBox Then
                                        .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                    ElseIf TypeOf .Controls(i) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                        With CType(.Controls(i), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                            For kk = 0 To .Cols - 1
                                                    .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                            Next kk
                                            For kk = 0 To .Rows - 1
                                                    .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                            Next kk
                                        End With
                                        ' Unlike the nested level above, the FlexGrid font here is
                                        ' set after the rows and columns and the bounds are scaled
                                        ' last, both from the same factors.
                                        .Controls(i).Font = New Font(.Controls(i).Font.FontFamily, .Controls(i).Font.Size * SF, .Controls(i).Font.Style)
                                        .Controls(i).SetBounds(.Controls(i).Left * SFX, .Controls(i).Top * SFY, .Controls(i).Width * SFX, .Controls(i).Height * SFY)
                                    ElseIf TypeOf .Controls(i) Is System.Windows.Forms.DataGridView Then
                                        With CType(.Controls(i), System.Windows.Forms.DataGridView)
                                            For kk = 0 To .ColumnCount - 1
                                                    .Columns(kk).Width = .Columns(kk).Width * SFX
                                            Next kk

                                            .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                            .RowTemplate.Height = .RowTemplate.Height * SFY
                                        End With

                                    ElseIf TypeOf .Controls(i) Is System.Windows.Forms.TabControl Then
                                    End If
                                Else
                                    If TypeOf .Controls(i) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                        With CType(.Controls(i), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                            For kk = 0 To .Cols - 1
                                                    .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                            Next kk
                                        End With
                                    ElseIf TypeOf .Controls(i) Is System.Windows.Forms.DataGridView Then
                                    End If
                                End If
                            End If
                        Next i

                        If onlyGrid = False Then
                        End If
                    End With
                Else
                    If onlyGrid = False Then
                        ' Top-level controls follow the same rules as the nested ones; tab
                        ' controls get no treatment at any level in this walker.
                        If TypeOf .Controls(k) Is System.Windows.Forms.ComboBox Then
                            .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                        ElseIf TypeOf .Controls(k) Is System.Windows.Forms.TextBox Then
                            .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                        ElseIf TypeOf .Controls(k) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                            With CType(.Controls(k), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                For kk = 0 To .Cols - 1
                                    .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                Next kk
                                For kk = 0 To .Rows - 1
                                    .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                Next kk
                            End With
                            .Controls(k).Font = New Font(.Controls(k).Font.FontFamily, .Controls(k).Font.Size * SF, .Controls(k).Font.Style)
                            .Controls(k).SetBounds(.Controls(k).Left * SFX, .Controls(k).Top * SFY, .Controls(k).Width * SFX, .Controls(k).Height * SFY)
                        ElseIf TypeOf .Controls(k) Is System.Windows.Forms.DataGridView Then
                            With CType(.Controls(k), System.Windows.Forms.DataGridView)
                                For kk = 0 To .ColumnCount - 1
                                        .Columns(kk).Width = .Columns(kk).Width * SFX
                                Next kk

                                .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                .RowTemplate.Height = .RowTemplate.Height * SFY
                            End With

                        ElseIf TypeOf .Controls(k) Is System.Windows.Forms.TabControl Then
                        End If
                    End If
                    End If
            Next k
        End With
        k = 0
        i = 0
        j = 0
        kk = 0
        SF = 0
        ih = 0
        ihx = 0
        ' Leaves before the handler label so normal flow does not fall into it.
        Exit Sub
err_Renamed:
        ' Resumes at the statement after any failing one, so a single control that throws does not
        ' stop the walk of the rest.
        Resume Next
    End Sub
    ''' <summary>
    ''' Non-fill walker. It takes a Control rather than a Form so it can recurse into tab controls.
    ''' It scales each visited control's bounds and font directly by SFX, SFY and their mean,
    ''' visiting up to three levels through GroupBox and Panel containers, and finally scales the
    ''' container itself when Reposition is set.
    ''' </summary>
    Public Sub Resize_For_ResolutionFull(ByVal SFX As Double, ByVal SFY As Double, ByRef myform As Control, ByRef Wctl As Object, Optional ByVal onlyGrid As Boolean = False)

        On Error GoTo lErr
        Dim k, i, j, kk As Integer
        Dim SF As Single

        ' Integer properties receive Double products and are rounded under Option Strict Off, so a
        ' Left of 10 times 1.4056 becomes 14.
        SF = (SFX + SFY) / 2

        Dim ih, ihx As Double
        With myform
            ' Every call in this module passes 0, so the children are always walked; any other
            ' value would skip straight to the final size change.
            If Wctl = 0 Then
            For k = 0 To .Controls.Count - 1
                    If TypeOf .Controls(k) Is System.Windows.Forms.GroupBox Or TypeOf .Controls(k) Is System.Windows.Forms.Panel Then
                    With .Controls(k)
                        For i = 0 To .Controls.Count - 1
                                ' TabPage derives from Panel, so when this walker recurses into a
                                ' TabControl its pages take this branch and have their children
                                ' and then their own bounds scaled.
                                If TypeOf .Controls(i) Is System.Windows.Forms.GroupBox Or TypeOf .Controls(i) Is System.Windows.Forms.Panel Then
                                With .Controls(i)
                                    For j = 0 To .Controls.Count - 1
                                            If onlyGrid = False Then
                                                If TypeOf .Controls(j) Is System.Windows.Forms.ComboBox Then
                                                    ' Combo boxes get a new left, top and width, but
                                                    ' their height is not set directly.
                                                    .Controls(j).Left = .Controls(j).Left * SFX
                                                    .Controls(j).Top = .Controls(j).Top * SFY
                                                    .Controls(j).Width = .Controls(j).Width * SFX
                                                    .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                                ElseIf TypeOf .Controls(j) Is System.Windows.Forms.TextBox Then
                                                    .Controls(j).SetBounds(.Controls(j).Left * SFX, .Controls(j).Top * SFY, .Controls(j).Width * SFX, .Controls(j).Height * SFY)
                                                    .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                                ElseIf TypeOf .Controls(j) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                                    With CType(.Controls(j), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                        For kk = 0 To .Cols - 1
                                                            .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                        Next kk
                                                        For kk = 0 To .Rows - 1
                                                            .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                                        Next kk
                                                    End With
                                                    .Controls(j).SetBounds(.Controls(j).Left * SFX, .Controls(j).Top * SFY, .Controls(j).Width * SFX, .Controls(j).Height * SFY)
                                                    .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                                ElseIf TypeOf .Controls(j) Is System.Windows.Forms.DataGridView Then
                                                    With CType(.Controls(j), System.Windows.Forms.DataGridView)
                                                        For kk = 0 To .ColumnCount - 1
                                                            .Columns(kk).Width = .Columns(kk).Width * SFX
                                                        Next kk

                                                        .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                                        .RowTemplate.Height = .RowTemplate.Height * SFY
                                                    End With
                                                    .Controls(j).SetBounds(.Controls(j).Left * SFX, .Controls(j).Top * SFY, .Controls(j).Width * SFX, .Controls(j).Height * SFY)
                                                    .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                                ElseIf TypeOf .Controls(j) Is System.Windows.Forms.TabControl Then
                                                    ' Tab controls at the two nested levels are handled
                                                    ' only through recursion, which scales their pages
                                                    ' and their size but keeps their location.
                                                    Call Resize_For_ResolutionFull(SFX, SFY, .Controls(j), 0)
                                                Else
                                                    .Controls(j).SetBounds(.Controls(j).Left * SFX, .Controls(j).Top * SFY, .Controls(j).Width * SFX, .Controls(j).Height * SFY)
                                                    .Controls(j).Font = FontChangeSize(.Controls(j).Font, .Controls(j).Font.Size * SF)
                                                End If
                                            Else
                                                ' In onlyGrid mode both grid kinds get their column
                                                ' widths scaled at every level, but no row heights,
                                                ' bounds or fonts.
                                                If TypeOf .Controls(j) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                                    With CType(.Controls(j), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                    For kk = 0 To .Cols - 1
                                                        .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                    Next kk
                                                    End With
                                                ElseIf TypeOf .Controls(j) Is System.Windows.Forms.DataGridView Then
                                                    With CType(.Controls(j), System.Windows.Forms.DataGridView)
                                                        For kk = 0 To .ColumnCount - 1
                                                            .Columns(kk).Width = .Columns(kk).Width * SFX
                                                        Next kk
                                                    End With
                                                End If
                                            End If
                                    Next j
                                        ' A container is scaled after its children, so the
                                        ' children's new positions are relative to its original
                                        ' client area.
                                        If onlyGrid = False Then
                                            .SetBounds(.Left * SFX, .Top * SFY, .Width * SFX, .Height * SFY)
                                            .Font = FontChangeSize(.Font, .Font.Size * SF)
                                        End If
                                End With
                                ElseIf TypeOf .Controls(i) Is System.Windows.Forms.UserControl Then
                                Else
                                    If onlyGrid = False Then
                                        If TypeOf .Controls(i) Is System.Windows.Forms.ComboBox Then
                                            .Controls(i).Left = .Controls(i).Left * SFX
                                            .Controls(i).Top = .Controls(i).Top * SFY
                                            .Controls(i).Width = .Controls(i).Width * SFX
                                            .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                        ElseIf TypeOf .Controls(i) Is System.Windows.Forms.TextBox Then
                                            .Controls(i).SetBounds(.Controls(i).Left * SFX, .Controls(i).Top * SFY, .Controls(i).Width * SFX, .Controls(i).Height * SFY)
                                            .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                        ElseIf TypeOf .Controls(i) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                            With CType(.Controls(i), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                For kk = 0 To .Cols - 1
                                                    .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                Next kk
                                                For kk = 0 To .Rows - 1
                                                    .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                                Next kk
                                            End With
                                            .Controls(i).SetBounds(.Controls(i).Left * SFX, .Controls(i).Top * SFY, .Controls(i).Width * SFX, .Controls(i).Height * SFY)
                                            .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                        ElseIf TypeOf .Controls(i) Is System.Windows.Forms.DataGridView Then
                                            With CType(.Controls(i), System.Windows.Forms.DataGridView)
                                                For kk = 0 To .ColumnCount - 1
                                                    .Columns(kk).Width = .Columns(kk).Width * SFX
                                                Next kk

                                                .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                                .RowTemplate.Height = .RowTemplate.Height * SFY
                                            End With
                                            .Controls(i).SetBounds(.Controls(i).Left * SFX, .Controls(i).Top * SFY, .Controls(i).Width * SFX, .Controls(i).Height * SFY)
                                            .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)

                                        ElseIf TypeOf .Controls(i) Is System.Windows.Forms.TabControl Then
                                            Call Resize_For_ResolutionFull(SFX, SFY, .Controls(i), 0)
                                        Else
                                            .Controls(i).SetBounds(.Controls(i).Left * SFX, .Controls(i).Top * SFY, .Controls(i).Width * SFX, .Controls(i).Height * SFY)
                                            .Controls(i).Font = FontChangeSize(.Controls(i).Font, .Controls(i).Font.Size * SF)
                                        End If
                                    Else
                                        If TypeOf .Controls(i) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                            With CType(.Controls(i), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                                For kk = 0 To .Cols - 1
                                                    .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                                Next kk
                                            End With
                                        ElseIf TypeOf .Controls(i) Is System.Windows.Forms.DataGridView Then
                                            With CType(.Controls(i), System.Windows.Forms.DataGridView)
                                                For kk = 0 To .ColumnCount - 1
                                                    .Columns(kk).Width = .Columns(kk).Width * SFX
                                                Next kk
                                            End With
                                        End If
                                    End If
                                End If
                        Next i
                        If onlyGrid = False Then
                            .SetBounds(.Left * SFX, .Top * SFY, .Width * SFX, .Height * SFY)
                            .Font = FontChangeSize(.Font, .Font.Size * SF)
                        End If
                    End With
                    ElseIf TypeOf .Controls(k) Is System.Windows.Forms.UserControl Then
                    Else
                            If onlyGrid = False Then
                                If TypeOf .Controls(k) Is System.Windows.Forms.ComboBox Then
                                    .Controls(k).Left = .Controls(k).Left * SFX
                                    .Controls(k).Top = .Controls(k).Top * SFY
                                    .Controls(k).Width = .Controls(k).Width * SFX
                                    .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                                ElseIf TypeOf .Controls(k) Is System.Windows.Forms.TextBox Then
                                    .Controls(k).SetBounds(.Controls(k).Left * SFX, .Controls(k).Top * SFY, .Controls(k).Width * SFX, .Controls(k).Height * SFY)
                                    .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                                ElseIf TypeOf .Controls(k) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                    With CType(.Controls(k), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                        For kk = 0 To .Cols - 1
                                            .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                        Next kk
                                        For kk = 0 To .Rows - 1
                                            .set_RowHeight(kk, .get_RowHeight(kk) * SFY)
                                        Next kk
                                    End With
                                    .Controls(k).SetBounds(.Controls(k).Left * SFX, .Controls(k).Top * SFY, .Controls(k).Width * SFX, .Controls(k).Height * SFY)
                                    .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                                ElseIf TypeOf .Controls(k) Is System.Windows.Forms.DataGridView Then
                                    With CType(.Controls(k), System.Windows.Forms.DataGridView)
                                        For kk = 0 To .ColumnCount - 1
                                            .Columns(kk).Width = .Columns(kk).Width * SFX
                                        Next kk

                                        .ColumnHeadersHeight = .ColumnHeadersHeight * SFY
                                        .RowTemplate.Height = .RowTemplate.Height * SFY
                                    End With
                                    .Controls(k).SetBounds(.Controls(k).Left * SFX, .Controls(k).Top * SFY, .Controls(k).Width * SFX, .Controls(k).Height * SFY)
                                    .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                                ElseIf TypeOf .Controls(k) Is System.Windows.Forms.TabControl Then
                                    ' Top-level tab controls are moved here because the recursive
                                    ' call below only changes their size.
                                    .Controls(k).Location = New System.Drawing.Point(.Controls(k).Left * SFX, .Controls(k).Top * SFY)
                                    Call Resize_For_ResolutionFull(SFX, SFY, .Controls(k), 0)
                                Else
                                    .Controls(k).SetBounds(.Controls(k).Left * SFX, .Controls(k).Top * SFY, .Controls(k).Width * SFX, .Controls(k).Height * SFY)
                                    .Controls(k).Font = FontChangeSize(.Controls(k).Font, .Controls(k).Font.Size * SF)
                                End If
                            Else
                                If TypeOf .Controls(k) Is AxMSHierarchicalFlexGridLib.AxMSHFlexGrid Then
                                    With CType(.Controls(k), AxMSHierarchicalFlexGridLib.AxMSHFlexGrid)
                                        For kk = 0 To .Cols - 1
                                            .set_ColWidth(kk, .get_ColWidth(kk) * SFX)
                                        Next kk
                                    End With
                                ElseIf TypeOf .Controls(k) Is System.Windows.Forms.DataGridView Then
                                    With CType(.Controls(k), System.Windows.Forms.DataGridView)
                                        For kk = 0 To .ColumnCount - 1
                                            .Columns(kk).Width = .Columns(kk).Width * SFX
                                        Next kk
                                    End With
                                End If
                            End If
                        End If
            Next k
            End If
        End With
        ' Scales the container passed in, whether the form or a tab control reached by recursion.
        ' With SFX ≈1.4056 and SFY ≈1.3740 a 1000x600 form becomes 1406x824.
        If Reposition = True Then
            ' Every branch reads the same height and width, so the screen size does not change the
            ' result.
            If KScreenX = 1024 And KScreenY = 768 Then
                ih = myform.Height
                ihx = myform.Width
            Else
                If KScreenX = 800 And KScreenY = 600 Then
                    ih = myform.Height
                    ihx = myform.Width
                Else
                    ih = myform.Height
                    ihx = myform.Width
                End If
            End If
            myform.Size = New System.Drawing.Size(ihx * SFX, ih * SFY)
        End If
        k = 0
        i = 0
        j = 0
        kk = 0
        SF = 0
        ih = 0
        ihx = 0
        Exit Sub
lErr:
        ' Continues after a failing statement, so one control that cannot be resized does not
        ' abort the rest of the layout.
        Resume Next
    End Sub

End Module
