' Stands in for the Access (ACE) SQL dialect: rewrites the Access SQL the program sends into SQLite SQL.
Imports System.Globalization

Namespace Global.System.Data.OleDb
    Friend NotInheritable Class AccessSql
        Private Class Tok
            Public Kind As Char
            Public Text As String
            Public Sub New(kind As Char, text As String)
                Me.Kind = kind
                Me.Text = text
            End Sub
        End Class

        ''' <summary>
        ''' chr becomes SQLite's char, which reads its argument as a Unicode code point. Access's
        ''' Chr reads 128 to 255 in the system's ANSI code page, so those characters can differ.
        ''' </summary>
        Private Shared ReadOnly Renames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"val", "acc_val"}, {"isnull", "acc_isnull"}, {"format", "acc_format"}, {"mid", "substr"}, {"left", "acc_left"},
            {"len", "length"}, {"str", "acc_str"}, {"cint", "acc_cint"}, {"cstr", "acc_cstr"}, {"int", "acc_int"},
            {"ucase", "upper"}, {"chr", "char"}, {"last", "acc_last"}}
        Private Shared ReadOnly TextFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "str", "ltrim", "rtrim", "trim", "mid", "left", "format", "chr", "ucase", "cstr"}
        Private Shared ReadOnly NotFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "in", "and", "or", "on", "not", "where", "select", "from", "exists", "as", "by", "values", "join", "having", "union", "all"}
        Private Shared ReadOnly Comparisons As New HashSet(Of String) From {"=", "<>", "<", ">", "<=", ">="}

        ''' <summary>Access SQL to SQLite SQL; textColumns tells for "table.column" and "column" whether it holds text.</summary>
        Public Shared Function Translate(sql As String, textColumns As Dictionary(Of String, Boolean)) As String
            Dim t = Lex(sql)
            For k = t.Count - 1 To 0 Step -1
                Select Case t(k).Kind
                    Case "d"c
                        t(k) = New Tok("s"c, "'" & DateLiteral(t(k).Text) & "'")
                    Case "i"c
                        ' True becomes 1 here, not Access's -1, matching the 1 that acc_isnull
                        ' returns.
                        If Is1(t(k), "true") Then t(k) = New Tok("n"c, "1")
                        If Is1(t(k), "false") Then t(k) = New Tok("n"c, "0")
                        If Is1(t(k), "delete") AndAlso k + 1 < t.Count AndAlso t(k + 1).Text = "*" Then t.RemoveAt(k + 1)
                    Case "o"c
                        ' Access's & joins a Null operand as empty text, while SQLite's || gives
                        ' NULL if either side is NULL.
                        If t(k).Text = "&" Then t(k) = New Tok("o"c, "||")
                        ' In Access, x <> Null is Null and selects no row; as IS NOT NULL here it
                        ' selects every non-null row.
                        If t(k).Text = "<>" AndAlso k + 1 < t.Count AndAlso Is1(t(k + 1), "null") Then t(k) = New Tok("o"c, "IS NOT")
                End Select
            Next
            UnwrapUnionSelects(t)
            MoveTop(t)
            JoinStrings(t, textColumns)
            NumbersForVal(t)
            For k = 0 To t.Count - 2
                If t(k).Kind = "i"c AndAlso t(k + 1).Text = "(" AndAlso Renames.ContainsKey(t(k).Text) Then t(k) = New Tok("i"c, Renames(t(k).Text))
            Next
            UnqualifyUnionOrderBy(t)
            ' Text compared with = or <> is case-sensitive in SQLite by default, while Access
            ' compares text without regard to case.
            Return String.Join(" ", t.Select(Function(x) x.Text))
        End Function

        Private Shared Function Is1(x As Tok, word As String) As Boolean
            Return x.Kind = "i"c AndAlso String.Equals(x.Text, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Lex(sql As String) As List(Of Tok)
            Dim t As New List(Of Tok)
            Dim i = 0
            While i < sql.Length
                Dim c = sql(i)
                Dim j = i + 1
                If Char.IsWhiteSpace(c) Then
                    i += 1
                    Continue While
                ElseIf c = "'"c Then
                    While j < sql.Length AndAlso Not (sql(j) = "'"c AndAlso Not (j + 1 < sql.Length AndAlso sql(j + 1) = "'"c))
                        j += If(sql(j) = "'"c, 2, 1)
                    End While
                    t.Add(New Tok("s"c, sql.Substring(i, j + 1 - i)))
                    j += 1
                ElseIf c = "#"c Then
                    j = sql.IndexOf("#"c, i + 1)
                    t.Add(New Tok("d"c, sql.Substring(i + 1, j - i - 1)))
                    j += 1
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                    While j < sql.Length AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c)
                        j += 1
                    End While
                    t.Add(New Tok("n"c, sql.Substring(i, j - i)))
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "["c Then
                    j = i
                    Do
                        If sql(j) = "["c Then
                            j = sql.IndexOf("]"c, j) + 1
                        ElseIf sql(j) = "*"c Then
                            j += 1
                        Else
                            While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                                j += 1
                            End While
                        End If
                        If j + 1 < sql.Length AndAlso sql(j) = "."c AndAlso (Char.IsLetter(sql(j + 1)) OrElse "[_*".Contains(sql(j + 1))) Then
                            j += 1
                        Else
                            Exit Do
                        End If
                    Loop
                    t.Add(New Tok("i"c, sql.Substring(i, j - i)))
                ElseIf c = "?"c Then
                    t.Add(New Tok("p"c, "?"))
                Else
                    If j < sql.Length AndAlso {"<>", "<=", ">="}.Contains(sql.Substring(i, 2)) Then j += 1
                    t.Add(New Tok("o"c, sql.Substring(i, j - i)))
                End If
                i = j
            End While
            Return t
        End Function

        ''' <summary>The text of an Access #date# literal as 'yyyy-MM-dd HH:mm:ss': year first, else month first when valid, else day first.</summary>
        Private Shared Function DateLiteral(text As String) As String
            Dim s = text.Trim()
            Dim d As Date
            If s.Contains(":") AndAlso Not s.Contains("/") AndAlso Not s.Contains("-") Then
                d = New Date(1899, 12, 30) + Date.Parse(s, CultureInfo.InvariantCulture).TimeOfDay
            Else
                Dim p = s.Split({"/"c, "-"c, "."c})
                Dim a = CInt(p(0)), b = CInt(p(1)), c = CInt(p(2))
                If p(0).Length = 4 Then
                    d = New Date(a, b, c)
                Else
                    If p(2).Length <= 2 Then c += If(c < 30, 2000, 1900)
                    d = If(a <= 12 AndAlso b <= Date.DaysInMonth(c, a), New Date(c, a, b), New Date(c, b, a))
                End If
            End If
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Matches(t As List(Of Tok)) As Integer()
            Dim m(t.Count - 1) As Integer
            Dim open As New Stack(Of Integer)
            For k = 0 To t.Count - 1
                m(k) = -1
                If t(k).Text = "(" Then open.Push(k)
                If t(k).Text = ")" AndAlso open.Count > 0 Then
                    m(k) = open.Pop()
                    m(m(k)) = k
                End If
            Next
            Return m
        End Function

        ' SQLite takes no parentheses round a SELECT that follows UNION.
        Private Shared Sub UnwrapUnionSelects(t As List(Of Tok))
            For k = t.Count - 3 To 0 Step -1
                If Is1(t(k), "union") AndAlso t(k + 1).Text = "(" AndAlso Is1(t(k + 2), "select") Then
                    Dim close = Matches(t)(k + 1)
                    t.RemoveAt(close)
                    t.RemoveAt(k + 1)
                End If
            Next
        End Sub

        ' SELECT TOP n ... becomes SELECT ... LIMIT n at the end of that select.
        Private Shared Sub MoveTop(t As List(Of Tok))
            For k = t.Count - 2 To 1 Step -1
                If Is1(t(k), "top") AndAlso t(k + 1).Kind = "n"c AndAlso (Is1(t(k - 1), "select") OrElse Is1(t(k - 1), "distinct")) Then
                    Dim n = t(k + 1).Text
                    t.RemoveRange(k, 2)
                    Dim depth = 0, j = k
                    While j < t.Count
                        If t(j).Text = "(" Then depth += 1
                        If t(j).Text = ")" Then
                            If depth = 0 Then Exit While
                            depth -= 1
                        End If
                        If depth = 0 AndAlso Is1(t(j), "union") Then Exit While
                        j += 1
                    End While
                    ' LIMIT keeps exactly n rows, while Access's TOP n also keeps any rows tied
                    ' with the last one on the ORDER BY columns.
                    t.InsertRange(j, {New Tok("i"c, "LIMIT"), New Tok("n"c, n)})
                End If
            Next
        End Sub

        ' Access "+" joins text when an operand is text; such "+" become "||".
        Private Shared Sub JoinStrings(t As List(Of Tok), textColumns As Dictionary(Of String, Boolean))
            Dim m = Matches(t)
            Dim changed = True
            While changed
                changed = False
                For k = 1 To t.Count - 2
                    If t(k).Text <> "+" Then Continue For
                    Dim ls = PrimaryStart(t, m, k - 1), re = PrimaryEnd(t, m, k + 1)
                    If IsText(t, m, ls, k - 1, textColumns) OrElse IsText(t, m, k + 1, re, textColumns) OrElse
                       (ls > 0 AndAlso t(ls - 1).Text = "||") OrElse (re + 1 < t.Count AndAlso t(re + 1).Text = "||") Then
                        t(k) = New Tok("o"c, "||")
                        changed = True
                    End If
                Next
            End While
        End Sub

        Private Shared Function PrimaryStart(t As List(Of Tok), m As Integer(), e As Integer) As Integer
            If t(e).Text <> ")" Then Return e
            Dim s = m(e)
            If s > 0 AndAlso t(s - 1).Kind = "i"c AndAlso Not NotFunctions.Contains(t(s - 1).Text) Then s -= 1
            Return s
        End Function

        Private Shared Function PrimaryEnd(t As List(Of Tok), m As Integer(), s As Integer) As Integer
            If t(s).Text = "(" Then Return m(s)
            If t(s).Kind = "i"c AndAlso s + 1 < t.Count AndAlso t(s + 1).Text = "(" Then Return m(s + 1)
            Return s
        End Function

        ' Whether the expression t(s..e) gives text.
        Private Shared Function IsText(t As List(Of Tok), m As Integer(), s As Integer, e As Integer, textColumns As Dictionary(Of String, Boolean)) As Boolean
            Dim k = s
            While k <= e
                If t(k).Text = "||" Then Return True
                k = If(t(k).Text = "(", m(k), k) + 1
            End While
            If PrimaryEnd(t, m, s) <> e Then Return False
            If s = e Then Return t(s).Kind = "s"c OrElse (t(s).Kind = "i"c AndAlso ColumnIsText(t(s).Text, textColumns))
            If t(s).Text = "(" Then Return IsText(t, m, s + 1, e - 1, textColumns)
            If TextFunctions.Contains(t(s).Text) Then Return True
            If Not Is1(t(s), "iif") Then Return False
            Dim args As New List(Of Integer) From {s + 1}
            k = s + 2
            While k < e
                If t(k).Text = "," Then args.Add(k)
                k = If(t(k).Text = "(", m(k), k) + 1
            End While
            args.Add(e)
            Return args.Count = 4 AndAlso IsText(t, m, args(1) + 1, args(2) - 1, textColumns) AndAlso IsText(t, m, args(2) + 1, args(3) - 1, textColumns)
        End Function

        Private Shared Function ColumnIsText(name As String, textColumns As Dictionary(Of String, Boolean)) As Boolean
            Dim key = name.ToLower().Replace("[", "").Replace("]", ""), v As Boolean
            If textColumns.TryGetValue(key, v) Then Return v
            Return key.Contains(".") AndAlso textColumns.TryGetValue(key.Substring(key.LastIndexOf("."c) + 1), v) AndAlso v
        End Function

        ' Val(x) compared with '5' or ? compares as numbers in Access.
        Private Shared Sub NumbersForVal(t As List(Of Tok))
            For k = t.Count - 3 To 0 Step -1
                If Not (Is1(t(k), "val") AndAlso t(k + 1).Text = "(") Then Continue For
                Dim j = Matches(t)(k + 1) + 1
                If j + 1 >= t.Count Then Continue For
                If Comparisons.Contains(t(j).Text) Then
                    NumberAt(t, j + 1)
                ElseIf Is1(t(j), "in") AndAlso t(j + 1).Text = "(" Then
                    Dim close = Matches(t)(j + 1)
                    For i = close - 1 To j + 2 Step -1
                        If t(i - 1).Text = "(" OrElse t(i - 1).Text = "," Then NumberAt(t, i)
                    Next
                End If
            Next
        End Sub

        Private Shared Sub NumberAt(t As List(Of Tok), i As Integer)
            If t(i).Kind = "s"c AndAlso IsNumeric(t(i).Text.Trim("'"c)) Then t(i) = New Tok("n"c, t(i).Text.Trim("'"c).Trim())
            If t(i).Kind = "p"c Then t.InsertRange(i, {New Tok("i"c, "acc_val"), New Tok("o"c, "(")}) : t.Insert(i + 3, New Tok("o"c, ")"))
        End Sub

        ' SQLite matches the ORDER BY of a UNION against result column names only.
        Private Shared Sub UnqualifyUnionOrderBy(t As List(Of Tok))
            Dim depth = 0, union = False, order = False
            For k = 0 To t.Count - 1
                If t(k).Text = "(" Then depth += 1
                If t(k).Text = ")" Then depth -= 1
                If depth <> 0 Then Continue For
                If Is1(t(k), "union") Then union = True : order = False
                If Is1(t(k), "order") Then order = union
                If order AndAlso t(k).Kind = "i"c AndAlso t(k).Text.Contains(".") Then t(k) = New Tok("i"c, t(k).Text.Substring(t(k).Text.LastIndexOf("."c) + 1))
            Next
        End Sub
    End Class
End Namespace
