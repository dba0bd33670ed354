' Stands in for SQL Server: a database (the login's Initial Catalog) as a SQLite file in the data
' folder, created from db/schema.sql and db/data.sql the first time it is opened, with the other
' databases attached under their names. A batch runs through TSql.Translate, then statement by
' statement (variables, IF … ELSE, BEGIN … END, EXEC); a stored procedure is the file
' db/procedures/NAME.sql, run with the call's parameters bound by name.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Enum ColumnKind
    [Byte]
    [Short]
    Int
    [Long]
    Bit
    Float
    [Decimal]
    DateTime
    [String]
    Binary
End Enum

Public Class Column
    Public Name As String
    ''' <summary>With NO_BROWSETABLE: the base table and column (Nothing for an expression) and whether it is a key.</summary>
    Public BaseTable As String
    Public BaseName As String
    Public Key As Boolean
    Public Kind As ColumnKind
    Public Scale As Integer
    Public [Long] As Boolean
End Class

Public Class ResultSet
    Public Columns As New List(Of Column)
    Public Rows As New List(Of Object())
End Class

Public Class Database
    Implements IDisposable

    Public Shared DbFolder As String
    Public Shared DataFolder As String
    ''' <summary>How dates are stored: text that sorts as it compares.</summary>
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"
    Private Shared ReadOnly CreateLock As New Object
    Private ReadOnly _cn As SqliteConnection
    Private ReadOnly _catalog As String
    Private _formatOnly As Boolean
    Private _browse As Boolean

    Public Sub New(ByVal catalog As String)
        If catalog.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 Then Throw New ArgumentException("Invalid database name.")
        _catalog = catalog
        SyncLock CreateLock
            Dim fileName As String = Path.Combine(DataFolder, catalog.ToUpperInvariant & ".db")  ' names without case, as SQL Server's
            Dim isNew As Boolean = Not File.Exists(fileName)
            _cn = New SqliteConnection("Data Source=" & fileName & ";Pooling=False")
            _cn.Open()
            SqlFunctions.Register(_cn)
            Try
                If isNew Then
                    For Each name As String In {"schema.sql", "data.sql"}
                        Dim f As String = Path.Combine(DbFolder, name)
                        If File.Exists(f) Then Run(File.ReadAllText(f), Nothing)
                    Next
                    KeepDecimalScales()
                End If
            Catch
                _cn.Dispose()
                SqliteConnection.ClearAllPools()
                File.Delete(fileName)
                Throw
            End Try
            ' INFORMATION_SCHEMA.TABLES and COLUMNS (TSql names them INFORMATION_SCHEMA_TABLES, _COLUMNS).
            Run("CREATE TEMP VIEW INFORMATION_SCHEMA_TABLES AS SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, " &
                "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table', 'view');" &
                "CREATE TEMP VIEW INFORMATION_SCHEMA_COLUMNS AS SELECT m.name COLLATE NOCASE AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, " &
                "LOWER(CASE WHEN INSTR(p.type, '(') > 0 THEN SUBSTR(p.type, 1, INSTR(p.type, '(') - 1) ELSE p.type END) AS DATA_TYPE, " &
                "CASE p.""notnull"" WHEN 1 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, p.dflt_value AS COLUMN_DEFAULT, " &
                "CASE WHEN p.type LIKE '%CHAR(%' THEN CAST(SUBSTR(p.type, INSTR(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH, " &
                "CASE WHEN p.type LIKE 'DEC%(%' THEN CAST(SUBSTR(p.type, INSTR(p.type, '(') + 1) AS INTEGER) END AS NUMERIC_PRECISION, " &
                "CASE WHEN p.type LIKE 'DEC%,%' THEN CAST(SUBSTR(p.type, INSTR(p.type, ',') + 1) AS INTEGER) END AS NUMERIC_SCALE " &
                "FROM main.sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'", Nothing)
            For Each other As String In Directory.GetFiles(DataFolder, "*.db")
                Dim name As String = Path.GetFileNameWithoutExtension(other)
                If Not name.Equals(catalog, StringComparison.OrdinalIgnoreCase) Then
                    Run("ATTACH DATABASE '" & other.Replace("'", "''") & "' AS """ & name & """", Nothing)
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' SQL Server keeps a DECIMAL(p,s) value to its s places, where SQLite keeps a floating value: each
    ''' table's triggers round what a statement writes into such a column, so that amounts added and taken
    ''' out again leave no residue.
    ''' </summary>
    Private Sub KeepDecimalScales()
        Dim columns As ResultSet = DirectCast(Run("SELECT m.name, p.name, CAST(TRIM(SUBSTR(p.type, INSTR(p.type, ',') + 1), ' )') AS INTEGER) " &
            "FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND (p.type LIKE 'DEC%(%,%)' OR p.type LIKE 'NUMERIC(%,%)')", Nothing)(0), ResultSet)
        For Each table In columns.Rows.GroupBy(Function(r) CStr(r(0)))
            Dim names As String = String.Join(", ", table.Select(Function(r) """" & CStr(r(1)) & """"))
            Dim rounded As String = String.Join(", ", table.Select(Function(r) String.Format("""{0}"" = CASE WHEN typeof(""{0}"") = 'real' THEN ROUND(""{0}"", {1}) ELSE ""{0}"" END", r(1), r(2))))
            For Each trigger In {"INSERT", "UPDATE OF " & names}
                Run(String.Format("CREATE TRIGGER ""{0}_{1}_scale"" AFTER {2} ON ""{0}"" BEGIN UPDATE ""{0}"" SET {3} WHERE rowid = NEW.rowid; END",
                                  table.Key, trigger.Split(" "c)(0), trigger, rounded), Nothing)
            Next
        Next
    End Sub

    ''' <summary>A SQL batch, or sp_executesql's statement with its parameters.</summary>
    Public Function Execute(ByVal sql As String, ByVal params As Dictionary(Of String, Object)) As List(Of Object)
        Dim m As Match = Regex.Match(sql, "^\s*EXEC(UTE)?\s+([\w\.\[\]]+)\s*;?\s*$", RegexOptions.IgnoreCase)
        If m.Success Then Return CallProcedure(m.Groups(2).Value, params)
        Return RunScript(TSql.Translate(sql, AddressOf Exists, _catalog), params)
    End Function

    ''' <summary>BEGIN, COMMIT or ROLLBACK of the connection's transaction.</summary>
    Public Sub Transaction(ByVal statement As String)
        Run(statement, Nothing)
    End Sub

    Public Function CallProcedure(ByVal name As String, ByVal params As Dictionary(Of String, Object)) As List(Of Object)
        Dim fileName As String = ProcedureFile(name)
        If fileName Is Nothing Then Throw New InvalidOperationException("Could not find stored procedure '" & name & "'.")
        Return RunScript(TSql.Translate(File.ReadAllText(fileName), AddressOf Exists, _catalog), params)
    End Function

    ''' <summary>
    ''' Runs a batch statement by statement, as T-SQL does: DECLARE, SET @v = …, SELECT @v = … FROM …
    ''' keep variables (bound like parameters), IF … [ELSE …] with BEGIN … END blocks choose what runs.
    ''' </summary>
    Private Function RunScript(ByVal text As String, ByVal params As Dictionary(Of String, Object)) As List(Of Object)
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If params IsNot Nothing Then
            For Each p As KeyValuePair(Of String, Object) In params
                vars(If(p.Key.StartsWith("@"), p.Key, "@" & p.Key)) = p.Value
            Next
        End If
        Dim statements As List(Of String) = TSql.Statements(text)
        Dim items As New List(Of Object)
        Dim i As Integer = 0
        Do While i < statements.Count
            RunStatement(statements, i, vars, items, False)
        Loop
        ' The parameters end with the values the batch left them (output parameters).
        If params IsNot Nothing Then
            For Each key As String In params.Keys.ToList()
                params(key) = vars(If(key.StartsWith("@"), key, "@" & key))
            Next
        End If
        Return items
    End Function

    ''' <summary>One statement, BEGIN … END block or IF of the batch, from statements(i); skip runs nothing.</summary>
    Private Sub RunStatement(ByVal statements As List(Of String), ByRef i As Integer, ByVal vars As Dictionary(Of String, Object), ByVal items As List(Of Object), ByVal skip As Boolean)
        Dim s As String = statements(i)
        Dim u As String = s.ToUpperInvariant
        i += 1
        If u = "BEGIN" Then
            Do While i < statements.Count AndAlso statements(i).ToUpperInvariant <> "END"
                RunStatement(statements, i, vars, items, skip)
            Loop
            i += 1
        ElseIf u = "END" OrElse u = "ELSE" Then
            ' An END or ELSE without its BEGIN or IF: nothing to run.
        ElseIf Regex.IsMatch(u, "^IF\b") Then
            Dim condition As Boolean = Not skip AndAlso CInt(Scalar("SELECT CASE WHEN " & s.Substring(2) & " THEN 1 ELSE 0 END", vars)) = 1
            If i < statements.Count Then RunStatement(statements, i, vars, items, skip OrElse Not condition)
            If i < statements.Count AndAlso statements(i).ToUpperInvariant = "ELSE" Then
                i += 1
                If i < statements.Count Then RunStatement(statements, i, vars, items, skip OrElse condition)
            End If
        ElseIf skip Then
        ElseIf Regex.IsMatch(u, "^SET\s+\w+\s+(ON|OFF)$") Then
            ' Session options; FMTONLY (metadata without rows) and NO_BROWSETABLE (base tables and keys) are kept.
            If u.StartsWith("SET FMTONLY") Then _formatOnly = u.EndsWith("ON")
            If u.StartsWith("SET NO_BROWSETABLE") Then _browse = u.EndsWith("ON")
        ElseIf Regex.IsMatch(u, "^EXEC(UTE)?\s+\S*SP_TABLECOLLATIONS_100\b") Then
            ' The columns of a table and their collation, as SqlBulkCopy asks for them.
            Dim table As String = Regex.Match(s, "'([^']*)'").Groups(1).Value.Replace("[", "").Replace("]", "")
            items.Add(Run("SELECT cid + 1 AS colid, name, CAST(NULL AS BLOB) AS tds_collation_100, 'SQL_Latin1_General_CP1_CI_AS' AS collation_name " &
                          "FROM pragma_table_info(@T) ORDER BY cid", New Dictionary(Of String, Object) From {{"@T", table.Substring(table.LastIndexOf("."c) + 1)}})(0))
        ElseIf u.StartsWith("DECLARE") Then
            For Each d As Match In Regex.Matches(s, "(@\w+)[^,=@]*(=\s*([^,]+))?")
                vars(d.Groups(1).Value) = If(d.Groups(3).Success, Scalar("SELECT " & d.Groups(3).Value, vars), DBNull.Value)
            Next
        ElseIf Regex.IsMatch(s, "^SET\s+@\w+\s*=", RegexOptions.IgnoreCase) Then
            Dim m As Match = Regex.Match(s, "^SET\s+(@\w+)\s*=\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            vars(m.Groups(1).Value) = Scalar("SELECT " & m.Groups(2).Value, vars)
        ElseIf Regex.IsMatch(s, "^SELECT\s+@\w+\s*=", RegexOptions.IgnoreCase) Then
            ' SELECT @a = x, @b = y FROM …: the columns of the last row go to the variables.
            Dim names As New List(Of String)
            Dim query As String = Regex.Replace(s, "(?<=^SELECT\s+|,\s*)(@\w+)\s*=(?!=)", Function(m)
                                                                                          names.Add(m.Groups(1).Value)
                                                                                          Return ""
                                                                                      End Function, RegexOptions.IgnoreCase)
            Dim rs As ResultSet = Run(query, vars).OfType(Of ResultSet).FirstOrDefault()
            If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
                For n As Integer = 0 To Math.Min(names.Count, rs.Columns.Count) - 1
                    vars(names(n)) = rs.Rows(rs.Rows.Count - 1)(n)
                Next
            End If
        ElseIf Regex.IsMatch(u, "^EXEC(UTE)?\s+[\w\.""]+") Then
            ' EXEC name [@p = value | value, …]: values by name, or in the order the procedure names its @parameters.
            Dim m As Match = Regex.Match(s, "^EXEC(?:UTE)?\s+([\w\.""]+)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim fileName As String = ProcedureFile(m.Groups(1).Value.Replace("""", ""))
            If fileName Is Nothing Then Throw New InvalidOperationException("Could not find stored procedure '" & m.Groups(1).Value & "'.")
            Dim text As String = TSql.Translate(File.ReadAllText(fileName), AddressOf Exists, _catalog)
            Dim declared As List(Of String) = Regex.Matches(text, "@\w+").Cast(Of Match).Select(Function(n) n.Value).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim position As Integer = 0
            For Each a As Match In Regex.Matches(m.Groups(2).Value, "\s*(?:(@\w+)\s*=\s*)?('(?:[^']|'')*'|[^,]+)")
                Dim name As String = If(a.Groups(1).Success, a.Groups(1).Value, If(position < declared.Count, declared(position), "@" & position))
                args(name) = Scalar("SELECT " & a.Groups(2).Value.Trim, vars)
                position += 1
            Next
            items.AddRange(RunScript(text, args))
        Else
            items.AddRange(Run(s, vars))
        End If
    End Sub

    Private Function Scalar(ByVal sql As String, ByVal vars As Dictionary(Of String, Object)) As Object
        Dim rs As ResultSet = Run(sql, vars).OfType(Of ResultSet).First()
        Return If(rs.Rows.Count = 0, DBNull.Value, rs.Rows(0)(0))
    End Function

    ''' <summary>db/procedures/NAME.sql for "NAME", "dbo.NAME" or "[dbo].[NAME]", whatever the case.</summary>
    Private Shared Function ProcedureFile(ByVal name As String) As String
        name = name.Replace("[", "").Replace("]", "").Trim()
        name = name.Substring(name.LastIndexOf("."c) + 1)
        Dim folder As String = Path.Combine(DbFolder, "procedures")
        If Not Directory.Exists(folder) Then Return Nothing
        Return Directory.GetFiles(folder, "*.sql").FirstOrDefault(Function(f) Path.GetFileNameWithoutExtension(f).Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>OBJECT_ID(name) IS NOT NULL: a procedure file, a table or a view of that name.</summary>
    Private Function Exists(ByVal name As String) As Boolean
        If ProcedureFile(name) IsNot Nothing Then Return True
        name = name.Replace("[", "").Replace("]", "").Trim()
        Dim p As New Dictionary(Of String, Object) From {{"@N", name.Substring(name.LastIndexOf("."c) + 1)}}
        Dim rs As ResultSet = DirectCast(Run("SELECT COUNT(*) FROM sqlite_master WHERE name = @N COLLATE NOCASE", p)(0), ResultSet)
        Return CInt(rs.Rows(0)(0)) > 0
    End Function

    ''' <summary>Runs SQLite text; every @NAME in it is bound to the parameter of that name, or NULL.</summary>
    Private Function Run(ByVal text As String, ByVal params As Dictionary(Of String, Object)) As List(Of Object)
        Dim items As New List(Of Object)
        If text.Trim = String.Empty Then Return items
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If params IsNot Nothing Then
            For Each p As KeyValuePair(Of String, Object) In params
                values(If(p.Key.StartsWith("@"), p.Key, "@" & p.Key)) = p.Value
            Next
        End If
        Using cm As SqliteCommand = _cn.CreateCommand()
            cm.CommandText = text
            For Each m As Match In Regex.Matches(text, "@\w+")
                If Not cm.Parameters.Contains(m.Value) Then
                    Dim v As Object = Nothing
                    values.TryGetValue(m.Value, v)
                    cm.Parameters.AddWithValue(m.Value, ToSqlite(v))
                End If
            Next
            Using rd As SqliteDataReader = cm.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then items.Add(ReadResult(rd, text))
                Loop While rd.NextResult()
                If rd.RecordsAffected >= 0 Then items.Add(CLng(rd.RecordsAffected))
            End Using
        End Using
        Return items
    End Function

    ''' <summary>SqlBulkCopy's rows: inserted into the table's columns, in one transaction unless one is open.</summary>
    Public Function BulkInsert(ByVal table As String, ByVal columns As List(Of String), ByVal rows As List(Of Object())) As Long
        Dim names As String = String.Join(", ", columns.Select(Function(c) """" & c & """"))
        Dim values As String = String.Join(", ", columns.Select(Function(c, i) "@P" & i))
        Dim own As Boolean = IsAutocommit()
        If own Then Run("BEGIN", Nothing)
        Try
            For Each row As Object() In rows
                Dim p As New Dictionary(Of String, Object)
                For i As Integer = 0 To columns.Count - 1
                    p("@P" & i) = row(i)
                Next
                Run("INSERT INTO """ & table & """ (" & names & ") VALUES (" & values & ")", p)
            Next
            If own Then Run("COMMIT", Nothing)
        Catch
            If own Then Run("ROLLBACK", Nothing)
            Throw
        End Try
        Return rows.Count
    End Function

    Private Function IsAutocommit() As Boolean
        Return SQLitePCL.raw.sqlite3_get_autocommit(_cn.Handle) <> 0
    End Function

    Private Shared Function ToSqlite(ByVal v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is Date Then Return CDate(v).ToString(DateFormat, CultureInfo.InvariantCulture)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If TypeOf v Is Guid Then Return v.ToString()
        Return v
    End Function

    ''' <summary>
    ''' Reads a result set and gives each column the SQL Server type of its declared type in
    ''' the schema, or, for an expression, of the declared types it reads as SQL Server types the
    ''' expression (ResultTypes, from the statement's text), else of the values it holds. With NO_BROWSETABLE it tells each
    ''' column's base table and name and whether it is a key; with FMTONLY it keeps no rows.
    ''' </summary>
    Private Function ReadResult(ByVal rd As SqliteDataReader, ByVal statement As String) As ResultSet
        Dim rs As New ResultSet
        Dim decl(rd.FieldCount - 1) As String
        ' Told from the text, a statement alone, only when a column has no declared type.
        Dim computed As New Lazy(Of List(Of String))(Function() If(TSql.Statements(statement).Count = 1, ResultTypes.Of(statement, AddressOf TableColumns), Nothing))
        For i As Integer = 0 To rd.FieldCount - 1
            rs.Columns.Add(New Column With {.Name = rd.GetName(i)})
            decl(i) = rd.GetDataTypeName(i).ToUpperInvariant
            ' No declared type (SQLite names the value's storage instead): the expression's.
            If {"INTEGER", "REAL", "TEXT", "BLOB"}.Contains(decl(i)) AndAlso computed.Value IsNot Nothing AndAlso computed.Value.Count = rd.FieldCount AndAlso computed.Value(i) IsNot Nothing Then decl(i) = computed.Value(i).ToUpperInvariant
        Next
        If _browse Then
            For Each info As DataRow In rd.GetSchemaTable().Rows
                Dim c As Column = rs.Columns(CInt(info("ColumnOrdinal")))
                c.BaseTable = If(TypeOf info("BaseTableName") Is String, CStr(info("BaseTableName")), Nothing)
                c.BaseName = If(TypeOf info("BaseColumnName") Is String, CStr(info("BaseColumnName")), Nothing)
                c.Key = TypeOf info("IsKey") Is Boolean AndAlso CBool(info("IsKey"))
            Next
        End If
        Do While rd.Read()
            If _formatOnly Then Continue Do
            Dim row(rd.FieldCount - 1) As Object
            rd.GetValues(row)
            rs.Rows.Add(row)
        Loop
        For i As Integer = 0 To rs.Columns.Count - 1
            Dim c As Column = rs.Columns(i)
            c.Kind = KindOf(decl(i), rs.Rows.Select(Function(r) r(i)).Where(Function(v) Not TypeOf v Is DBNull).ToList())
            For Each row As Object() In rs.Rows
                row(i) = Convert(c.Kind, row(i))
                If TypeOf row(i) Is String AndAlso CStr(row(i)).Length > 4000 Then c.Long = True
                If TypeOf row(i) Is Byte() AndAlso DirectCast(row(i), Byte()).Length > 8000 Then c.Long = True
                If TypeOf row(i) Is Decimal Then c.Scale = Math.Max(c.Scale, (Decimal.GetBits(Decimal.Round(CDec(row(i)), 6) / 1.000000000000000000000000000D)(3) >> 16) And &HFF)
            Next
            If c.Kind = ColumnKind.Decimal Then c.Scale = Math.Max(2, c.Scale)
        Next
        Return rs
    End Function

    ''' <summary>Each column of a table (of the database schema, Nothing for any) and its declared type.</summary>
    Private Function TableColumns(ByVal schema As String, ByVal table As String) As List(Of KeyValuePair(Of String, String))
        Dim columns As New List(Of KeyValuePair(Of String, String))
        Using cm As SqliteCommand = _cn.CreateCommand()
            cm.CommandText = "SELECT name, type FROM pragma_table_info(@T" & If(schema Is Nothing, ")", ", @S)")
            cm.Parameters.AddWithValue("@T", table)
            If schema IsNot Nothing Then cm.Parameters.AddWithValue("@S", schema)
            Using rd As SqliteDataReader = cm.ExecuteReader()
                Do While rd.Read()
                    columns.Add(New KeyValuePair(Of String, String)(rd.GetString(0), rd.GetString(1)))
                Loop
            End Using
        End Using
        Return columns
    End Function

    Friend Shared Function KindOf(ByVal decl As String, ByVal values As List(Of Object)) As ColumnKind
        Select Case True
            Case decl = "INTEGER" OrElse decl = "REAL" OrElse decl = "TEXT" OrElse decl = "BLOB"
                If values.Any(Function(v) TypeOf v Is String) Then Return ColumnKind.String
                If values.Any(Function(v) TypeOf v Is Double) Then Return ColumnKind.Float
                If values.Any(Function(v) TypeOf v Is Byte()) Then Return ColumnKind.Binary
                If values.Count = 0 Then Return If(decl = "INTEGER", ColumnKind.Int, If(decl = "REAL", ColumnKind.Float, ColumnKind.String))
                Return If(values.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), ColumnKind.Int, ColumnKind.Long)
            Case decl = "BIGINT" : Return ColumnKind.Long
            Case decl = "SMALLINT" : Return ColumnKind.Short
            Case decl = "TINYINT" : Return ColumnKind.Byte
            Case decl.Contains("INT") : Return ColumnKind.Int
            Case decl = "BIT" : Return ColumnKind.Bit
            Case decl.Contains("DEC") OrElse decl.Contains("NUMERIC") OrElse decl.Contains("MONEY") : Return ColumnKind.Decimal
            Case decl.Contains("FLOA") OrElse decl.Contains("DOUB") : Return ColumnKind.Float
            Case decl.Contains("DATE") OrElse decl.Contains("TIME") : Return ColumnKind.DateTime
            Case decl.Contains("BINARY") OrElse decl.Contains("IMAGE") : Return ColumnKind.Binary
            Case Else : Return ColumnKind.String
        End Select
    End Function

    Private Shared Function Convert(ByVal kind As ColumnKind, ByVal v As Object) As Object
        If TypeOf v Is DBNull Then Return v
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Try
            Select Case kind
                Case ColumnKind.Byte, ColumnKind.Short, ColumnKind.Int, ColumnKind.Long
                    Return CLng(System.Convert.ToDecimal(v, inv))
                Case ColumnKind.Bit : Return System.Convert.ToDecimal(v, inv) <> 0
                Case ColumnKind.Float : Return System.Convert.ToDouble(v, inv)
                Case ColumnKind.Decimal : Return System.Convert.ToDecimal(v, inv)
                Case ColumnKind.DateTime : Return SqlFunctions.AsDate(v)
                Case ColumnKind.Binary : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(System.Convert.ToString(v, inv)))
                Case Else : Return If(TypeOf v Is Byte(), Encoding.UTF8.GetString(DirectCast(v, Byte())), System.Convert.ToString(v, inv))
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Return DBNull.Value
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _cn.Dispose()
    End Sub
End Class
