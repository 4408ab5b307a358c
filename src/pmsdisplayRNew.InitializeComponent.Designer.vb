Partial Friend Class pmsdisplayRNew
    Friend WithEvents RegularCustomerReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnulist = New System.Windows.Forms.ToolStripMenuItem()
        Me.AreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HeadQuaterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DiscountToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchemeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseReportToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierWiseProductListToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierWiseCompanyListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanyWiseSupplierListToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseNetSummaryToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseNetDetailToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierListWithProductToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseMarginComparisonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierSummaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseOrderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StockReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ALLToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StockLedgerProductToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductAnalysisReportToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductDetailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShortListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanyWiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegularCustomerReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegularCustomerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PartyProductWiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegularCustomerConjuctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListOfRegularCustomerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegularCustomerMissingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpecialReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReffByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BillWiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductWiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanyWiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SummaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommissionProductToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommissionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanyGroupWiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefBySaleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BreakageExpiryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NonMovingPartySupplierAccountToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomerWithNoBillingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrescriptionRegisterToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShedualH1RegisterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalePurchasePercentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitBtnSort = New System.Windows.Forms.ToolStripMenuItem()
        Me.AscendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DescendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToWordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToHTMLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.FindToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReplaceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnSetting = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveDefaultColPosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetDefaultColPosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnGrid = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FreezeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertColToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveColToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnSTotal = New System.Windows.Forms.ToolStripMenuItem()
        Me.SubTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearSubTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSplitBtnFunction = New System.Windows.Forms.ToolStripMenuItem()
        Me.SUMRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SUMColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator37 = New System.Windows.Forms.ToolStripSeparator()
        Me.MaxRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MaxColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.MinRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripBtnClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopupMenuOpenNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopupMenuUnfreeze = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopupMenuChangeDate = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopupMenuCurrentReportPeriod = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.ToolBar = New System.Windows.Forms.ToolStrip()
        Me.dg = New System.Windows.Forms.DataGridView()
        Me.lblGSTR = New System.Windows.Forms.Label()
        Me.UseDate1 = New System.Windows.Forms.MaskedTextBox()
        Me.UseDate2 = New System.Windows.Forms.MaskedTextBox()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.Command3 = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Combo1 = New System.Windows.Forms.ComboBox()
        Me.Frame2 = New System.Windows.Forms.Panel()
        Me.OptionButton1 = New System.Windows.Forms.RadioButton()
        Me.OptionButton2 = New System.Windows.Forms.RadioButton()
        Me.Command7 = New System.Windows.Forms.Button()
        Me.lblCallHelp = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PopupMenuForm11 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MainMenu1.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.RightToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.ToolBar.SuspendLayout()
        CType(Me.dg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        Me.PopupMenuForm11.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsToolStripMenuItem, Me.mnuSpecialReport})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(1000, 24)
        '
        'AreaToolStripMenuItem
        '
        Me.AreaToolStripMenuItem.Name = "AreaToolStripMenuItem"
        Me.AreaToolStripMenuItem.Text = "Area"
        '
        'HeadQuaterToolStripMenuItem
        '
        Me.HeadQuaterToolStripMenuItem.Name = "HeadQuaterToolStripMenuItem"
        Me.HeadQuaterToolStripMenuItem.Text = "Head Quater"
        '
        'DiscountToolStripMenuItem
        '
        Me.DiscountToolStripMenuItem.Name = "DiscountToolStripMenuItem"
        Me.DiscountToolStripMenuItem.Text = "Discount"
        '
        'SchemeToolStripMenuItem
        '
        Me.SchemeToolStripMenuItem.Name = "SchemeToolStripMenuItem"
        Me.SchemeToolStripMenuItem.Text = "Scheme"
        '
        'mnulist
        '
        Me.mnulist.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AreaToolStripMenuItem, Me.HeadQuaterToolStripMenuItem, Me.DiscountToolStripMenuItem, Me.SchemeToolStripMenuItem})
        Me.mnulist.Name = "mnulist"
        Me.mnulist.Text = "List"
        '
        'SupplierWiseProductListToolStripMenuItem1
        '
        Me.SupplierWiseProductListToolStripMenuItem1.Name = "SupplierWiseProductListToolStripMenuItem1"
        Me.SupplierWiseProductListToolStripMenuItem1.Text = "Supplier Wise Product List"
        '
        'SupplierWiseCompanyListToolStripMenuItem
        '
        Me.SupplierWiseCompanyListToolStripMenuItem.Name = "SupplierWiseCompanyListToolStripMenuItem"
        Me.SupplierWiseCompanyListToolStripMenuItem.Text = "Supplier Wise Company List"
        '
        'CompanyWiseSupplierListToolStripMenuItem1
        '
        Me.CompanyWiseSupplierListToolStripMenuItem1.Name = "CompanyWiseSupplierListToolStripMenuItem1"
        Me.CompanyWiseSupplierListToolStripMenuItem1.Text = "Company Wise Supplier List"
        '
        'PurchaseNetSummaryToolStripMenuItem1
        '
        Me.PurchaseNetSummaryToolStripMenuItem1.Name = "PurchaseNetSummaryToolStripMenuItem1"
        Me.PurchaseNetSummaryToolStripMenuItem1.Text = "Purchase Net Summary"
        '
        'PurchaseNetDetailToolStripMenuItem1
        '
        Me.PurchaseNetDetailToolStripMenuItem1.Name = "PurchaseNetDetailToolStripMenuItem1"
        Me.PurchaseNetDetailToolStripMenuItem1.Text = "Purchase Net Detail"
        '
        'SupplierListWithProductToolStripMenuItem1
        '
        Me.SupplierListWithProductToolStripMenuItem1.Name = "SupplierListWithProductToolStripMenuItem1"
        Me.SupplierListWithProductToolStripMenuItem1.Text = "Supplier List With Product"
        '
        'PurchaseMarginComparisonToolStripMenuItem
        '
        Me.PurchaseMarginComparisonToolStripMenuItem.Name = "PurchaseMarginComparisonToolStripMenuItem"
        Me.PurchaseMarginComparisonToolStripMenuItem.Text = "Purchase Margin Comparison"
        '
        'SupplierSummaryToolStripMenuItem
        '
        Me.SupplierSummaryToolStripMenuItem.Name = "SupplierSummaryToolStripMenuItem"
        Me.SupplierSummaryToolStripMenuItem.Text = "Supplier Summary"
        '
        'PurchaseOrderToolStripMenuItem
        '
        Me.PurchaseOrderToolStripMenuItem.Name = "PurchaseOrderToolStripMenuItem"
        Me.PurchaseOrderToolStripMenuItem.Text = "Purchase Order"
        '
        'PurchaseReportToolStripMenuItem1
        '
        Me.PurchaseReportToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SupplierWiseProductListToolStripMenuItem1, Me.SupplierWiseCompanyListToolStripMenuItem, Me.CompanyWiseSupplierListToolStripMenuItem1, Me.PurchaseNetSummaryToolStripMenuItem1, Me.PurchaseNetDetailToolStripMenuItem1, Me.SupplierListWithProductToolStripMenuItem1, Me.PurchaseMarginComparisonToolStripMenuItem, Me.SupplierSummaryToolStripMenuItem, Me.PurchaseOrderToolStripMenuItem})
        Me.PurchaseReportToolStripMenuItem1.Name = "PurchaseReportToolStripMenuItem1"
        Me.PurchaseReportToolStripMenuItem1.Text = "Purchase Report"
        '
        'ALLToolStripMenuItem1
        '
        Me.ALLToolStripMenuItem1.Name = "ALLToolStripMenuItem1"
        Me.ALLToolStripMenuItem1.Text = "All (Loose Qty)"
        '
        'StockLedgerProductToolStripMenuItem
        '
        Me.StockLedgerProductToolStripMenuItem.Name = "StockLedgerProductToolStripMenuItem"
        Me.StockLedgerProductToolStripMenuItem.Text = "Stock Ledger Product"
        '
        'ProductAnalysisReportToolStripMenuItem1
        '
        Me.ProductAnalysisReportToolStripMenuItem1.Name = "ProductAnalysisReportToolStripMenuItem1"
        Me.ProductAnalysisReportToolStripMenuItem1.Text = "Product Analysis Report"
        '
        'ProductDetailToolStripMenuItem
        '
        Me.ProductDetailToolStripMenuItem.Name = "ProductDetailToolStripMenuItem"
        Me.ProductDetailToolStripMenuItem.Text = "Product Detail"
        '
        'StockReportToolStripMenuItem
        '
        Me.StockReportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ALLToolStripMenuItem1, Me.StockLedgerProductToolStripMenuItem, Me.ProductAnalysisReportToolStripMenuItem1, Me.ProductDetailToolStripMenuItem})
        Me.StockReportToolStripMenuItem.Name = "StockReportToolStripMenuItem"
        Me.StockReportToolStripMenuItem.Text = "Stock Report"
        '
        'CompanyWiseToolStripMenuItem1
        '
        Me.CompanyWiseToolStripMenuItem1.Name = "CompanyWiseToolStripMenuItem1"
        Me.CompanyWiseToolStripMenuItem1.Text = "Company Wise"
        '
        'CurrentToolStripMenuItem
        '
        Me.CurrentToolStripMenuItem.Name = "CurrentToolStripMenuItem"
        Me.CurrentToolStripMenuItem.Text = "Current"
        '
        'ShortListToolStripMenuItem
        '
        Me.ShortListToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CompanyWiseToolStripMenuItem1, Me.CurrentToolStripMenuItem})
        Me.ShortListToolStripMenuItem.Name = "ShortListToolStripMenuItem"
        Me.ShortListToolStripMenuItem.Text = "Short List"
        '
        'RegularCustomerToolStripMenuItem
        '
        Me.RegularCustomerToolStripMenuItem.Name = "RegularCustomerToolStripMenuItem"
        Me.RegularCustomerToolStripMenuItem.Text = "Regular Customer"
        '
        'PartyProductWiseToolStripMenuItem1
        '
        Me.PartyProductWiseToolStripMenuItem1.Name = "PartyProductWiseToolStripMenuItem1"
        Me.PartyProductWiseToolStripMenuItem1.Text = "Party / Product Wise"
        '
        'RegularCustomerConjuctionToolStripMenuItem
        '
        Me.RegularCustomerConjuctionToolStripMenuItem.Name = "RegularCustomerConjuctionToolStripMenuItem"
        Me.RegularCustomerConjuctionToolStripMenuItem.Text = "Regular Customer Conjuction"
        '
        'ListOfRegularCustomerToolStripMenuItem
        '
        Me.ListOfRegularCustomerToolStripMenuItem.Name = "ListOfRegularCustomerToolStripMenuItem"
        Me.ListOfRegularCustomerToolStripMenuItem.Text = "List Of Regular Customer"
        '
        'RegularCustomerMissingToolStripMenuItem1
        '
        Me.RegularCustomerMissingToolStripMenuItem1.Name = "RegularCustomerMissingToolStripMenuItem1"
        Me.RegularCustomerMissingToolStripMenuItem1.Text = "Regular Customer Missing"
        '
        'RegularCustomerReportToolStripMenuItem
        '
        Me.RegularCustomerReportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RegularCustomerToolStripMenuItem, Me.PartyProductWiseToolStripMenuItem1, Me.RegularCustomerConjuctionToolStripMenuItem, Me.ListOfRegularCustomerToolStripMenuItem, Me.RegularCustomerMissingToolStripMenuItem1})
        Me.RegularCustomerReportToolStripMenuItem.Name = "RegularCustomerReportToolStripMenuItem"
        Me.RegularCustomerReportToolStripMenuItem.Text = "Regular Customer"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnulist, Me.PurchaseReportToolStripMenuItem1, Me.StockReportToolStripMenuItem, Me.ShortListToolStripMenuItem, Me.RegularCustomerReportToolStripMenuItem})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Text = "&Reports"
        '
        'BillWiseToolStripMenuItem
        '
        Me.BillWiseToolStripMenuItem.Name = "BillWiseToolStripMenuItem"
        Me.BillWiseToolStripMenuItem.Text = "Bill Wise"
        '
        'ProductWiseToolStripMenuItem
        '
        Me.ProductWiseToolStripMenuItem.Name = "ProductWiseToolStripMenuItem"
        Me.ProductWiseToolStripMenuItem.Text = "Product Wise"
        '
        'CompanyWiseToolStripMenuItem
        '
        Me.CompanyWiseToolStripMenuItem.Name = "CompanyWiseToolStripMenuItem"
        Me.CompanyWiseToolStripMenuItem.Text = "Company Wise"
        '
        'SummaryToolStripMenuItem
        '
        Me.SummaryToolStripMenuItem.Name = "SummaryToolStripMenuItem"
        Me.SummaryToolStripMenuItem.Text = "Summary"
        '
        'CommissionProductToolStripMenuItem
        '
        Me.CommissionProductToolStripMenuItem.Name = "CommissionProductToolStripMenuItem"
        Me.CommissionProductToolStripMenuItem.Text = "Commission Product"
        '
        'CommissionToolStripMenuItem
        '
        Me.CommissionToolStripMenuItem.Name = "CommissionToolStripMenuItem"
        Me.CommissionToolStripMenuItem.Text = "Commission"
        '
        'CompanyGroupWiseToolStripMenuItem1
        '
        Me.CompanyGroupWiseToolStripMenuItem1.Name = "CompanyGroupWiseToolStripMenuItem1"
        Me.CompanyGroupWiseToolStripMenuItem1.Text = "Company Group Wise"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Regular Customer Product Detail"
        '
        'RefBySaleToolStripMenuItem
        '
        Me.RefBySaleToolStripMenuItem.Name = "RefBySaleToolStripMenuItem"
        Me.RefBySaleToolStripMenuItem.Text = "Ref By Sale"
        '
        'ReffByToolStripMenuItem
        '
        Me.ReffByToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BillWiseToolStripMenuItem, Me.ProductWiseToolStripMenuItem, Me.CompanyWiseToolStripMenuItem, Me.SummaryToolStripMenuItem, Me.CommissionProductToolStripMenuItem, Me.CommissionToolStripMenuItem, Me.CompanyGroupWiseToolStripMenuItem1, Me.ToolStripMenuItem1, Me.RefBySaleToolStripMenuItem})
        Me.ReffByToolStripMenuItem.Name = "ReffByToolStripMenuItem"
        Me.ReffByToolStripMenuItem.Text = "Reff By"
        '
        'SupplierToolStripMenuItem1
        '
        Me.SupplierToolStripMenuItem1.Name = "SupplierToolStripMenuItem1"
        Me.SupplierToolStripMenuItem1.Text = "Supplier"
        '
        'BreakageExpiryToolStripMenuItem
        '
        Me.BreakageExpiryToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SupplierToolStripMenuItem1})
        Me.BreakageExpiryToolStripMenuItem.Name = "BreakageExpiryToolStripMenuItem"
        Me.BreakageExpiryToolStripMenuItem.Text = "Breakage / Expiry"
        '
        'NonMovingPartySupplierAccountToolStripMenuItem
        '
        Me.NonMovingPartySupplierAccountToolStripMenuItem.Name = "NonMovingPartySupplierAccountToolStripMenuItem"
        Me.NonMovingPartySupplierAccountToolStripMenuItem.Text = "Non Moving Party / Supplier Account"
        '
        'CustomerWithNoBillingToolStripMenuItem1
        '
        Me.CustomerWithNoBillingToolStripMenuItem1.Name = "CustomerWithNoBillingToolStripMenuItem1"
        Me.CustomerWithNoBillingToolStripMenuItem1.Text = "Customer With No Billing"
        '
        'PrescriptionRegisterToolStripMenuItem1
        '
        Me.PrescriptionRegisterToolStripMenuItem1.Name = "PrescriptionRegisterToolStripMenuItem1"
        Me.PrescriptionRegisterToolStripMenuItem1.Text = "Prescription Register"
        '
        'ShedualH1RegisterToolStripMenuItem
        '
        Me.ShedualH1RegisterToolStripMenuItem.Name = "ShedualH1RegisterToolStripMenuItem"
        Me.ShedualH1RegisterToolStripMenuItem.Text = "Shedual H1 Register"
        '
        'SalePurchasePercentToolStripMenuItem
        '
        Me.SalePurchasePercentToolStripMenuItem.Name = "SalePurchasePercentToolStripMenuItem"
        Me.SalePurchasePercentToolStripMenuItem.Text = "Sale Purchase Percent"
        '
        'mnuSpecialReport
        '
        Me.mnuSpecialReport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReffByToolStripMenuItem, Me.BreakageExpiryToolStripMenuItem, Me.NonMovingPartySupplierAccountToolStripMenuItem, Me.CustomerWithNoBillingToolStripMenuItem1, Me.PrescriptionRegisterToolStripMenuItem1, Me.ShedualH1RegisterToolStripMenuItem, Me.SalePurchasePercentToolStripMenuItem})
        Me.mnuSpecialReport.Name = "mnuSpecialReport"
        Me.mnuSpecialReport.Text = "&Special Report"
        '
        'AscendingToolStripMenuItem
        '
        Me.AscendingToolStripMenuItem.Name = "AscendingToolStripMenuItem"
        Me.AscendingToolStripMenuItem.Tag = "sortasc"
        Me.AscendingToolStripMenuItem.Text = "Ascending"
        '
        'DescendingToolStripMenuItem
        '
        Me.DescendingToolStripMenuItem.Name = "DescendingToolStripMenuItem"
        Me.DescendingToolStripMenuItem.Tag = "sortdesc"
        Me.DescendingToolStripMenuItem.Text = "Descending"
        '
        'SplitBtnSort
        '
        Me.SplitBtnSort.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AscendingToolStripMenuItem, Me.DescendingToolStripMenuItem})
        Me.SplitBtnSort.Name = "SplitBtnSort"
        Me.SplitBtnSort.Text = "Sort"
        '
        'ToExcelToolStripMenuItem
        '
        Me.ToExcelToolStripMenuItem.Name = "ToExcelToolStripMenuItem"
        Me.ToExcelToolStripMenuItem.Tag = "excel"
        Me.ToExcelToolStripMenuItem.Text = "To Excel"
        '
        'ToWordToolStripMenuItem
        '
        Me.ToWordToolStripMenuItem.Name = "ToWordToolStripMenuItem"
        Me.ToWordToolStripMenuItem.Tag = "word"
        Me.ToWordToolStripMenuItem.Text = "To Word"
        '
        'ToHTMLToolStripMenuItem
        '
        Me.ToHTMLToolStripMenuItem.Name = "ToHTMLToolStripMenuItem"
        Me.ToHTMLToolStripMenuItem.Tag = "html"
        Me.ToHTMLToolStripMenuItem.Text = "To HTML"
        '
        'ToPDFToolStripMenuItem
        '
        Me.ToPDFToolStripMenuItem.Name = "ToPDFToolStripMenuItem"
        Me.ToPDFToolStripMenuItem.Tag = "pdf"
        Me.ToPDFToolStripMenuItem.Text = "To PDF"
        '
        'ToolStripSplitBtnExport
        '
        Me.ToolStripSplitBtnExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToExcelToolStripMenuItem, Me.ToWordToolStripMenuItem, Me.ToHTMLToolStripMenuItem, Me.ToPDFToolStripMenuItem})
        Me.ToolStripSplitBtnExport.Name = "ToolStripSplitBtnExport"
        Me.ToolStripSplitBtnExport.Text = "Export"
        '
        'FindToolStripMenuItem
        '
        Me.FindToolStripMenuItem.Name = "FindToolStripMenuItem"
        Me.FindToolStripMenuItem.Tag = "find"
        Me.FindToolStripMenuItem.Text = "Find"
        '
        'ReplaceToolStripMenuItem
        '
        Me.ReplaceToolStripMenuItem.Name = "ReplaceToolStripMenuItem"
        Me.ReplaceToolStripMenuItem.Tag = "findnext"
        Me.ReplaceToolStripMenuItem.Text = "Replace"
        '
        'ToolStripSplitBtnSearch
        '
        Me.ToolStripSplitBtnSearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindToolStripMenuItem, Me.ReplaceToolStripMenuItem})
        Me.ToolStripSplitBtnSearch.Name = "ToolStripSplitBtnSearch"
        Me.ToolStripSplitBtnSearch.Text = "Search"
        '
        'SaveDefaultColPosToolStripMenuItem
        '
        Me.SaveDefaultColPosToolStripMenuItem.Name = "SaveDefaultColPosToolStripMenuItem"
        Me.SaveDefaultColPosToolStripMenuItem.Tag = "sdefcp"
        Me.SaveDefaultColPosToolStripMenuItem.Text = "Save Default Col Pos"
        '
        'GetDefaultColPosToolStripMenuItem
        '
        Me.GetDefaultColPosToolStripMenuItem.Name = "GetDefaultColPosToolStripMenuItem"
        Me.GetDefaultColPosToolStripMenuItem.Tag = "gdefcp"
        Me.GetDefaultColPosToolStripMenuItem.Text = "Get Default Col Pos"
        '
        'ToolStripSplitBtnSetting
        '
        Me.ToolStripSplitBtnSetting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveDefaultColPosToolStripMenuItem, Me.GetDefaultColPosToolStripMenuItem})
        Me.ToolStripSplitBtnSetting.Name = "ToolStripSplitBtnSetting"
        Me.ToolStripSplitBtnSetting.Text = "Setting"
        '
        'EditableToolStripMenuItem
        '
        Me.EditableToolStripMenuItem.Name = "EditableToolStripMenuItem"
        Me.EditableToolStripMenuItem.Tag = "EditGrid"
        Me.EditableToolStripMenuItem.Text = "Editable"
        '
        'SplitToolStripMenuItem
        '
        Me.SplitToolStripMenuItem.Name = "SplitToolStripMenuItem"
        Me.SplitToolStripMenuItem.Tag = "SplitGrid"
        Me.SplitToolStripMenuItem.Text = "Split"
        '
        'FreezeToolStripMenuItem
        '
        Me.FreezeToolStripMenuItem.Name = "FreezeToolStripMenuItem"
        Me.FreezeToolStripMenuItem.Tag = "FreezeGrid"
        Me.FreezeToolStripMenuItem.Text = "Freeze"
        '
        'InsertRowToolStripMenuItem
        '
        Me.InsertRowToolStripMenuItem.Name = "InsertRowToolStripMenuItem"
        Me.InsertRowToolStripMenuItem.Tag = "irow"
        Me.InsertRowToolStripMenuItem.Text = "Insert Row"
        '
        'InsertColToolStripMenuItem
        '
        Me.InsertColToolStripMenuItem.Name = "InsertColToolStripMenuItem"
        Me.InsertColToolStripMenuItem.Tag = "icol"
        Me.InsertColToolStripMenuItem.Text = "Insert Col"
        '
        'RemoveRowToolStripMenuItem
        '
        Me.RemoveRowToolStripMenuItem.Name = "RemoveRowToolStripMenuItem"
        Me.RemoveRowToolStripMenuItem.Tag = "rrow"
        Me.RemoveRowToolStripMenuItem.Text = "Remove Row"
        '
        'RemoveColToolStripMenuItem
        '
        Me.RemoveColToolStripMenuItem.Name = "RemoveColToolStripMenuItem"
        Me.RemoveColToolStripMenuItem.Tag = "rcol"
        Me.RemoveColToolStripMenuItem.Text = "Remove Col"
        '
        'ToolStripSplitBtnGrid
        '
        Me.ToolStripSplitBtnGrid.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditableToolStripMenuItem, Me.SplitToolStripMenuItem, Me.FreezeToolStripMenuItem, Me.ToolStripSeparator34, Me.InsertRowToolStripMenuItem, Me.InsertColToolStripMenuItem, Me.RemoveRowToolStripMenuItem, Me.RemoveColToolStripMenuItem})
        Me.ToolStripSplitBtnGrid.Name = "ToolStripSplitBtnGrid"
        Me.ToolStripSplitBtnGrid.Text = "Grid"
        '
        'SubTotalToolStripMenuItem
        '
        Me.SubTotalToolStripMenuItem.Name = "SubTotalToolStripMenuItem"
        Me.SubTotalToolStripMenuItem.Tag = "stotal"
        Me.SubTotalToolStripMenuItem.Text = "Sub Total"
        '
        'ClearSubTotalToolStripMenuItem
        '
        Me.ClearSubTotalToolStripMenuItem.Name = "ClearSubTotalToolStripMenuItem"
        Me.ClearSubTotalToolStripMenuItem.Tag = "ctotal"
        Me.ClearSubTotalToolStripMenuItem.Text = "Clear Sub Total"
        '
        'ToolStripSplitBtnSTotal
        '
        Me.ToolStripSplitBtnSTotal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SubTotalToolStripMenuItem, Me.ClearSubTotalToolStripMenuItem})
        Me.ToolStripSplitBtnSTotal.Name = "ToolStripSplitBtnSTotal"
        Me.ToolStripSplitBtnSTotal.Text = "Sub Total"
        '
        'SUMRowToolStripMenuItem
        '
        Me.SUMRowToolStripMenuItem.Name = "SUMRowToolStripMenuItem"
        Me.SUMRowToolStripMenuItem.Tag = "fsumr"
        Me.SUMRowToolStripMenuItem.Text = "SUM Row"
        '
        'SUMColumnToolStripMenuItem
        '
        Me.SUMColumnToolStripMenuItem.Name = "SUMColumnToolStripMenuItem"
        Me.SUMColumnToolStripMenuItem.Tag = "fsumc"
        Me.SUMColumnToolStripMenuItem.Text = "SUM Column"
        '
        'MaxRowToolStripMenuItem
        '
        Me.MaxRowToolStripMenuItem.Name = "MaxRowToolStripMenuItem"
        Me.MaxRowToolStripMenuItem.Tag = "fmaxr"
        Me.MaxRowToolStripMenuItem.Text = "Max Row"
        '
        'MaxColumnToolStripMenuItem
        '
        Me.MaxColumnToolStripMenuItem.Name = "MaxColumnToolStripMenuItem"
        Me.MaxColumnToolStripMenuItem.Tag = "fmaxc"
        Me.MaxColumnToolStripMenuItem.Text = "Max Column"
        '
        'MinRowToolStripMenuItem
        '
        Me.MinRowToolStripMenuItem.Name = "MinRowToolStripMenuItem"
        Me.MinRowToolStripMenuItem.Tag = "fminr"
        Me.MinRowToolStripMenuItem.Text = "Min Row"
        '
        'MinColumnToolStripMenuItem
        '
        Me.MinColumnToolStripMenuItem.Name = "MinColumnToolStripMenuItem"
        Me.MinColumnToolStripMenuItem.Tag = "fminc"
        Me.MinColumnToolStripMenuItem.Text = "Min Column"
        '
        'ToolStripSplitBtnFunction
        '
        Me.ToolStripSplitBtnFunction.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SUMRowToolStripMenuItem, Me.SUMColumnToolStripMenuItem, Me.ToolStripSeparator37, Me.MaxRowToolStripMenuItem, Me.MaxColumnToolStripMenuItem, Me.ToolStripSeparator38, Me.MinRowToolStripMenuItem, Me.MinColumnToolStripMenuItem})
        Me.ToolStripSplitBtnFunction.Name = "ToolStripSplitBtnFunction"
        Me.ToolStripSplitBtnFunction.Text = "Function"
        '
        'ToolStripBtnClose
        '
        Me.ToolStripBtnClose.Name = "ToolStripBtnClose"
        Me.ToolStripBtnClose.Text = "Close"
        '
        'PopupMenuOpenNew
        '
        Me.PopupMenuOpenNew.Name = "PopupMenuOpenNew"
        Me.PopupMenuOpenNew.Text = "Open New"
        '
        'PopupMenuUnfreeze
        '
        Me.PopupMenuUnfreeze.Name = "PopupMenuUnfreeze"
        Me.PopupMenuUnfreeze.Text = "Unfreeze"
        '
        'PopupMenuChangeDate
        '
        Me.PopupMenuChangeDate.Name = "PopupMenuChangeDate"
        Me.PopupMenuChangeDate.Text = "Change Date"
        '
        'PopupMenuCurrentReportPeriod
        '
        Me.PopupMenuCurrentReportPeriod.Name = "PopupMenuCurrentReportPeriod"
        Me.PopupMenuCurrentReportPeriod.Text = "Current Report Period"
        '
        'ToolStripContainer1
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.dg)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.lblGSTR)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.UseDate1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.UseDate2)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.Command1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.Command3)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.btnClose)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.Combo1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.Frame2)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.lblCallHelp)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.RightToolStripPanel.Controls.Add(Me.ToolBar)
        Me.ToolStripContainer1.Size = New System.Drawing.Size(1000, 576)
        AddHandler Me.ToolStripContainer1.ContentPanel.MouseDown, AddressOf Me.ToolStripContainer1_ContentPanel_MouseDown
        '
        'ToolBar
        '
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SplitBtnSort, Me.ToolStripSplitBtnExport, Me.ToolStripSplitBtnSearch, Me.ToolStripSplitBtnSetting, Me.ToolStripSplitBtnGrid, Me.ToolStripSplitBtnSTotal, Me.ToolStripSplitBtnFunction, Me.ToolStripBtnClose})
        Me.ToolBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolBar.Location = New System.Drawing.Point(0, 3)
        Me.ToolBar.Name = "ToolBar"
        '
        'lblGSTR
        '
        Me.lblGSTR.Location = New System.Drawing.Point(3, 28)
        Me.lblGSTR.Name = "lblGSTR"
        Me.lblGSTR.Size = New System.Drawing.Size(400, 20)
        '
        'UseDate1
        '
        Me.UseDate1.Location = New System.Drawing.Point(3, 3)
        Me.UseDate1.Mask = "##/##/####"
        Me.UseDate1.Name = "UseDate1"
        Me.UseDate1.Size = New System.Drawing.Size(80, 20)
        Me.UseDate1.TabIndex = 1
        '
        'UseDate2
        '
        Me.UseDate2.Location = New System.Drawing.Point(88, 3)
        Me.UseDate2.Mask = "##/##/####"
        Me.UseDate2.Name = "UseDate2"
        Me.UseDate2.Size = New System.Drawing.Size(80, 20)
        Me.UseDate2.TabIndex = 2
        '
        'Command1
        '
        Me.Command1.Location = New System.Drawing.Point(173, 2)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(60, 22)
        Me.Command1.TabIndex = 3
        Me.Command1.Text = "OK"
        '
        'Command3
        '
        Me.Command3.Location = New System.Drawing.Point(238, 2)
        Me.Command3.Name = "Command3"
        Me.Command3.Size = New System.Drawing.Size(60, 22)
        Me.Command3.TabIndex = 4
        Me.Command3.Text = "Tools"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(303, 2)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(60, 22)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "Close"
        '
        'Combo1
        '
        Me.Combo1.Location = New System.Drawing.Point(368, 3)
        Me.Combo1.Name = "Combo1"
        Me.Combo1.Size = New System.Drawing.Size(100, 21)
        Me.Combo1.TabIndex = 6
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.OptionButton1)
        Me.Frame2.Controls.Add(Me.OptionButton2)
        Me.Frame2.Controls.Add(Me.Command7)
        Me.Frame2.Location = New System.Drawing.Point(3, 50)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Size = New System.Drawing.Size(260, 26)
        '
        'OptionButton1
        '
        Me.OptionButton1.Location = New System.Drawing.Point(3, 3)
        Me.OptionButton1.Name = "OptionButton1"
        Me.OptionButton1.Size = New System.Drawing.Size(85, 20)
        Me.OptionButton1.Text = "Ascending"
        '
        'OptionButton2
        '
        Me.OptionButton2.Location = New System.Drawing.Point(90, 3)
        Me.OptionButton2.Name = "OptionButton2"
        Me.OptionButton2.Size = New System.Drawing.Size(90, 20)
        Me.OptionButton2.Text = "Descending"
        '
        'Command7
        '
        Me.Command7.Location = New System.Drawing.Point(185, 2)
        Me.Command7.Name = "Command7"
        Me.Command7.Size = New System.Drawing.Size(60, 22)
        Me.Command7.Text = "Sort"
        '
        'lblCallHelp
        '
        Me.lblCallHelp.Location = New System.Drawing.Point(473, 6)
        Me.lblCallHelp.Name = "lblCallHelp"
        Me.lblCallHelp.Size = New System.Drawing.Size(40, 16)
        Me.lblCallHelp.Text = "Help"
        '
        'dg
        '
        Me.dg.AllowDrop = True
        Me.dg.AllowUserToAddRows = False
        Me.dg.DefaultCellStyle.BackColor = System.Drawing.Color.White
        Me.dg.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dg.Location = New System.Drawing.Point(3, 80)
        Me.dg.Name = "dg"
        Me.dg.Size = New System.Drawing.Size(880, 468)
        Me.dg.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'PopupMenuForm11
        '
        Me.PopupMenuForm11.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopupMenuOpenNew, Me.PopupMenuUnfreeze, Me.PopupMenuChangeDate, Me.PopupMenuCurrentReportPeriod})
        Me.PopupMenuForm11.Name = "PopupMenuForm11"
        '
        'pmsdisplayRNew
        '
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Controls.Add(Me.MainMenu1)
        Me.MainMenuStrip = Me.MainMenu1
        Me.Name = "pmsdisplayRNew"
        Me.Text = "Retail Counter Reports"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ContentPanel.PerformLayout()
        Me.ToolStripContainer1.RightToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.RightToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.ToolBar.ResumeLayout(False)
        Me.ToolBar.PerformLayout()
        CType(Me.dg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.PopupMenuForm11.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
