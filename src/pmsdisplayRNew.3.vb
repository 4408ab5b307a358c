' Code-behind for a report display form: it declares the report menu items, sizes the grid `dg` to
' the screen on load, and shows the shared period dates `cdt1` and `cdt2` in two text boxes. The
' OK button works through a shared display stack (`DispStack` indexing `DispRecord`), either
' reloading an earlier entry through `UpLoadStack` or stepping back one level. The form closes
' only once no stacked entry is left to show. Popup menu handlers flip check marks and the shared
' `NewWinFlag`, and a timer keeps the date boxes in line with the shared dates.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System
Imports System.Text
Imports System.Data.SqlClient
Imports System.ComponentModel
Partial Friend Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Menu items are declared WithEvents so that click handlers elsewhere in the partial class can
    ''' bind to them through Handles clauses.
    ''' </summary>
    Public WithEvents ALLToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents BreakageExpiryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SupplierWiseProductListToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SupplierWiseCompanyListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CompanyWiseSupplierListToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PurchaseNetSummaryToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PurchaseNetDetailToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SupplierListWithProductToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PurchaseMarginComparisonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SupplierSummaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ProductAnalysisReportToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CompanyGroupWiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PartyProductWiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents RefBySaleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents NonMovingPartySupplierAccountToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CustomerWithNoBillingToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PrescriptionRegisterToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ShedualH1RegisterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SalePurchasePercentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaleReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Closes or steps back through the display stack, keeping `Combo1` hidden and `MenuDisp` reset
    ''' to 0 whenever the form closes.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        'OK button clicked
        Dim tmpAnswer As Object
        Dim tmpCancel As Object
        Dim cUpStackFlag, cResetFlag As Boolean
        Dim strBuild As New StringBuilder
        strBuild.Append("Closing 1" & vbNewLine)

        cUpStackFlag = False
        cResetFlag = False
        ' Only in this branch does the stack move; otherwise the flags stay False and control
        ' falls straight to the close test below.
        If tmpAnswer = True Then
            strBuild.Append("Closing 2" & vbNewLine)
            Me.Hide()

            ' Lets the hide take effect on screen before the stack is reloaded or popped.
            System.Windows.Forms.Application.DoEvents()
            If tmpCancel = True And DispStack > 0 Then
                strBuild.Append("Closing 3" & vbNewLine)
                ' The label is compared with its trailing space, so a top entry must be exactly
                ' "Ledger " to close the form at once.
                If CStr(DispRecord(DispStack, 0)) = "Ledger " Then
                    Combo1.Visible = False
                    Me.Close()
                    MenuDisp = 0
                End If
                cUpStackFlag = UpLoadStack()
            Else
                strBuild.Append("Closing 4" & vbNewLine)
                ' A ledger on top of the stack closes the form and leaves without popping the
                ' stack.
                If CStr(DispRecord(DispStack, 0)) = "Ledger " Then
                    Combo1.Visible = False
                    Me.Close()
                    MenuDisp = 0
                    Exit Sub
                End If
                strBuild.Append("Closing 5" & vbNewLine)
                ' Pops one level, so from 0 the counter drops to -1; at -1 or below it stays
                ' unchanged.
                If DispStack >= 0 Then DispStack = DispStack - 1
                cUpStackFlag = False
            End If
            ' With nothing left to pop and no successful reload, this clears the answer so the
            ' close test below passes.
            If DispStack <= 0 And cUpStackFlag = False Then
                strBuild.Append("Closing 6" & vbNewLine)
                tmpAnswer = False
                cResetFlag = False
            End If
            strBuild.Append("Closing 7" & vbNewLine)
            ' Any remaining stack entry keeps the form open, whatever the answer is.
            If DispStack > 0 Then cResetFlag = True
        End If
        strBuild.Append("Closing 8" & vbNewLine)
        If cResetFlag = False And tmpAnswer = False Then
            strBuild.Append("Closing 8-1" & vbNewLine)
            Combo1.Visible = False
            strBuild.Append("Closing 9" & vbNewLine)
            strBuild.Clear()
            MenuDisp = 0
            Me.Close()
        End If
    End Sub

    Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command3.Click
        On Error Resume Next

        ' Shows the right tool panel only when it is hidden, and stretches `lblGSTR` to match the
        ' grid width.
        If ToolStripContainer1.RightToolStripPanel.Visible = True Then
        Else
            dg.Width = dg.Width
            lblGSTR.Width = dg.Width
            ToolStripContainer1.RightToolStripPanel.Visible = True
            dg.Focus()
        End If
    End Sub

    Private Sub Command7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command7.Click
        On Error Resume Next
        ' Sorts on the column of the current cell; with no current cell the error is swallowed,
        ' and with neither option checked nothing happens.
        If OptionButton1.Checked = True Then
            dg.Sort(dg.Columns(dg.CurrentCell.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        ElseIf OptionButton2.Checked = True Then
            dg.Sort(dg.Columns(dg.CurrentCell.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)

        End If
    End Sub

    Private Sub Form11_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim dL, dT As Object
        Dim tmpw As Object
        Dim tmpWT As Double
        Dim cAdmin As Object
        Dim cFlag As Object
        Dim cLevel As Short
        KeyPreview = True
        dL = 0
        dT = 0


        '---- aply special date .............
        If IsDate(cdt1) = False Or CStr(cdt1) = "12:00:00 AM" Then
            cdt1 = CStr(Format(Today, "dd/MM/yyyy"))
            cdt2 = CStr(Format(Today, "dd/MM/yyyy"))
        End If
        UseDate1.Text = cdt1
        UseDate2.Text = cdt2

        'ScreenResolution
        If Not (VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) / VB6.TwipsPerPixelX = 800) And Not (VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) / VB6.TwipsPerPixelY = 600) Or VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) / VB6.TwipsPerPixelX > 800 Then
            ' Dividing twips by twips per pixel turns the value back into the screen width in
            ' pixels.
            tmpw = VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) / VB6.TwipsPerPixelX
            ' Gives the percentage growth over an 800 pixel width: at 1024 pixels, 1024*100/800 =
            ' 128, minus 100 gives 28, so a 700 wide grid becomes 700 + 196 = 896.
            tmpWT = tmpw * 100 / 800
            tmpWT = tmpWT - 100
            dg.Width = CInt(dg.Width + (dg.Width * tmpWT / 100))
            lblGSTR.Width = dg.Width
            ' Keeps `Frame2` aligned with the grid's new right edge, 20 pixels past it.
            Frame2.Location = New System.Drawing.Point(dg.Width - Frame2.Width + 20, Frame2.Location.Y)
        End If
        If cAdmin > 97 And cAdmin <= 104 Then
        ElseIf cAdmin >= 105 And cAdmin <= 112 Then
        ElseIf cAdmin >= 113 And cAdmin <= 120 Then
        ElseIf cAdmin > 120 Then
        End If
        If cFlag = True Then
        End If
    End Sub
    Public Sub PopupMenuChangeDate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupMenuChangeDate.Click
        Dim tmp As Object
        On Error Resume Next
        tmp = True
        ' Choosing Change Date always leaves the current report period item checked.
        PopupMenuCurrentReportPeriod.Checked = True
    End Sub
    ''' <summary>
    ''' Toggles the check mark on each click.
    ''' </summary>
    Public Sub PopupMenuCurrentReportPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupMenuCurrentReportPeriod.Click
        Dim tmp As Object
        On Error Resume Next
        If PopupMenuCurrentReportPeriod.Checked = False Then
            tmp = True
            PopupMenuCurrentReportPeriod.Checked = True
        Else
            tmp = False
            PopupMenuCurrentReportPeriod.Checked = False
        End If
    End Sub
    Public Sub PopupMenuOpenNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupMenuOpenNew.Click
        On Error Resume Next
        ' Checking the item adds one to `NewWinFlag`, and unchecking it resets the flag to 0
        ' rather than subtracting one.
        If PopupMenuOpenNew.Checked = False Then
            NewWinFlag = NewWinFlag + 1
            PopupMenuOpenNew.Checked = True
        Else
            NewWinFlag = 0
            PopupMenuOpenNew.Checked = False
        End If
    End Sub
    Public Sub PopupMenuUnfreeze_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupMenuUnfreeze.Click
        On Error Resume Next
        ' Only column 0 is unfrozen; other columns keep their Frozen setting.
        dg.Columns(0).Frozen = False

    End Sub

    ''' <summary>
    ''' Rewrites both date boxes on each tick, so they follow any change to `cdt1` and `cdt2`,
    ''' always in dd/MM/yyyy form.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        UseDate1.Text = VB6.Format(cdt1, "dd/MM/yyyy")
        UseDate2.Text = VB6.Format(cdt2, "dd/MM/yyyy")
    End Sub

    Private Sub UseDate1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UseDate1.Enter
        On Error Resume Next

        ' Selecting the whole text on entry means typing replaces the date instead of being
        ' inserted into it.
        UseDate1.SelectAll()
    End Sub
End Class
