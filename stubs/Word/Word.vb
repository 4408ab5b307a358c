' Stands in for Microsoft.Office.Interop.Word (Word automation): the types the grid export names; when the application is made visible, the documents' tables are written as tab-separated text to a file in the temp folder and its path is printed.
Imports System.Runtime.InteropServices
Namespace Global.Microsoft.Office.Interop.Word
    Public Enum WdWindowState
        wdWindowStateMaximize = 1
    End Enum

    Public Enum WdBorderType
        wdBorderTop = -1
        wdBorderLeft = -2
        wdBorderBottom = -3
        wdBorderRight = -4
        wdBorderHorizontal = -5
        wdBorderVertical = -6
    End Enum

    Public Enum WdLineStyle
        wdLineStyleNone = 0
    End Enum

    <ProgId("Word.Application")>
    Public Class Application
        Private _visible As Boolean
        Public ReadOnly Property Documents As New Documents
        Public Property WindowState As WdWindowState

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                ' The caller fills the document after showing it, so the text is written once it returns to the message loop.
                If value And Not _visible Then AddHandler System.Windows.Forms.Application.Idle, AddressOf WriteDocuments
                _visible = value
            End Set
        End Property

        Private Sub WriteDocuments(ByVal sender As Object, ByVal e As EventArgs)
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf WriteDocuments
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "QuareNex-word-" & Now.Ticks & ".txt")
            Using w As New IO.StreamWriter(path)
                For Each d As Document In Documents
                    For Each t As Table In d.Tables
                        For r As Integer = 0 To t.CellTexts.GetUpperBound(0)
                            Dim texts(t.CellTexts.GetUpperBound(1)) As String
                            For c As Integer = 0 To texts.Length - 1
                                texts(c) = t.CellTexts(r, c)
                            Next
                            w.WriteLine(String.Join(vbTab, texts))
                        Next
                    Next
                Next
            End Using
            Console.WriteLine(path)
        End Sub
    End Class

    Public Class Documents
        Inherits List(Of Document)

        Public Overloads Function Add() As Document
            Dim d As New Document
            MyBase.Add(d)
            Return d
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property Tables As New Tables

        Public Function Range(Optional ByVal Start As Object = Nothing, Optional ByVal [End] As Object = Nothing) As Range
            ' The range returned is tied to no text, so reading Text gives an empty string and
            ' setting it is dropped, whereas Word's range covers the document's content.
            Return New Range(Nothing, 0, 0)
        End Function
    End Class

    Public Class Tables
        Inherits List(Of Table)

        ''' <summary>
        ''' The Range argument is ignored, while Word places the table at that range.
        ''' </summary>
        Public Overloads Function Add(ByVal Range As Range, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
            Dim t As New Table(NumRows, NumColumns)
            MyBase.Add(t)
            Return t
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Table
            Get
                Return MyBase.Item(Index - 1)
            End Get
        End Property
    End Class

    Public Class Table
        Friend ReadOnly CellTexts As String(,)
        Private ReadOnly _borders As New Dictionary(Of WdBorderType, Border)

        Friend Sub New(ByVal rows As Integer, ByVal columns As Integer)
            ReDim CellTexts(rows - 1, columns - 1)
        End Sub

        Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            Return New Cell(New Range(Me, Row, Column))
        End Function

        Public ReadOnly Property Borders(ByVal Index As WdBorderType) As Border
            Get
                ' Border settings are kept but never reach the written text.
                If Not _borders.ContainsKey(Index) Then _borders(Index) = New Border
                Return _borders(Index)
            End Get
        End Property
    End Class

    Public Class Border
        Public Property LineStyle As WdLineStyle
    End Class

    Public Class Cell
        Public ReadOnly Property Range As Range

        Friend Sub New(ByVal r As Range)
            Range = r
        End Sub
    End Class

    Public Class Range
        Private ReadOnly table As Table, row As Integer, column As Integer

        Friend Sub New(ByVal t As Table, ByVal r As Integer, ByVal c As Integer)
            table = t : row = r : column = c
        End Sub

        Public Property Text As String
            Get
                ' A cell's text comes back exactly as it was set, without the end-of-cell mark
                ' (carriage return and bell) that Word appends.
                Return If(table Is Nothing, "", table.CellTexts(row - 1, column - 1))
            End Get
            Set(ByVal value As String)
                If table IsNot Nothing Then table.CellTexts(row - 1, column - 1) = value
            End Set
        End Property
    End Class
End Namespace
