Partial Friend Class pmsdisplayRNew
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
        Me.MDIParent = Nothing
		'Add any initialization after the InitializeComponent() call
        For Each obj As ToolStripMenuItem In Me.MainMenu1.Items
            Me.AddHandlerForMouseClick(obj)
        Next
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Command3 As System.Windows.Forms.Button
    Public WithEvents Combo3 As System.Windows.Forms.ComboBox
    Public WithEvents UseDate2 As System.Windows.Forms.MaskedTextBox
    Public WithEvents UseDate1 As System.Windows.Forms.MaskedTextBox
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Combo2 As System.Windows.Forms.ComboBox
    Public WithEvents Command7 As System.Windows.Forms.Button
    Public WithEvents OptionButton2 As System.Windows.Forms.RadioButton
    Public WithEvents OptionButton1 As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.Panel
    Public WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Public WithEvents Combo1 As System.Windows.Forms.ComboBox
    Public WithEvents Command1 As System.Windows.Forms.Button
    Private Mymenujk As New ToolStripMenuItem
    Public WithEvents _Label8_3 As System.Windows.Forms.Label
    Public WithEvents lblGSTR As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label8 As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents mnurptsalesstockstatdetail As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnulist As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PopupMenuOpenNew As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PopupMenuUnfreeze As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PopupMenuChangeDate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PopupMenuCurrentReportPeriod As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PopupMenuForm11 As System.Windows.Forms.ContextMenuStrip
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip

	Public DispRecord(100, 40) As Object
	Public DispStack As Short = -1
    Public retval2 As System.Collections.Specialized.ListDictionary = New System.Collections.Specialized.ListDictionary()
#End Region
End Class
