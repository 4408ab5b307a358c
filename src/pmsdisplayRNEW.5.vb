' Handles marking cells in the dg grid from the keyboard, launches reports from menu items and
' opens a help PDF. Enter toggles the current cell between red and white. Space toggles the row-0
' cell of the current column between magenta and white. Each report handler reads the date range
' from cdt1 and cdt2 when clicked and passes it, with the form, ADOStrcnn, DispStack and
' DispRecord, to one method of a new ReportEssNet instance. Errors are handled with On Error
' statements rather than Try blocks, and the handlers share no state beyond those form-level
' values.
Partial Friend Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The colours are written to each cell's own Style, so a mark stays on that cell until a later
    ''' keypress changes it.
    ''' </summary>
    Private Sub dg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dg.KeyDown
        ' Every error is passed over statement by statement, for example when dg has no current
        ' cell and CurrentCell or CurrentRow is Nothing.
        On Error Resume Next

        Dim CurrentCount, StoreValue As Integer
        If e.KeyCode = Keys.Enter Then
            Dim SelectedCell As DataGridViewCell
            SelectedCell = Me.dg.CurrentCell
            ' Suppressing the key press stops the grid from handling Enter itself, so the
            ' selection does not move down a row and the mark lands on the cell the user chose.
            e.SuppressKeyPress = True
            StoreValue = dg.CurrentCell.ColumnIndex
            CurrentCount = dg.CurrentRow.Index
            ' Color equality compares the named state as well as the ARGB value, so only a red
            ' written as Color.Red matches; a red built with FromArgb(255, 0, 0) would not.
            ' Example: a white cell turns red on the first Enter and white again on the second.
            If dg.CurrentCell.Style.BackColor = Color.Red Then
                dg.Item(StoreValue, CurrentCount).Style.BackColor = Color.White
            Else
                ' Any colour other than red is overwritten with red here, including the magenta
                ' that Space puts on row 0.
                dg.CurrentCell.Style.BackColor = Color.Red
            End If
        ElseIf e.KeyCode = Keys.Space Then
            ' Space always works on row 0 of the current column, whichever row is selected. The
            ' row index is read but not used to choose the cell.
            e.SuppressKeyPress = True
            StoreValue = dg.CurrentCell.ColumnIndex
            CurrentCount = dg.CurrentRow.Index
            ' The order of the tests makes this a toggle. Magenta goes back to white, and only a
            ' cell whose effective colour is white turns magenta. A row-0 cell already made red by
            ' Enter matches neither test and stays red.
            If dg.Item(StoreValue, 0).Style.BackColor.Equals(Color.Magenta) Then
                dg.Item(StoreValue, 0).Style.BackColor = ColorTranslator.FromOle(&HFFFFFF)
            ElseIf ColorTranslator.ToOle(dg.Item(StoreValue, 0).InheritedStyle.BackColor) = &HFFFFFF Then
                dg.Item(StoreValue, 0).Style.BackColor = Color.Magenta
            End If
        End If
    End Sub





    Private Sub SummaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SummaryToolStripMenuItem.Click
        ' Only the most recent On Error statement is active. From the next statement on, errors
        ' are passed over and execution continues with the statement after the one that failed,
        ' reaching Exit Sub.
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        ' SuppCode and ReportReturn are never assigned here, so both are Nothing when passed to
        ' the report method.
        Dim SuppCode As Object
        ' The range is taken from cdt1 and cdt2 at click time, so the report uses whatever dates
        ' the form holds at that moment.
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2
        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' Every handler below passes the same ten arguments in this order: the form, ADOStrcnn,
        ' SuppCode, the two dates, DispStack, DispRecord, ReportReturn and two empty strings.
        ' Three of them add an eleventh argument, 0.
        obj.SK_DoctorSaleTransferReport(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        ' The page1 block shows the error text and then resumes after the failing statement.
        ' Whether it runs depends on which On Error statement is active when the error occurs.
        MsgBox(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Follows the same steps as the summary handler: read the range, create a ReportEssNet and
    ''' call one of its methods. Only the method called differs.
    ''' </summary>
    Private Sub SupplierWiseProductListToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupplierWiseProductListToolStripMenuItem1.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_SupplierWiseProductList(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub SupplierWiseCompanyListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupplierWiseCompanyListToolStripMenuItem.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_SupplierWiseCompanyList(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same pattern again: the Resume Next set after GoTo page1 is the handler in force for the
    ''' report call.
    ''' </summary>
    Private Sub CompanyWiseSupplierListToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompanyWiseSupplierListToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_CompanyWiseSupplierList(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub PurchaseNetSummaryToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseNetSummaryToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' The Sk_ and SK_ prefixes differ only in case. Visual Basic names ignore case, so the
        ' casing has no effect on which member is bound.
        obj.Sk_SupplierWisePurNetSummary(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")
        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub PurchaseNetDetailToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseNetDetailToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.Sk_SupplierWisePurNet(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")
        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub SupplierListWithProductToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupplierListWithProductToolStripMenuItem1.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_ProductSupplierListAll_280809(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub PurchaseMarginComparisonToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseMarginComparisonToolStripMenuItem.Click
        ' Only Resume Next is set and there is no message block, so a failure in the report call
        ' is never shown. The method just ends after the call.
        On Error Resume Next
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2
        ' One Dim with As Object gives both names the Object type, and both start as Nothing.
        Dim SuppCode, ReportReturn As Object
        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_SupplierProductWisePurchase_250909(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")


    End Sub

    Private Sub SupplierSummaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SupplierSummaryToolStripMenuItem.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_SupplierWiseProductReport_280809(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")
        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub ProductAnalysisReportToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProductAnalysisReportToolStripMenuItem1.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_ProductBatchAnalysisReport(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub RegularCustomerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegularCustomerToolStripMenuItem.Click
        Dim reportReturn As Object
        Dim suppCode As Object
        ' Here the order is reversed, so On Error GoTo page1 is the active handler when the report
        ' runs.
        On Error Resume Next
        On Error GoTo page1

        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_RegularCustomerDetailAll(Me, ADOStrcnn, suppCode, FromDate, ToDate, DispStack, DispRecord, reportReturn, "", "")

        Exit Sub
page1:
        ' An error in the report call reaches this block: its description is shown in a message
        ' box, then Resume Next continues after the failing statement and reaches Exit Sub.
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub CompanyGroupWiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompanyGroupWiseToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.SK_DoctorWiseRegCustGROUPCOMPNAY(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub PartyProductWiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PartyProductWiseToolStripMenuItem1.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.AS_regularcustomerreport_Main_160911(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' This method takes an eleventh argument, passed as 0. RefBySale and SalePurchasePercent
        ' do the same with their own report methods.
        obj.SK_DoctorWiseRegCustProdDetail(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "", 0)

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub RefBySaleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefBySaleToolStripMenuItem.Click
        On Error GoTo page1
        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' The trailing 0 is the same extra argument as in the previous handler. All other
        ' arguments follow the shared order.
        obj.SK_DoctorWiseRegCustDetail(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "", 0)

        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub PurchaseOrderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseOrderToolStripMenuItem.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' The call and its error handling match the other handlers; a failure here is passed over
        ' by Resume Next.
        obj.Sk_PurOrderReport_130609(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")


        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub ALLToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ALLToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        obj.Sk_StockReportForLooseQty_100210(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub NonMovingPartySupplierAccountToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NonMovingPartySupplierAccountToolStripMenuItem.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' The dates and the Nothing-valued SuppCode are passed unchanged, as in the handlers
        ' above.
        obj.Sk_NonMovingPartySupp_100210(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub



    Private Sub CustomerWithNoBillingToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomerWithNoBillingToolStripMenuItem1.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' Same shared argument list; any exception from this call is passed over, and control
        ' moves on to Exit Sub.
        obj.NK_NON_TRANSACTEDPARTY_Main(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")


        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next

    End Sub


    Private Sub PrescriptionRegisterToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrescriptionRegisterToolStripMenuItem1.Click
        On Error Resume Next
        ' CDT1 and CDT2 are the same members as the cdt1 and cdt2 used elsewhere, because Visual
        ' Basic names ignore case.
        Dim FromDate As Object = CDT1
        Dim ToDate As Object = CDT2
        Dim SuppCode, ReportReturn As Object
        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' No Exit Sub or message block follows. With only Resume Next active, the method ends
        ' after this call whether or not it failed.
        obj.RG_PrescriptionRegisterDetail_Main(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")
    End Sub

    Private Sub ShedualH1RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShedualH1RegisterToolStripMenuItem.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' Resume Next is again the handler in force, so errors in this report call produce no
        ' message.
        obj.ar_ProductPrescriptionRegister_Main(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "")

        Exit Sub

page1:
        MsgBox(Err.Description)
        Resume Next

    End Sub


    Private Sub SalePurchasePercentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalePurchasePercentToolStripMenuItem.Click
        On Error GoTo page1

        On Error Resume Next
        Dim ReportReturn As Object
        Dim SuppCode As Object
        Dim FromDate As Object = cdt1
        Dim ToDate As Object = cdt2

        Dim obj As New ReportEssNet
        obj = New ReportEssNet
        ' The trailing 0 matches the extra argument given to the two doctor-wise reports above.
        obj.ar_ContPERParty_MAIN(Me, ADOStrcnn, SuppCode, FromDate, ToDate, DispStack, DispRecord, ReportReturn, "", "", 0)

        Exit Sub
page1:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub lblCallHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCallHelp.Click
        On Error Resume Next
        Dim Report As String = ""
        ' The guide is looked up in the folder the application started from, not the current
        ' working directory.
        Report = Application.StartupPath & "\PmsRetail_NewMenuArrangement.pdf"
        ' When the file is absent, nothing happens and the user gets no message. Any error raised
        ' by Process.Start is passed over by Resume Next.
        If System.IO.File.Exists(Report) Then
            System.Diagnostics.Process.Start(Report)
        End If
    End Sub

End Class
