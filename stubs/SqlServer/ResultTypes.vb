' Stands in for SQL Server: the type that SQL Server gives a column of a SELECT that SQLite computes and
' declares no type for (an aggregate, an expression, a CAST): the declared types of the columns it reads, as
' SQL Server types the expression. COUNT is an integer; SUM, AVG, MIN, MAX, ABS, ROUND and NULLIF have their
' argument's type, ISNULL its first argument's, CAST and CONVERT their target's; arithmetic, CASE, COALESCE and
' the branches of a UNION take the type of highest precedence among their operands (a whole literal is an
' INTEGER, one with a point a NUMERIC). A column read from a subquery has the type of the subquery's column.
Imports System.Text.RegularExpressions

Public Class ResultTypes
    Private Class Query
        ''' <summary>Each column: its name (Nothing for an unnamed expression) and its expression's first and after-last token.</summary>
        Public Items As New List(Of Tuple(Of String, Integer, Integer))
        Public Sources As New List(Of Source)
        Public Branches As New List(Of Query)
        Public Outer As Query
    End Class

    Private Class Source
        Public [Alias], Schema, Table As String
        Public Query As Query
    End Class

    ''' <summary>SQL Server's order of precedence, lowest first: an expression of two types has the later one.</summary>
    Private Shared ReadOnly Precedence As ColumnKind() = {ColumnKind.Binary, ColumnKind.String, ColumnKind.Bit, ColumnKind.Byte, ColumnKind.Short,
                                                          ColumnKind.Int, ColumnKind.Long, ColumnKind.Decimal, ColumnKind.Float, ColumnKind.DateTime}
    Private Shared ReadOnly Ends As New HashSet(Of String) From {"FROM", "WHERE", "GROUP", "ORDER", "HAVING", "LIMIT", "UNION", "EXCEPT", "INTERSECT", "WINDOW"}
    Private Shared ReadOnly Joins As New HashSet(Of String) From {"LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL", "NATURAL", "JOIN"}
    Private Shared ReadOnly Logic As New HashSet(Of String) From {"=", "==", "<", ">", "<=", ">=", "<>", "!=", "AND", "OR", "NOT", "IS", "IN", "LIKE", "GLOB", "BETWEEN", "EXISTS"}
    Private Shared ReadOnly Reserved As New HashSet(Of String)(Ends.Concat(Joins).Concat(Logic).Concat(
        {"ON", "USING", "AS", "SELECT", "CASE", "WHEN", "THEN", "ELSE", "END", "NULL", "COLLATE", "NOCASE", "DISTINCT", "ALL"}))

    Private ReadOnly _tokens As List(Of String)
    Private ReadOnly _tableColumns As Func(Of String, String, List(Of KeyValuePair(Of String, String)))
    Private ReadOnly _tables As New Dictionary(Of String, List(Of KeyValuePair(Of String, String)))(StringComparer.OrdinalIgnoreCase)

    Private Sub New(ByVal sql As String, ByVal tableColumns As Func(Of String, String, List(Of KeyValuePair(Of String, String))))
        _tokens = Regex.Matches(sql, "'(?:[^']|'')*'|""[^""]*""|@\w+|(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?|\w+|<=|>=|<>|!=|==|\|\||\S").Cast(Of Match).Select(Function(m) m.Value).ToList()
        _tableColumns = tableColumns
    End Sub

    ''' <summary>
    ''' The declared type of each column of a SELECT statement (Nothing where it can't be told), given each table's
    ''' columns and their declared types (tableColumns(schema, table)); Nothing for another statement.
    ''' </summary>
    Public Shared Function [Of](ByVal sql As String, ByVal tableColumns As Func(Of String, String, List(Of KeyValuePair(Of String, String)))) As List(Of String)
        Dim r As New ResultTypes(sql, tableColumns)
        If r.Up(0) <> "SELECT" Then Return Nothing
        Dim result As List(Of KeyValuePair(Of String, String)) = r.Columns(r.Parse(0, Nothing))
        If result Is Nothing Then Return Nothing
        Return result.Select(Function(c) If(c.Value = String.Empty OrElse c.Value = "NULL", Nothing, c.Value)).ToList()
    End Function

    Private Function Tok(ByVal i As Integer) As String
        Return If(i >= 0 AndAlso i < _tokens.Count, _tokens(i), String.Empty)
    End Function

    Private Function Up(ByVal i As Integer) As String
        Return Tok(i).ToUpperInvariant
    End Function

    Private Function IsName(ByVal i As Integer) As Boolean
        Return Regex.IsMatch(Tok(i), "^([\p{L}_#]|"")") AndAlso Not Reserved.Contains(Up(i))
    End Function

    Private Shared Function Unquote(ByVal name As String) As String
        Return name.Trim(""""c)
    End Function

    ''' <summary>The token after token i, or after the (…) group or CASE … END that it opens.</summary>
    Private Function Skip(ByVal i As Integer) As Integer
        Dim opens As String = If(Tok(i) = "(", "(", If(Up(i) = "CASE", "CASE", Nothing))
        If opens Is Nothing Then Return i + 1
        Dim closes As String = If(opens = "(", ")", "END")
        Dim depth As Integer = 0
        Do While i < _tokens.Count
            If Up(i) = opens Then depth += 1
            If Up(i) = closes Then depth -= 1
            i += 1
            If depth = 0 Then Exit Do
        Loop
        Return i
    End Function

    ''' <summary>The SELECT at token i, its UNION branches with it; i ends after it.</summary>
    Private Function Parse(ByRef i As Integer, ByVal outer As Query) As Query
        Dim q As New Query With {.Outer = outer}
        i += 1
        If Up(i) = "DISTINCT" OrElse Up(i) = "ALL" Then i += 1
        Do
            Dim a As Integer = i
            Do While i < _tokens.Count AndAlso Tok(i) <> "," AndAlso Tok(i) <> ")" AndAlso Not Ends.Contains(Up(i))
                i = Skip(i)
            Loop
            Dim b As Integer = i, name As String = Nothing
            If b - a >= 2 AndAlso Up(b - 2) = "AS" Then
                name = Unquote(Tok(b - 1)) : b -= 2
            ElseIf b - a >= 2 AndAlso IsName(b - 1) AndAlso (Tok(b - 2) = ")" OrElse Up(b - 2) = "END" OrElse Regex.IsMatch(Tok(b - 2), "^['@\d]") OrElse IsName(b - 2)) Then
                name = Unquote(Tok(b - 1)) : b -= 1
            ElseIf b - a = 1 OrElse (b - a >= 3 AndAlso Tok(b - 2) = ".") Then
                name = Unquote(Tok(b - 1))
            End If
            q.Items.Add(Tuple.Create(name, a, b))
            If Tok(i) <> "," Then Exit Do
            i += 1
        Loop
        If Up(i) = "FROM" Then
            i += 1
            Do While i < _tokens.Count AndAlso Tok(i) <> ")" AndAlso Not Ends.Contains(Up(i))
                If Tok(i) = "," OrElse Joins.Contains(Up(i)) Then
                    i += 1
                    Continue Do
                End If
                Dim s As New Source
                If Tok(i) = "(" AndAlso Up(i + 1) = "SELECT" Then
                    i += 1
                    s.Query = Parse(i, outer)
                    i += 1
                ElseIf Tok(i) = "(" Then
                    i = Skip(i)
                Else
                    s.Table = Unquote(Tok(i))
                    i += 1
                    If Tok(i) = "." Then
                        s.Schema = s.Table
                        s.Table = Unquote(Tok(i + 1))
                        i += 2
                    End If
                    If Tok(i) = "(" Then
                        s.Table = Nothing ' a table-valued function
                        i = Skip(i)
                    End If
                End If
                If Up(i) = "AS" Then i += 1
                If IsName(i) Then
                    s.Alias = Unquote(Tok(i))
                    i += 1
                End If
                q.Sources.Add(s)
                ' ON or USING: on to the next source.
                Do While i < _tokens.Count AndAlso Tok(i) <> "," AndAlso Tok(i) <> ")" AndAlso Not Joins.Contains(Up(i)) AndAlso Not Ends.Contains(Up(i))
                    i = Skip(i)
                Loop
            Loop
        End If
        Do While i < _tokens.Count AndAlso Tok(i) <> ")" AndAlso Up(i) <> "UNION" AndAlso Up(i) <> "EXCEPT" AndAlso Up(i) <> "INTERSECT"
            i = Skip(i)
        Loop
        If i < _tokens.Count AndAlso Tok(i) <> ")" Then
            i += 1
            If Up(i) = "ALL" Then i += 1
            If Up(i) = "SELECT" Then q.Branches.Add(Parse(i, outer))
        End If
        Return q
    End Function

    ''' <summary>The query's columns, * spelt out: each one's name and type ("" where it can't be told); Nothing for a * of a source whose columns can't be told.</summary>
    Private Function Columns(ByVal q As Query) As List(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))
        For Each item In q.Items
            If Tok(item.Item3 - 1) = "*" Then
                Dim [alias] As String = If(item.Item3 - item.Item2 = 3, Unquote(Tok(item.Item2)), Nothing)
                For Each s As Source In q.Sources.Where(Function(x) [alias] Is Nothing OrElse Named(x, [alias]))
                    Dim more As List(Of KeyValuePair(Of String, String)) = SourceColumns(s)
                    If more Is Nothing Then Return Nothing
                    result.AddRange(more)
                Next
            Else
                result.Add(New KeyValuePair(Of String, String)(item.Item1, If(Expression(q, item.Item2, item.Item3), String.Empty)))
            End If
        Next
        For Each branch As Query In q.Branches
            Dim other As List(Of KeyValuePair(Of String, String)) = Columns(branch)
            If other Is Nothing OrElse other.Count <> result.Count Then Return Nothing
            result = result.Zip(other, Function(x, y) New KeyValuePair(Of String, String)(x.Key, If(Highest({x.Value, y.Value}), String.Empty))).ToList()
        Next
        Return result
    End Function

    Private Function SourceColumns(ByVal s As Source) As List(Of KeyValuePair(Of String, String))
        If s.Query IsNot Nothing Then Return Columns(s.Query)
        If s.Table Is Nothing Then Return Nothing
        Dim key As String = s.Schema & "." & s.Table
        If Not _tables.ContainsKey(key) Then _tables(key) = _tableColumns(s.Schema, s.Table)
        Return _tables(key)
    End Function

    Private Shared Function Named(ByVal s As Source, ByVal name As String) As Boolean
        Return name.Equals(If(s.Alias, s.Table), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The type of column name of the source named alias (any source where Nothing) of the query or one that it is in.</summary>
    Private Function Column(ByVal q As Query, ByVal [alias] As String, ByVal name As String) As String
        Do While q IsNot Nothing
            For Each s As Source In q.Sources.Where(Function(x) [alias] Is Nothing OrElse Named(x, [alias]))
                Dim found As KeyValuePair(Of String, String) = If(SourceColumns(s), New List(Of KeyValuePair(Of String, String))).FirstOrDefault(Function(x) name.Equals(x.Key, StringComparison.OrdinalIgnoreCase))
                If found.Key IsNot Nothing Then Return If(found.Value = String.Empty, Nothing, found.Value)
                If [alias] IsNot Nothing Then Return Nothing
            Next
            q = q.Outer
        Loop
        Return Nothing
    End Function

    ''' <summary>The type of the expression of tokens a to b (not b) in the query: a declared type, "NULL" or Nothing.</summary>
    Private Function Expression(ByVal q As Query, ByVal a As Integer, ByVal b As Integer) As String
        If b - a >= 2 AndAlso Up(b - 2) = "COLLATE" Then b -= 2
        Do While b - a >= 2 AndAlso Tok(a) = "(" AndAlso Skip(a) = b
            If Up(a + 1) = "SELECT" Then
                Dim inner As List(Of KeyValuePair(Of String, String)) = Columns(Parse(a + 1, q))
                Return If(inner Is Nothing OrElse inner.Count = 0 OrElse inner(0).Value = String.Empty, Nothing, inner(0).Value)
            End If
            a += 1
            b -= 1
        Loop
        ' Operators at the top level: a comparison gives no column of SQL Server's, || a text, arithmetic its operands' type.
        Dim operands As New List(Of String)
        Dim start As Integer = a, j As Integer = a
        Do While j < b
            Dim t As String = Up(j)
            If Logic.Contains(t) Then Return Nothing
            If t = "||" Then Return "TEXT"
            If {"+", "-", "*", "/", "%"}.Contains(t) Then
                If j > start Then operands.Add(Expression(q, start, j)) ' none before a sign
                start = j + 1
            End If
            j = Skip(j)
        Loop
        If start > a Then Return Highest(operands.Concat({Expression(q, start, b)}))
        If b <= a Then Return Nothing

        Dim u As String = Up(a)
        If u = "CASE" AndAlso Skip(a) = b Then
            ' What THEN and ELSE give.
            Dim results As New List(Of String)
            Dim from As Integer = -1, k As Integer = a + 1
            Do While k < b - 1
                If {"WHEN", "THEN", "ELSE"}.Contains(Up(k)) Then
                    If from >= 0 Then results.Add(Expression(q, from, k))
                    from = If(Up(k) = "WHEN", -1, k + 1)
                End If
                k = Skip(k)
            Loop
            If from >= 0 Then results.Add(Expression(q, from, b - 1))
            Return Highest(results)
        End If
        If b - a = 1 Then
            If u = "NULL" Then Return "NULL"
            If u.StartsWith("'") Then Return "TEXT"
            If Regex.IsMatch(u, "^[\d.]") Then Return If(u.Contains("E"), "FLOAT", If(u.Contains("."), "NUMERIC", "INTEGER"))
            Return If(IsName(a), Column(q, Nothing, Unquote(Tok(a))), Nothing)
        End If
        If b - a = 3 AndAlso Tok(a + 1) = "." Then Return Column(q, Unquote(Tok(a)), Unquote(Tok(a + 2)))
        If b - a = 5 AndAlso Tok(a + 1) = "." AndAlso Tok(a + 3) = "." Then Return Column(q, Unquote(Tok(a + 2)), Unquote(Tok(a + 4)))
        If Tok(a + 1) <> "(" OrElse Skip(a + 1) <> b Then Return Nothing

        ' A function: its arguments, split at the commas of its top level.
        Dim args As New List(Of Tuple(Of Integer, Integer))
        start = a + 2
        j = start
        Do While j <= b - 1
            If j = b - 1 OrElse Tok(j) = "," Then
                args.Add(Tuple.Create(start, j))
                start = j + 1
                j += 1
            Else
                j = Skip(j)
            End If
        Loop
        Dim first As Tuple(Of Integer, Integer) = args(0)
        If Up(first.Item1) = "DISTINCT" Then first = Tuple.Create(first.Item1 + 1, first.Item2)
        Select Case u
            Case "COUNT"
                Return "INTEGER"
            Case "SUM", "AVG", "MIN", "MAX", "ABS", "ROUND", "NULLIF"
                Dim t As String = Expression(q, first.Item1, first.Item2)
                If (u = "SUM" OrElse u = "AVG") AndAlso {"TINYINT", "SMALLINT"}.Contains(t?.ToUpperInvariant) Then Return "INT"
                Return t
            Case "IFNULL"
                Dim t As String = Expression(q, first.Item1, first.Item2)
                Return If(t = "NULL" AndAlso args.Count > 1, Expression(q, args(1).Item1, args(1).Item2), t)
            Case "COALESCE"
                Return Highest(args.Select(Function(x) Expression(q, x.Item1, x.Item2)))
            Case "CAST"
                Dim k As Integer = first.Item1
                Do While k < first.Item2 AndAlso Up(k) <> "AS"
                    k = Skip(k)
                Loop
                Return If(k + 1 < first.Item2, Unquote(Up(k + 1)), Nothing)
            Case "CONVERT"
                Return If(Tok(first.Item1).StartsWith("'"), Up(first.Item1).Trim("'"c), Nothing)
        End Select
        Return Nothing
    End Function

    ''' <summary>The type of highest precedence; a NULL counts for nothing, and an unknown type makes it unknown.</summary>
    Private Shared Function Highest(ByVal types As IEnumerable(Of String)) As String
        If types.Any(Function(t) String.IsNullOrEmpty(t)) Then Return Nothing
        Dim known As List(Of String) = types.Where(Function(t) t <> "NULL").ToList()
        If known.Count = 0 Then Return "NULL"
        Return known.OrderBy(Function(t) Array.IndexOf(Precedence, Database.KindOf(t.ToUpperInvariant, New List(Of Object)))).Last()
    End Function
End Class
