' Declares the dialogs, report menu items and a few form-level state fields for a Windows Forms
' form whose menu offers sale, purchase, expense, stock-ledger, final-statement and
' regular-customer reports. The menu items are declared WithEvents, so methods with Handles
' clauses on them receive their Click and other events. The dialogs are plain Public fields,
' shared by whatever code opens files, saves, picks fonts or colours, or prints from this form.
Imports LoadXMLSetting
Imports System.Net.Mail
Imports ExcelHW = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class pmsdisplayRNew
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' As reference fields these start as Nothing, so each must be assigned before use or a
    ''' NullReferenceException follows.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public CommonDialog1Font As System.Windows.Forms.FontDialog
    Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    Public CommonDialog1Print As System.Windows.Forms.PrintDialog
    ''' <summary>
    ''' With WithEvents, assigning a new item to one of these fields moves its Handles-bound
    ''' handlers to the new item, and setting it to Nothing unhooks them.
    ''' </summary>
    Friend WithEvents ToolStripDDButton As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnOption As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator45 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator46 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaleReportToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurchaseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OtherReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FinalStatementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompanyWiseBillWiseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurchaseAndSaleReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthlyExpenseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateWiseBillWiseExpenseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IncomeAndExpenseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MonthlySummaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuaccountbookssales As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuaccountbookssalesdatewise As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The short type name resolves through the System.Windows.Forms import, so it is the same type
    ''' as the fully qualified declarations above.
    ''' </summary>
    Friend WithEvents MonthlySummaryToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents RegularCustomerConjuctionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ListOfRegularCustomerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RegularCustomerMissingToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents StockLedgerProductToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' As a Short this can only hold column indexes up to 32767.
    ''' </summary>
    Public intDragColumn As Short 'Variable to hold index of dragged column
    ''' <summary>
    ''' Declared with Dim at class level, so it is Private to this form.
    ''' </summary>
    Dim NewWinFlag As Short
    ''' <summary>
    ''' Typed Object, so it accepts any value, and tests against it depend on the runtime type of
    ''' what was stored.
    ''' </summary>
    Dim IsMaskDateBlank As Object
End Class
