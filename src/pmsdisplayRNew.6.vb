' Part of a report display form that keeps a stack of previously shown reports and opens more
' reports from its menu. The menu handlers read the report date range from JK_ModCommonForAll and
' hand the form, the ADO connection string, that range and the form's DispStack counter and
' DispRecord array to a ReportEssNet method. UpLoadStack later reads those same two members: it
' steps the counter back one entry and checks whether that entry's title is one of a fixed set of
' report names. The remaining functions and the breakage handler only install error handling.
Partial Friend Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Pops one entry and returns True when its title is in the matched set. For example, with
    ''' DispStack = 3 and DispRecord(2, 0) = "Ledger|PMS|x", the counter becomes 2, the text is
    ''' upper-cased and split into "LEDGER" and "X", and the first branch gives True. The value
    ''' assigned to UpLoadStack in each branch is replaced by the Return at the end, so the Boolean
    ''' is what callers get.
    ''' </summary>
    Function UpLoadStack() As Object
        On Error Resume Next

        Dim X_SplitPMS() As String
        Dim TitleMatched As Boolean = False

        ' With an empty stack (DispStack 0 or less) nothing is popped and the result stays False.
        If DispStack > 0 Then
            ' The counter is decremented before any title test, so an entry is consumed even when
            ' its title matches nothing.
            DispStack -= 1
            ' Column 0 holds the title, followed by other text after "|PMS|". When the delimiter
            ' is absent, Split returns the whole trimmed string as element 0, so X_SplitPMS(0)
            ' always exists here.
            X_SplitPMS = Split(LTrim(RTrim(UCase(DispRecord(DispStack, 0)))), "|PMS|")
            If LTrim(RTrim(UCase(X_SplitPMS(0)))) = "LEDGER" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "SALES REGISTER" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "PURCHASE REGISTER A/C" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "SALE REGISTER DATE WISE" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "SALE CREDIT REGISTER" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "BILL WISE SALE REPORT ALL" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "TRAILBALANCE" Then
                ' Trial balance and balance sheet are recognised but deliberately report False,
                ' like an unknown title.
                TitleMatched = False
                UpLoadStack = 1
            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "BALANCESHEET" Then
                TitleMatched = False
                UpLoadStack = 1

            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "CASHBOOKNEW" Then
                TitleMatched = True
                UpLoadStack = 1

            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "BILL WISE SALE CHALLAN / PENDING REPORT" Then
                TitleMatched = True
                UpLoadStack = 1

            ElseIf LTrim(RTrim(UCase(X_SplitPMS(0)))) = "SALE REPORT BILL COPY [DATEWISE]" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(X_SplitPMS(0))) = "CREDIT REPORT BILL COPY PARTY / DATE WISE" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(X_SplitPMS(0))) = "PENDING CHALLAN BILL COPY PRODUCT" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf LTrim(RTrim(X_SplitPMS(0))) = "SALE REPORT BILL COPY BY PRODUCT [PARTY WISE]" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf UCase(LTrim(RTrim(X_SplitPMS(0)))) = "PURCHASE REPORT ALL" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf UCase(Trim(X_SplitPMS(0))) = "PRODUCT BILL WISE SALE REPORT" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf UCase(Trim(X_SplitPMS(0))) = "SALE OUTSTANDING DUE DATE WISE [ACCOUNT BOOK REGISTER]" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf UCase(Trim(X_SplitPMS(0))) = "PURCHASE MONTHLY [ACCOUNT BOOKS REGISTER]" Then
                TitleMatched = True
                UpLoadStack = 1
            ElseIf UCase(Trim(X_SplitPMS(0))) = "ACCOUNT BOOKS REGISTER MONEY RECEIPT" Then
                TitleMatched = True
                UpLoadStack = 1
            End If
        End If

        Return TitleMatched

    End Function
    Function Sk_SaveReportDefColPos(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection, Optional ByVal X_RptName As String = "", Optional ByVal MakeNewOne As Boolean = False)

        On Error Resume Next

    End Function

    Function Sk_GetReportDefColPos(ByRef P_REPORT As Object, ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_Con As ADODB.Connection)
        On Error Resume Next
    End Function
    Function Sk_GetReportDefColPos(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection)
        On Error Resume Next
    End Function
    Sub JK_SettingDisplayBoard(ByVal rfrm As Object)
        On Error Resume Next
    End Sub
    Function JK_GetReportDefColPosCustomize(ByRef P_REPORT As Object, ByRef P_Tgt As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef P_Con As ADODB.Connection, Optional ByVal applySetting As Integer = 1, Optional ByVal X_REPORT As String = "")
        On Error Resume Next
    End Function
    Function JK_GetReportDefColPosCustomize(ByRef P_REPORT As Object, ByRef P_Tgt As DataGridView, ByRef P_Con As ADODB.Connection, Optional ByVal applySetting As Integer = 1, Optional ByVal X_REPORT As String = "")
        On Error Resume Next
    End Function

    Private Sub RegularCustomerConjuctionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegularCustomerConjuctionToolStripMenuItem.Click
        On Error Resume Next
        ' The last On Error statement in effect is Resume Next, so a failing statement is passed
        ' over and execution continues with the next one.
        On Error GoTo ErrHandler
        On Error Resume Next
        Dim RepCode As Object, T_Cdt1 As Object, T_cdt2 As Object
        Dim NewP_Title As Object
        ' The shared cdt1 and cdt2 values set the report period and are converted with CDate
        ' before the call.
        T_Cdt1 = JK_ModCommonForAll.cdt1
        T_cdt2 = JK_ModCommonForAll.cdt2
        Dim dnfRCONJUCTION As New ReportEssNet
        dnfRCONJUCTION = New ReportEssNet
        ' RepCode and NewP_Title are passed without ever being assigned. DispStack and DispRecord
        ' are this form's own stack members, the same ones UpLoadStack pops.
        dnfRCONJUCTION.MonthlySummRegCustConjuction_Main(Me, ADOStrcnn, RepCode, CDate(T_Cdt1), CDate(T_cdt2), DispStack, DispRecord, NewP_Title, "", "", 0)
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        Resume Next
    End Sub


    Private Sub ListOfRegularCustomerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListOfRegularCustomerToolStripMenuItem.Click
        On Error Resume Next
        On Error GoTo ErrHandler
        On Error Resume Next

        Dim RepCode As Object, T_Cdt1 As Object, T_cdt2 As Object
        Dim NewP_Title As Object
        ' Same period source as the other report handlers, so every report opened here covers the
        ' currently selected date range.
        T_Cdt1 = JK_ModCommonForAll.cdt1
        T_cdt2 = JK_ModCommonForAll.cdt2
        Dim dfnRConjuction As New ReportEssNet

        dfnRConjuction = New ReportEssNet
        ' This call passes two trailing empty strings and no trailing 0, unlike the conjunction
        ' and stock ledger calls.
        dfnRConjuction.ListofRegularCustomer_Main(Me, ADOStrcnn, RepCode, CDate(T_Cdt1), CDate(T_cdt2), DispStack, DispRecord, NewP_Title, "", "")
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub RegularCustomerMissingToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegularCustomerMissingToolStripMenuItem1.Click

        On Error Resume Next
        On Error GoTo ErrHandler
        On Error Resume Next
        Dim RepCode As Object, T_Cdt1 As Object, T_cdt2 As Object
        Dim NewP_Title As Object
        T_Cdt1 = JK_ModCommonForAll.cdt1
        T_cdt2 = JK_ModCommonForAll.cdt2
        Dim dfnRMISSING As New ReportEssNet

        dfnRMISSING = New ReportEssNet
        ' Opens the missing regular customer report with the same arguments as the list report
        ' above.
        dfnRMISSING.MonthlyRegCustMissing_Main(Me, ADOStrcnn, RepCode, CDate(T_Cdt1), CDate(T_cdt2), DispStack, DispRecord, NewP_Title, "", "")
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    Private Sub StockLedgerProductToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StockLedgerProductToolStripMenuItem.Click
        On Error Resume Next
        On Error GoTo ErrHandler
        On Error Resume Next
        Dim RepCode As Object, T_Cdt1 As Object, T_cdt2 As Object
        Dim NewP_Title As Object
        T_Cdt1 = JK_ModCommonForAll.cdt1
        T_cdt2 = JK_ModCommonForAll.cdt2
        Dim dfnSTOCKLEDGERPRODUCT As New ReportEssNet

        dfnSTOCKLEDGERPRODUCT = New ReportEssNet
        ' Unlike the other handlers, the dates are passed without CDate, so the callee receives
        ' whatever type cdt1 and cdt2 hold.
        dfnSTOCKLEDGERPRODUCT.StockLedgerProduct_MAIN(Me, ADOStrcnn, RepCode, T_Cdt1, T_cdt2, DispStack, DispRecord, NewP_Title, "", "", 0)
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' No report is opened for this menu item; clicking it returns immediately.
    ''' </summary>
    Private Sub BreakageExpiryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BreakageExpiryToolStripMenuItem.Click


    End Sub

End Class
