' Stands in for Excel automation (CreateObject("Excel.Application"), used late-bound): keeps the cells written; when made visible, writes the active sheet as a .csv file in the temp folder and prints its path.
Imports System.Runtime.InteropServices
Namespace Global.ExcelStandIn
    <ProgId("Excel.Application")>
    Public Class Application
        Private _visible As Boolean
        ''' <summary>
        ''' Fixed here; Excel reports the version actually installed.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Workbooks As New Workbooks

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        Public ReadOnly Property Cells() As Range
            Get
                Return ActiveWorkbook.Sheets(1).Cells()
            End Get
        End Property

        Public Property Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Object
            Get
                Return ActiveWorkbook.Sheets(1).Cells(RowIndex, ColumnIndex)
            End Get
            Set(ByVal value As Object)
                ActiveWorkbook.Sheets(1).Cells(RowIndex, ColumnIndex) = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If value And Not _visible Then
                    Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "QuareNex-excel-" & Now.Ticks & ".csv")
                    IO.File.WriteAllText(path, ActiveWorkbook.Sheets(1).ToCsv())
                    Console.WriteLine(path)
                End If
                _visible = value
            End Set
        End Property

        ''' <summary>The stand-in runs inside this process, so there is no program to end.</summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Friend Active As Workbook

        ''' <summary>
        ''' Replaces the single workbook this stub tracks; Excel keeps earlier workbooks open
        ''' alongside the new one.
        ''' </summary>
        Public Function Add() As Workbook
            Active = New Workbook
            Return Active
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _sheet As New Worksheet

        Public ReadOnly Property Sheets(ByVal Index As Integer) As Worksheet
            Get
                If Index <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
                Return _sheet
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend Const MaxRows As Integer = 1048576, MaxColumns As Integer = 16384
        Friend ReadOnly Values As New Dictionary(Of (Integer, Integer), Object)

        Public ReadOnly Property Rows As Rows = New Rows(MaxRows)

        Public ReadOnly Property Cells() As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns)
            End Get
        End Property

        Public Property Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Object
            Get
                Return New Range(Me, CInt(RowIndex), CInt(ColumnIndex), CInt(RowIndex), CInt(ColumnIndex))
            End Get
            Set(ByVal value As Object)
                Values((CInt(RowIndex), CInt(ColumnIndex))) = value
            End Set
        End Property

        Public Function Range(ByVal Cell1 As Range, ByVal Cell2 As Range) As Range
            Return New Range(Me, Math.Min(Cell1.Row1, Cell2.Row1), Math.Min(Cell1.Column1, Cell2.Column1), Math.Max(Cell1.Row2, Cell2.Row2), Math.Max(Cell1.Column2, Cell2.Column2))
        End Function

        Friend Function ToCsv() As String
            Dim lastRow As Integer = 0, lastColumn As Integer = 0
            For Each k In Values.Keys
                lastRow = Math.Max(lastRow, k.Item1)
                lastColumn = Math.Max(lastColumn, k.Item2)
            Next
            Dim sb As New Text.StringBuilder
            For r As Integer = 1 To lastRow
                For c As Integer = 1 To lastColumn
                    If c > 1 Then sb.Append(",")
                    Dim v As Object = Nothing
                    If Values.TryGetValue((r, c), v) AndAlso v IsNot Nothing AndAlso Not IsDBNull(v) Then
                        Dim s As String = CStr(v)
                        If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
                        sb.Append(s)
                    End If
                Next
                sb.Append(vbCrLf)
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class Rows
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal n As Integer)
            Count = n
        End Sub
    End Class

    Public Class Range
        Private ReadOnly sheet As Worksheet
        Friend ReadOnly Row1, Column1, Row2, Column2 As Integer
        Public ReadOnly Property Font As New Font
        ''' <summary>
        ''' NumberFormat, HorizontalAlignment and Font.Bold are only stored here, and the CSV
        ''' ignores them; Excel formats the cells with them.
        ''' </summary>
        Public Property NumberFormat As Object
        Public Property HorizontalAlignment As Object

        Friend Sub New(ByVal s As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            sheet = s : Row1 = r1 : Column1 = c1 : Row2 = r2 : Column2 = c2
        End Sub

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(sheet, 1, Column1, Worksheet.MaxRows, Column2)
            End Get
        End Property

        Public Property Value As Object
            Get
                ' Gives only the top-left cell's value here; Excel returns a two-dimensional array
                ' for a range of several cells.
                Dim v As Object = Nothing
                sheet.Values.TryGetValue((Row1, Column1), v)
                Return v
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is Array Then
                    Dim a As Array = CType(value, Array)
                    ' A range larger than the array leaves its extra cells untouched here, where
                    ' Excel fills them with #N/A.
                    For i As Integer = 0 To Math.Min(Row2 - Row1, a.GetUpperBound(0) - a.GetLowerBound(0))
                        For j As Integer = 0 To Math.Min(Column2 - Column1, a.GetUpperBound(1) - a.GetLowerBound(1))
                            sheet.Values((Row1 + i, Column1 + j)) = a.GetValue(a.GetLowerBound(0) + i, a.GetLowerBound(1) + j)
                        Next
                    Next
                Else
                    For r As Integer = Row1 To Row2
                        For c As Integer = Column1 To Column2
                            sheet.Values((r, c)) = value
                        Next
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Both do nothing here; Excel draws the border or fits the column widths.
        ''' </summary>
        Public Sub BorderAround(Optional ByVal LineStyle As Object = Nothing)
        End Sub

        Public Sub AutoFit()
        End Sub
    End Class

    Public Class Font
        Public Property Bold As Object
    End Class
End Namespace
