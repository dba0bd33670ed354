' Stands in for SQL Server: turns the T-SQL forms that the suite sends into SQLite's, and no more:
' [brackets], dbo., N'', ISNULL, TOP n, + beside a string, DATEADD/DATEDIFF/DATEPART units,
' CONVERT(type, …), COLLATE, WITH (NOLOCK), SET NOCOUNT, IF OBJECT_ID(…) IS [NOT] NULL BEGIN … END, UTILFN_SPLIT,
' 'MM/dd/yyyy' date strings, and @names in one case; @@IDENTITY, @@ROWCOUNT, 'True'/'False' as bits,
' text CONVERTs compared as text and integer ones as numbers, the IDENTITY, PRIMARY KEY CLUSTERED … ON [PRIMARY] and
' DEFAULT getdate() of CREATE and ALTER TABLE, #temporary tables, INFORMATION_SCHEMA.TABLES and
' COLUMNS, @@TRANCOUNT, a number with a word right after it, DELETE alias FROM … JOIN; and it puts a semicolon between the
' statements of a batch. The functions SQLite lacks are in SqlFunctions.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Module TSql

    ''' <summary>The SQLite text of a T-SQL batch sent to the database catalog, whose name before dbo. names the database itself.</summary>
    Public Function Translate(ByVal sql As String, ByVal exists As Func(Of String, Boolean), ByVal catalog As String) As String
        Dim m As Match = Regex.Match(sql, "^\s*IF\s+OBJECT_ID\s*\(\s*N?'([^']*)'\s*\)\s+IS\s+(NOT\s+)?NULL\s+BEGIN\s+(.*)\s+END\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            Return If(exists(m.Groups(1).Value) = m.Groups(2).Success, Translate(m.Groups(3).Value, exists, catalog), String.Empty)
        End If

        ' UTILFN_SPLIT(@list, 'separator'), the table of the list's items (column VALUE).
        sql = Regex.Replace(sql, "(?:\[?dbo\]?\.)?UTILFN_SPLIT\s*\(\s*(@\w+)\s*,\s*'([^']*)'\s*\)", "json_each('[""' || REPLACE($1, '$2', '"",""') || '""]')", RegexOptions.IgnoreCase)
        ' Code and string literals, in turn: parts(0) is code, parts(1) a literal, and so on.
        Dim parts As New List(Of String)
        Dim code As New StringBuilder
        Dim i As Integer = 0
        Do While i < sql.Length
            If sql(i) = "'"c Then
                Dim j As Integer = i + 1
                Do While j < sql.Length AndAlso Not (sql(j) = "'"c AndAlso (j + 1 >= sql.Length OrElse sql(j + 1) <> "'"c))
                    j += If(sql(j) = "'"c, 2, 1)
                Loop
                parts.Add(code.ToString) : code.Clear()
                parts.Add(sql.Substring(i, Math.Min(j + 1, sql.Length) - i))
                i = j + 1
            ElseIf sql(i) = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                Do While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                Loop
            Else
                code.Append(sql(i))
                i += 1
            End If
        Loop
        parts.Add(code.ToString)

        Dim limit As String = Nothing
        For k As Integer = 0 To parts.Count - 1 Step 2
            Dim s As String = parts(k)
            If k + 1 < parts.Count Then s = Regex.Replace(s, "(?<![\w@#$])N$", "")
            If k + 1 < parts.Count Then s = Regex.Replace(s, "\+\s*$", "||")
            If k > 0 Then s = Regex.Replace(s, "^\s*\+", "||")
            ' A number and the word written right after it are two tokens, as T-SQL reads IF 1 >= 2024BEGIN.
            s = Regex.Replace(s, "(?<![\w@#$.])(\d+)(?=[A-DF-WYZa-df-wyz_])", "$1 ")
            s = Regex.Replace(s, "(\[?\b" & Regex.Escape(catalog) & "\]?\.)?\[?\bdbo\]?\.", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bINFORMATION_SCHEMA\.(TABLES|COLUMNS)\b", "INFORMATION_SCHEMA_$1", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\[([^\]]*)\]", """$1""")
            s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bWITH\s*\(\s*NOLOCK\s*\)|\(\s*NOLOCK\s*\)|\bSET\s+NOCOUNT\s+(ON|OFF)\b", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bCOLLATE\s+\w+", "COLLATE NOCASE", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\b(DATEADD|DATEDIFF|DATEPART)\s*\(\s*(\w+)\s*,", "$1('$2',", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bCONVERT\s*\(\s*(\w+)\s*(\(\s*(\d+|MAX)\s*(,\s*\d+\s*)?\))?\s*,", "CONVERT('$1',", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "@@ROWCOUNT\b", "changes()", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "@@TRANCOUNT\b", "0", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(?<!@)@\w+", Function(p) p.Value.ToUpperInvariant)
            ' Temporary tables: #NAME, made by CREATE TABLE #NAME or SELECT … INTO #NAME FROM.
            s = Regex.Replace(s, "\bCREATE\s+TABLE\s+#", "CREATE TEMP TABLE #", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bSELECT\b((?:(?!\b(?:SELECT|FROM|INSERT)\b)[^;])*?)\bINTO\s+(#\w+)", "CREATE TEMP TABLE $2 AS SELECT$1", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(?<![\w""])#\w+", Function(p) """" & p.Value & """")
            s = Regex.Replace(s, "\b\w+\s*(\(\s*\d+\s*(,\s*\d+\s*)?\))?\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, ",?\s*CONSTRAINT\s+""[^""]*""\s+PRIMARY\s+KEY\s+CLUSTERED\s*\([^)]*\)(\s*WITH\s*\([^)]*\))?|\bON\s+""PRIMARY""", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bDEFAULT\s+GETDATE\s*\(\s*\)", If(Regex.IsMatch(sql, "^\s*ALTER\s", RegexOptions.IgnoreCase), "", "DEFAULT CURRENT_TIMESTAMP"), RegexOptions.IgnoreCase)
            If limit Is Nothing AndAlso k = 0 Then
                Dim top As Match = Regex.Match(s, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
                If top.Success Then
                    limit = top.Groups(2).Value
                    s = "SELECT " & top.Groups(1).Value & s.Substring(top.Length)
                End If
            End If
            parts(k) = s
        Next
        For k As Integer = 1 To parts.Count - 1 Step 2
            Dim d As Match = Regex.Match(parts(k), "^'(\d{1,2})/(\d{1,2})/(\d{4})'$")
            If d.Success Then parts(k) = String.Format("'{0}-{1:00}-{2:00} 00:00:00'", d.Groups(3).Value, CInt(d.Groups(1).Value), CInt(d.Groups(2).Value))
            If Regex.IsMatch(parts(k), "^'(true|false)'$", RegexOptions.IgnoreCase) Then parts(k) = If(parts(k).ToLowerInvariant = "'true'", "1", "0")
        Next
        Separate(parts)
        If limit IsNot Nothing Then
            ' TOP n of the first statement: LIMIT n at its end.
            Dim k As Integer = 0
            Do While k < parts.Count - 1 AndAlso Not parts(k).Contains(";")
                k += 2
            Loop
            Dim semi As Integer = parts(k).IndexOf(";"c)
            parts(k) = If(semi < 0, parts(k).TrimEnd & " LIMIT " & limit, parts(k).Substring(0, semi) & " LIMIT " & limit & parts(k).Substring(semi))
        End If
        Return ConvertsAs(ConvertsAs(DeletesJoined(String.Concat(parts)), "n?(var)?char", "TEXT"), "(big|small|tiny)?int", "INTEGER")
    End Function

    ''' <summary>The statements of translated text: its parts between semicolons outside quotes.</summary>
    Public Function Statements(ByVal text As String) As List(Of String)
        Dim result As New List(Of String)
        Dim start As Integer = 0
        Dim quote As Char = Nothing
        For i As Integer = 0 To text.Length
            If i = text.Length OrElse (quote = Nothing AndAlso text(i) = ";"c) Then
                Dim s As String = text.Substring(start, i - start).Trim
                If s <> String.Empty Then result.Add(s)
                start = i + 1
            ElseIf quote <> Nothing Then
                If text(i) = quote Then quote = Nothing
            ElseIf text(i) = "'"c OrElse text(i) = """"c Then
                quote = text(i)
            End If
        Next
        Return result
    End Function

    Private ReadOnly Starters As New HashSet(Of String) From {"SELECT", "INSERT", "UPDATE", "DELETE", "DROP", "CREATE", "SET", "TRUNCATE", "DECLARE", "EXEC", "EXECUTE"}
    Private ReadOnly Objects As New HashSet(Of String) From {"TABLE", "VIEW", "INDEX", "TRIGGER"}
    Private ReadOnly BeforeSelect As New HashSet(Of String) From {"UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "("}

    ''' <summary>
    ''' T-SQL runs statements of a batch that no semicolon parts: puts one before each statement
    ''' that starts at the top level (not SELECT after UNION, AS or INSERT's target, nor UPDATE's SET).
    ''' </summary>
    Private Sub Separate(ByVal parts As List(Of String))
        Dim depth As Integer = 0
        Dim cases As Integer = 0
        Dim statement As String = Nothing
        Dim insertBody As Boolean = False
        Dim previous As String = ";"
        For k As Integer = 0 To parts.Count - 1 Step 2
            parts(k) = Regex.Replace(parts(k), "\(|\)|;|\b[A-Za-z_]\w*\b", Function(m)
                Dim t As String = m.Value.ToUpperInvariant
                Dim result As String = m.Value
                If t = "(" Then
                    depth += 1
                ElseIf t = ")" Then
                    depth -= 1
                ElseIf t = ";" Then
                    statement = Nothing
                    insertBody = False
                ElseIf t = "CASE" Then
                    cases += 1
                ElseIf t = "END" AndAlso cases > 0 Then
                    cases -= 1
                ElseIf depth = 0 AndAlso cases = 0 AndAlso ((t = "IF" AndAlso Not Objects.Contains(previous)) OrElse t = "BEGIN" OrElse t = "END" OrElse t = "ELSE") Then
                    ' Control of flow: IF and its condition, BEGIN, END and ELSE stand as statements of their own.
                    result = ";" & m.Value & If(t = "IF", "", ";")
                    statement = If(t = "IF", t, Nothing)
                    insertBody = False
                ElseIf depth = 0 AndAlso Starters.Contains(t) Then
                    Dim continues As Boolean = (t = "SELECT" AndAlso (BeforeSelect.Contains(previous) OrElse (statement = "INSERT" AndAlso Not insertBody))) OrElse
                                               (t = "SET" AndAlso statement = "UPDATE") OrElse (previous = "ON" AndAlso t <> "SELECT")
                    If statement Is Nothing Then
                        statement = t
                        insertBody = False
                    ElseIf Not continues Then
                        result = ";" & m.Value
                        statement = t
                        insertBody = False
                    End If
                End If
                If t = "VALUES" OrElse (t = "SELECT" AndAlso statement = "INSERT") Then insertBody = True
                previous = t
                Return result
            End Function)
        Next
    End Sub

    ''' <summary>
    ''' CONVERT to a text type as CAST(… AS TEXT), which compares as text: a number beside it is then
    ''' read as text, as SQL Server reads the two; to an integer type as CAST(… AS INTEGER), which reads a
    ''' text beside it as a number.
    ''' </summary>
    Private Function ConvertsAs(ByVal sql As String, ByVal types As String, ByVal affinity As String) As String
        Dim start As Integer = 0
        Do
            Dim m As Match = Regex.Match(sql.Substring(start), "\bCONVERT\('" & types & "',", RegexOptions.IgnoreCase)
            If Not m.Success Then Return sql
            Dim at As Integer = start + m.Index, j As Integer = at + "CONVERT".Length, depth As Integer = 0, quoted As Boolean = False
            Do While j < sql.Length
                If sql(j) = "'"c Then quoted = Not quoted
                If Not quoted AndAlso sql(j) = "("c Then depth += 1
                If Not quoted AndAlso sql(j) = ")"c Then depth -= 1
                If depth = 0 Then Exit Do
                j += 1
            Loop
            If j >= sql.Length Then Return sql
            sql = sql.Substring(0, at) & "CAST(" & sql.Substring(at, j + 1 - at) & " AS " & affinity & ")" & sql.Substring(j + 1)
            start = at + "CAST(CONVERT".Length
        Loop
    End Function

    ''' <summary>
    ''' DELETE alias FROM table alias JOIN … WHERE …, which SQLite lacks: DELETE FROM the alias's table WHERE
    ''' its rowid is one of those that the join selects.
    ''' </summary>
    Private Function DeletesJoined(ByVal sql As String) As String
        Return Regex.Replace(sql, "\bDELETE\s+(""?\w+""?)\s+FROM\s+([^;]*)", Function(m)
            Dim target As String = m.Groups(1).Value
            Dim table As Match = Regex.Match(m.Groups(2).Value, "(?:^|,|\bJOIN)\s*(""?\w+""?)\s+(?:AS\s+)?" & Regex.Escape(target) & "(?![\w.])", RegexOptions.IgnoreCase)
            Return "DELETE FROM " & If(table.Success, table.Groups(1).Value, target) & " WHERE rowid IN (SELECT " & target & ".rowid FROM " & m.Groups(2).Value & ")"
        End Function, RegexOptions.IgnoreCase)
    End Function
End Module

''' <summary>The T-SQL functions that the suite calls and SQLite lacks, on each connection.</summary>
Public Module SqlFunctions
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub Register(ByVal cn As SqliteConnection)
        cn.CreateFunction("GETDATE", Function() Date.Now.ToString(Database.DateFormat, Inv))
        cn.CreateFunction(Of Object, Object)("LEN", Function(s) If(IsNull(s), Nothing, CObj(CStr(s).TrimEnd(" "c).Length)))
        cn.CreateFunction(Of Object, Object, Object)("LEFT", Function(s, n) If(IsNull(s), Nothing, CObj(Left(CStr(s), CInt(n)))))
        cn.CreateFunction(Of Object, Object, Object)("RIGHT", Function(s, n) If(IsNull(s), Nothing, CObj(Right(CStr(s), CInt(n)))))
        cn.CreateFunction(Of Object, Object, Object)("CHARINDEX", Function(a, b) If(IsNull(a) OrElse IsNull(b), Nothing, CObj(InStr(CStr(b), CStr(a), CompareMethod.Text))))
        cn.CreateFunction(Of Object, Object)("SPACE", Function(n) If(IsNull(n), Nothing, CObj(New String(" "c, CInt(n)))))
        cn.CreateFunction(Of Object, Object)("YEAR", Function(d) DatePartOf("yy", d))
        cn.CreateFunction(Of Object, Object)("MONTH", Function(d) DatePartOf("mm", d))
        cn.CreateFunction(Of Object, Object)("DAY", Function(d) DatePartOf("dd", d))
        cn.CreateFunction(Of String, Object, Object)("DATEPART", Function(u, d) DatePartOf(u, d))
        cn.CreateFunction(Of String, Object, Object, Object)("DATEADD", AddressOf DateAddOf)
        cn.CreateFunction(Of String, Object, Object, Object)("DATEDIFF", AddressOf DateDiffOf)
        cn.CreateFunction(Of String, Object, Object)("CONVERT", Function(t, v) ConvertOf(t, v, Nothing))
        cn.CreateFunction(Of String, Object, Object, Object)("CONVERT", AddressOf ConvertOf)
    End Sub

    Private Function IsNull(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ''' <summary>A stored date (text), or a number of days since 1900-01-01 as T-SQL reads 0.</summary>
    Public Function AsDate(ByVal v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer Then Return New Date(1900, 1, 1).AddDays(CDbl(v))
        Return Date.Parse(CStr(v), Inv)
    End Function

    Private Function DateText(ByVal d As Date) As String
        Return d.ToString(Database.DateFormat, Inv)
    End Function

    Private Function DatePartOf(ByVal unit As String, ByVal v As Object) As Object
        If IsNull(v) Then Return Nothing
        Dim d As Date = CDate(AsDate(v))
        Select Case unit.ToLowerInvariant
            Case "yy", "yyyy", "year" : Return d.Year
            Case "mm", "m", "month" : Return d.Month
            Case "dd", "d", "day" : Return d.Day
            Case "dw", "weekday" : Return CInt(d.DayOfWeek) + 1
            Case "dy", "y", "dayofyear" : Return d.DayOfYear
            Case "hh", "hour" : Return d.Hour
            Case "mi", "n", "minute" : Return d.Minute
            Case Else : Return d.Second
        End Select
    End Function

    Private Function DateAddOf(ByVal unit As String, ByVal n As Object, ByVal v As Object) As Object
        If IsNull(v) OrElse IsNull(n) Then Return Nothing
        Dim d As Date = CDate(AsDate(v))
        Dim k As Integer = CInt(n)
        Select Case unit.ToLowerInvariant
            Case "yy", "yyyy", "year" : d = d.AddYears(k)
            Case "mm", "m", "month" : d = d.AddMonths(k)
            Case "wk", "ww", "week" : d = d.AddDays(7 * k)
            Case "hh", "hour" : d = d.AddHours(k)
            Case "mi", "n", "minute" : d = d.AddMinutes(k)
            Case "ss", "s", "second" : d = d.AddSeconds(k)
            Case Else : d = d.AddDays(k)
        End Select
        Return DateText(d)
    End Function

    Private Function DateDiffOf(ByVal unit As String, ByVal a As Object, ByVal b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        Dim d1 As Date = CDate(AsDate(a)), d2 As Date = CDate(AsDate(b))
        Select Case unit.ToLowerInvariant
            Case "yy", "yyyy", "year" : Return d2.Year - d1.Year
            Case "mm", "m", "month" : Return (d2.Year - d1.Year) * 12 + d2.Month - d1.Month
            Case "wk", "ww", "week" : Return CInt(Math.Floor((d2.Date - d1.Date).TotalDays / 7))
            Case "hh", "hour" : Return CLng((d2 - d1).TotalHours)
            Case "mi", "n", "minute" : Return CLng((d2 - d1).TotalMinutes)
            Case "ss", "s", "second" : Return CLng((d2 - d1).TotalSeconds)
            Case Else : Return CInt((d2.Date - d1.Date).TotalDays)
        End Select
    End Function

    ''' <summary>CONVERT(type, value[, style]) for text, dates and numbers; styles 101, 103 and 112.</summary>
    Private Function ConvertOf(ByVal type As String, ByVal v As Object, ByVal style As Object) As Object
        If IsNull(v) Then Return Nothing
        Dim t As String = type.ToUpperInvariant
        Dim st As Integer = If(IsNull(style), 0, CInt(style))
        If t.Contains("CHAR") Then
            If st = 0 OrElse Not TypeOf v Is String Then Return System.Convert.ToString(v, Inv)
            Dim d As Date
            If Not Date.TryParse(CStr(v), Inv, DateTimeStyles.None, d) Then Return v
            Return d.ToString(If(st = 103, "dd/MM/yyyy", If(st = 101, "MM/dd/yyyy", If(st = 112, "yyyyMMdd", Database.DateFormat))), Inv)
        ElseIf t.Contains("DATE") Then
            ' Style 103 reads day/month/year; a date parameter (its text here) stays the date it is.
            Dim dmy As Date
            If TypeOf v Is String AndAlso st = 103 AndAlso Date.TryParseExact(CStr(v), {"dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"}, Inv, DateTimeStyles.None, dmy) Then Return DateText(dmy)
            Dim d As Date = CDate(AsDate(v))
            Return DateText(If(t = "DATE", d.Date, d))
        ElseIf t.Contains("INT") OrElse t = "BIT" Then
            Return CLng(Math.Truncate(System.Convert.ToDouble(v, Inv)))
        Else
            Return System.Convert.ToDouble(v, Inv)
        End If
    End Function
End Module
