' Adds a right-click "Add To Favorite" helper to the form's menu items and works out each item's
' full caption path and top-level menu name. AddHandlerForMouseClick walks a menu's drop-down tree
' and attaches MouseDown and Click handlers to every ToolStripMenuItem below it. A right-click on
' an item with no children stores that item in Mymenujk, adds a temporary "Add To Favorite" child
' and opens it. SendToFavorite later reads Mymenujk, and fav_DropDownClosed removes the temporary
' child when the drop-down closes. Left-clicks and clicks on leaf items skip items under
' mnureport, mnuservice, mnuutl, mnuHelp or mnuWindow and the mnupurexit item, then build the
' caption path.
Partial Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Designer-created controls declared WithEvents, so Handles clauses can bind to their events.
    ''' </summary>
    Public WithEvents MenuSaveMakeDefaultSetting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MenuOverwriteSetting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ColReportSavedBox As System.Windows.Forms.ToolStripComboBox
    Public WithEvents SettingMakeDefault As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DelSetting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SettingBox As System.Windows.Forms.ToolStrip
    Public WithEvents ComboSavedBox As System.Windows.Forms.ToolStripComboBox
    ''' <summary>
    ''' Each handler is removed before it is added, so calling this again on the same menu leaves
    ''' one subscription per event instead of stacking duplicates. Separators and other non-menu
    ''' items fail the type test and are skipped, and an exception on one item is swallowed so the
    ''' remaining items still get wired.
    ''' </summary>
    Private Sub AddHandlerForMouseClick(ByVal mnu As ToolStripMenuItem)
        For Each MenuItemOrSeparator As Object In mnu.DropDownItems
            Try
                If TypeOf MenuItemOrSeparator Is ToolStripMenuItem Then
                    Dim mnuChild As ToolStripMenuItem = DirectCast(MenuItemOrSeparator, ToolStripMenuItem)
                    RemoveHandler mnuChild.MouseDown, AddressOf SendToFavoritemnu_Click
                    AddHandler mnuChild.MouseDown, AddressOf SendToFavoritemnu_Click
                    RemoveHandler mnuChild.Click, AddressOf SendToFavoritemnuClick
                    AddHandler mnuChild.Click, AddressOf SendToFavoritemnuClick
                    ' Recursion reaches every nesting level and stops at a leaf, whose
                    ' DropDownItems is empty.
                    AddHandlerForMouseClick(DirectCast(MenuItemOrSeparator, ToolStripMenuItem))
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Handles MouseDown rather than Click, because only MouseEventArgs reports which button was
    ''' pressed.
    ''' </summary>
    Private Sub SendToFavoritemnu_Click(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim mnu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            ' Kept in a field because SendToFavorite receives the new helper item as its sender,
            ' not the item that was right-clicked.
            Mymenujk = CType(sender, ToolStripMenuItem)
            Dim SendToFavoritemnu As New ToolStripMenuItem
            SendToFavoritemnu.Text = "Add To Favorite"
            SendToFavoritemnu.BackColor = Color.Azure
            RemoveHandler SendToFavoritemnu.Click, AddressOf SendToFavorite
            ' Removing first keeps repeated right-clicks on the same item from attaching
            ' fav_DropDownClosed more than once.
            RemoveHandler mnu.DropDownClosed, AddressOf fav_DropDownClosed
            AddHandler SendToFavoritemnu.Click, AddressOf SendToFavorite
            AddHandler mnu.DropDownClosed, AddressOf fav_DropDownClosed
            ' Only items with no children get the helper. An item that already has a drop-down,
            ' including one whose helper is still present, is left unchanged.
            If mnu.HasDropDownItems Then
            Else
                mnu.DropDownItems.Add(SendToFavoritemnu)
                mnu.ShowDropDown()
            End If
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim mnu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If Not mnu.HasDropDownItems Then
                Dim mymenutextleftclick As String = ""

                Dim mymenutextreporthwclick As String = ""
                ' mymenutextreporthwclick is passed ByRef and ends up holding the same top-level
                ' name that is returned.
                mymenutextleftclick = JK_GetMenuTopParent(CType(mnu, ToolStripMenuItem), mymenutextreporthwclick)
                If mymenutextleftclick = "mnureport" Or mymenutextleftclick = "mnuservice" Or mymenutextleftclick = "mnuutl" Or mymenutextleftclick = "mnuHelp" Or mymenutextleftclick = "mnuWindow" Then
                Else
                    If mnu.Name <> "mnupurexit" Then
                        Dim adddrpdown As String = mnu.Text()
                        adddrpdown = JK_GetFullMenuCaption(CType(mnu, ToolStripMenuItem), adddrpdown)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Click counterpart of the left-button branch above, with the same top-level and mnupurexit
    ''' filters.
    ''' </summary>
    Private Sub SendToFavoritemnuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim mnu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        If Not mnu.HasDropDownItems Then
            Dim mymenutextleftclick As String = ""
            Dim mymenutextreportclick As String = ""
            mymenutextleftclick = JK_GetMenuTopParent(CType(mnu, ToolStripMenuItem), mymenutextreportclick)
            If mymenutextleftclick = "mnureport" Or mymenutextleftclick = "mnuservice" Or mymenutextleftclick = "mnuutl" Or mymenutextleftclick = "mnuHelp" Or mymenutextleftclick = "mnuWindow" Then
            Else
                If mnu.Name <> "mnupurexit" Then
                    Dim adddrpdown As String = mnu.Text()
                    adddrpdown = JK_GetFullMenuCaption(CType(mnu, ToolStripMenuItem), adddrpdown)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the caption from the item up to the root. For example, for Save under Edit under
    ''' File, the caption becomes "Edit &gt; Save", then "File &gt; Edit &gt; Save", and the
    ''' recursion stops at File because it has no owning menu item.
    ''' </summary>
    Public Function JK_GetFullMenuCaption(ByVal mnu As ToolStripMenuItem, ByRef mnucaption As String)
        Try
            ' CType throws if OwnerItem is a different kind of ToolStripItem. The empty Catch then
            ' lets the caption built so far be returned.
            Dim ParentMenu As ToolStripMenuItem = CType(mnu.OwnerItem, ToolStripMenuItem)
            If ParentMenu Is Nothing Then Return mnucaption
            mnucaption = ParentMenu.Text & " > " & mnucaption
            ' The recursive call updates mnucaption through ByRef, which is why its return value
            ' can be ignored here.
            JK_GetFullMenuCaption(ParentMenu, mnucaption)
        Catch ex As Exception
        End Try
        Return mnucaption
    End Function
    ''' <summary>
    ''' Climbs owners until none is left, leaving the topmost name in mnuName. For example, for C
    ''' under B under A, mnuName goes "C", then "B", then "A", and "A" is returned.
    ''' </summary>
    Public Function JK_GetMenuTopParent(ByVal mnu As ToolStripMenuItem, Optional ByRef mnuName As String = "")
        Try
            mnuName = mnu.Name
            Dim ParentMenu As ToolStripMenuItem = CType(mnu.OwnerItem, ToolStripMenuItem)
            If ParentMenu Is Nothing Then Return mnuName
            mnuName = ParentMenu.Name
            JK_GetMenuTopParent(ParentMenu, mnuName)
        Catch ex As Exception
        End Try
        Return mnuName
    End Function
    ''' <summary>
    ''' Runs when the temporary helper is clicked. The path is built from the item saved by the most
    ''' recent right-click.
    ''' </summary>
    Private Sub SendToFavorite(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim mymenutext As String = Mymenujk.Text()
        mymenutext = JK_GetFullMenuCaption(Mymenujk, mymenutext)
    End Sub
    ''' <summary>
    ''' Finds the helper added on right-click by its caption, removes it, and reopens the parent's
    ''' drop-down.
    ''' </summary>
    Private Sub fav_DropDownClosed(sender As Object, e As EventArgs)
        Try
            Dim menu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If menu.HasDropDownItems Then
                Dim i As Integer = 0
                For i = 0 To menu.DropDownItems.Count - 1
                    If menu.DropDownItems(i).Text = "Add To Favorite" Then ' as names may be blank
                        Dim menurem As New ToolStripMenuItem
                        menurem = menu.DropDownItems(i)
                        menu.DropDownItems.Remove(menurem)
                        menu.ShowDropDown()
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub



    ''' <summary>
    ''' Further designer-created menu items, all declared WithEvents for event binding.
    ''' </summary>
    Public WithEvents GSTInputOutputReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents GSTIOOnSaleBasicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HSNSummaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HSNSummaryToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HSNBillCopyDateWiseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HSNBillCopyDateWiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TaxStructureListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HSNWiseTaxListWithTaxPlanToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ReverseChargeReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents AdvanceReceiptReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents AdvancePaymentReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents InterIntraStateIOReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnureversecharge As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DailyProductReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaleWithoutOrderAndQuotationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents StockRegisterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DayWiseStockReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MonthlySaleOutstandingReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaleRegisterBillWiseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
