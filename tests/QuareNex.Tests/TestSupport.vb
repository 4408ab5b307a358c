Imports System.IO
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh data folder made from src/Database/pms.sql, with the test's own rows, and the dialogs
''' a report opens answered as a user would.
''' </summary>
Module TestSupport
    ''' <summary>Disposes the windows an earlier test left open, on the tests' own thread.</summary>
    Public Sub CloseWindows()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
    End Sub

    Public Function NewDatabase(ParamArray Rows() As String) As String
        CloseWindows()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "quarenex-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim schema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pms.sql"))
        For Each name As String In {"pms4.accdb", "pmsur4.accdb"}
            Using cn As New SqliteConnection("Data Source=" & Path.Combine(dir, name))
                cn.Open()
                Using cmd As SqliteCommand = cn.CreateCommand()
                    cmd.CommandText = schema & If(name = "pms4.accdb", String.Join(";" & vbLf, Rows), "")
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Next
        Environment.SetEnvironmentVariable("PMS_DATA_DIR", dir)
        QuareNex.pmsConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=D:\Sample\PMSWNET\pms4.accdb;Persist Security Info=False"
        QuareNex.ADOStrcnn = QuareNex.pmsConnectionString
        Return dir
    End Function

    ''' <summary>The text each cell of a grid row shows, trimmed.</summary>
    Public Function Cells(ByVal grid As DataGridView, ByVal row As Integer) As String()
        Return grid.Rows(row).Cells.Cast(Of DataGridViewCell)().Select(AddressOf CellText).ToArray()
    End Function

    ''' <summary>The text each cell of a grid column shows, trimmed.</summary>
    Public Function Column(ByVal grid As DataGridView, ByVal col As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CellText(r.Cells(col))).ToArray()
    End Function

    ''' <summary>The whole grid as text: a line a row, its cells joined by "|".</summary>
    Public Function Grid(ByVal dg As DataGridView) As String
        Return String.Join(vbLf, Enumerable.Range(0, dg.Rows.Count).Select(Function(r) String.Join("|", Cells(dg, r))))
    End Function

    ''' <summary>The width of each visible column of a grid after its check column.</summary>
    Public Function ColumnWidths(ByVal grid As DataGridView) As Integer()
        Return grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible AndAlso c.Index > 0).Select(Function(c) c.Width).ToArray()
    End Function

    Private Function CellText(ByVal c As DataGridViewCell) As String
        Return Trim(CStr(If(IsDBNull(c.Value), "", If(c.Value, ""))))
    End Function

    ''' <summary>Opens a report window as MDIParent1's menu does.</summary>
    Public Function OpenReportWindow() As QuareNex.pmsdisplayRNew
        CloseWindows()
        Dim main As New QuareNex.MDIParent1
        main.Show()
        main.SupplierReportToolStripMenuItem.PerformClick()
        Return CType(main.ActiveMdiChild, QuareNex.pmsdisplayRNew)
    End Function
End Module

''' <summary>
''' Answers the modal dialogs a click opens, in order: each answer waits for an open dialog of its
''' type, fills it and presses its button.
''' </summary>
Public Class DialogAnswers
    Private ReadOnly Answers As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents Poll As New Timer With {.Interval = 50}

    Public Function Answer(Of T As Form)(ByVal act As Action(Of T)) As DialogAnswers
        Answers.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) act(CType(f, T))))
        Poll.Start()
        Return Me
    End Function

    ''' <summary>Types the period into the date dialog and presses OK.</summary>
    Public Function Dates(ByVal FromText As String, ByVal ToText As String) As DialogAnswers
        Return Answer(Of QuareNex.SK_FrmDateDialog)(
            Sub(d)
                d.MaskedTextBox1.Text = FromText
                d.MaskedTextBox2.Text = ToText
                d.OK_Button.PerformClick()
            End Sub)
    End Function

    ''' <summary>Lets act tick rows in the selection dialog, then presses OK.</summary>
    Public Function Selection(Optional ByVal act As Action(Of QuareNex.JK_FrmCusparty) = Nothing) As DialogAnswers
        Return Answer(Of QuareNex.JK_FrmCusparty)(
            Sub(f)
                If act IsNot Nothing Then act(f)
                f.OK_Button.PerformClick()
            End Sub)
    End Function

    ''' <summary>Ticks (column 0) each row of the grid that has a cell showing one of the texts.</summary>
    Public Shared Sub TickRows(ByVal grid As DataGridView, ParamArray Texts() As String)
        For Each r As DataGridViewRow In grid.Rows
            For Each c As DataGridViewCell In r.Cells
                If Texts.Contains(Trim(Convert.ToString(c.Value))) Then r.Cells(0).Value = True
            Next
        Next
    End Sub

    Public ReadOnly Property Pending As Integer
        Get
            Return Answers.Count
        End Get
    End Property

    Private Sub Poll_Tick(sender As Object, e As EventArgs) Handles Poll.Tick
        If Answers.Count = 0 Then Poll.Stop() : Exit Sub
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Modal AndAlso f.GetType() Is Answers.Peek().Key Then
                Answers.Dequeue().Value.Invoke(f)
                Exit For
            End If
        Next
    End Sub
End Class

''' <summary>Every test class runs in this one collection; its fixture opens the display first and closes the last windows.</summary>
<CollectionDefinition("Windows")>
Public Class WindowsCollection
    Implements ICollectionFixture(Of WindowsFixture)
End Class

Public Class WindowsFixture
    Implements IDisposable

    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(ByVal display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Opens the X display once before the first window. Now and then Mono's first window failed
    ''' with "Could not open display" under xvfb-run; with a connection opened first it has not.
    ''' </summary>
    Public Sub New()
        For tries As Integer = 1 To 40
            Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
            If display <> IntPtr.Zero Then XCloseDisplay(display) : Exit For
            Console.Error.WriteLine("X display " & Environment.GetEnvironmentVariable("DISPLAY") & " not open yet (try " & tries & ")")
            Threading.Thread.Sleep(500)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestSupport.CloseWindows()
    End Sub
End Class
