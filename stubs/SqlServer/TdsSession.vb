' Stands in for SQL Server: one client connection, spoken in TDS 7.4 as SqlClient speaks it
' (pre-login without encryption, login, SQL batches, RPC calls, transactions, SqlBulkCopy's bulk
' load, attention). Every statement and procedure call goes to the connection's Database; results
' go back as TDS result sets (with base tables and keys under NO_BROWSETABLE), row counts and errors.
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions

Public Class TdsSession
    Private Const PacketSize As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private _db As Database
    Private _transaction As Long
    Private _bulkTable As String
    Private _bulkColumns As List(Of String)

    Public Sub New(ByVal client As TcpClient)
        _client = client
        _stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg As Byte() = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(PreLogin())
                    Case &H10 : Send(Login(msg))
                    Case &H1 : Send(Batch(msg))
                    Case &H3 : Send(Rpc(msg))
                    Case &H7 : Send(BulkLoad(msg))
                    Case &HE : Send(Transaction(msg))
                    ' An attention is answered at once with a DONE that carries the attention bit
                    ' (&H20). Each request here runs to its end before the next message is read,
                    ' so nothing is cancelled. SQL Server instead stops the running request first.
                    Case &H6 : Send(Done(&HFD, &H20, 0, 0))
                    Case Else : Send(ErrorTokens("Request type " & type & " is not supported.", &HFD))
                End Select
            Loop
        Catch ex As IOException
        Finally
            If _db IsNot Nothing Then _db.Dispose()
            _client.Close()
        End Try
    End Sub

#Region "Packets"
    ''' <summary>Reads one message (all its packets up to end-of-message); Nothing when the client closed.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = (CInt(header(2)) << 8) Or header(3)
            Dim data As Byte() = ReadExactly(length - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read As Integer = 0
        Do While read < count
            Dim n As Integer = _stream.Read(buffer, read, count - read)
            If n = 0 Then Return Nothing
            read += n
        Loop
        Return buffer
    End Function

    ''' <summary>Sends a tabular response in packets of PacketSize bytes.</summary>
    Private Sub Send(ByVal data As Byte())
        Dim offset As Integer = 0
        Dim number As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = &H4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            ' Bytes 4 and 5 of the header, where SQL Server puts the session's process id (SPID),
            ' stay zero here, as does the window byte.
            packet(6) = number
            Array.Copy(data, offset, packet, 8, size)
            _stream.Write(packet, 0, packet.Length)
            offset += size
            number = CByte((number + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub
#End Region

#Region "Login"
    Private Function PreLogin() As Byte()
        ' Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, then the terminator.
        Dim values As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim ms As New MemoryStream
        Dim offset As Integer = values.Length * 5 + 1
        For i As Integer = 0 To values.Length - 1
            ms.WriteByte(CByte(i))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(values(i).Length))
            offset += values(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each v As Byte() In values
            ms.Write(v, 0, v.Length)
        Next
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' The user name and password in LOGIN7 are never read, so any credentials log in. SQL Server
    ''' checks them and answers a failed login with error 18456.
    ''' </summary>
    Private Function Login(ByVal msg As Byte()) As Byte()
        ' LOGIN7: the database name's offset and length (in characters) stand at bytes 68 and 70.
        Dim catalog As String = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), BitConverter.ToUInt16(msg, 70) * 2)
        If catalog = String.Empty Then catalog = "master"
        Try
            _db = New Database(catalog)
        Catch ex As Exception
            Return ErrorTokens("Cannot open database """ & catalog & """ requested by the login. " & ex.Message, &HFD, 911)
        End Try
        Dim w As New TokenWriter
        w.EnvChange(1, catalog, "master")
        w.Bytes(&HE3) : w.Word(1 + 1 + 5 + 1) : w.Bytes(7, 5) : w.Bytes(Collation) : w.Bytes(0)
        ' The packet size is announced as 4096 whatever size the client's LOGIN7 asks for, and
        ' Send cuts every response at that size. SQL Server takes the size the client requests.
        w.EnvChange(4, PacketSize.ToString, PacketSize.ToString)
        Dim prog As String = "Microsoft SQL Server"
        w.Bytes(&HAD) : w.Word(1 + 4 + 1 + prog.Length * 2 + 4)
        ' The server version here is fixed at 11.0.0, as it is in PreLogin's VERSION option. SQL
        ' Server reports its own build.
        w.Bytes(1, &H74, 0, 0, 4) : w.BVarChar(prog) : w.Bytes(11, 0, 0, 0)
        w.Bytes(Done(&HFD, 0, 0, 0))
        Return w.ToArray()
    End Function
#End Region

#Region "Requests"
    ''' <summary>Skips ALL_HEADERS (TDS 7.2 and later), whose first four bytes give its length.</summary>
    Private Shared Function SkipHeaders(ByVal msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    Private Function Batch(ByVal msg As Byte()) As Byte()
        Dim start As Integer = SkipHeaders(msg)
        Dim sql As String = Encoding.Unicode.GetString(msg, start, msg.Length - start)
        Dim bulk As Match = Regex.Match(sql, "^\s*insert\s+bulk\s+(\S+)\s*\((.*)\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If bulk.Success Then
            Dim table As String = bulk.Groups(1).Value.Replace("[", "").Replace("]", "")
            _bulkTable = table.Substring(table.LastIndexOf("."c) + 1)
            _bulkColumns = Regex.Matches(bulk.Groups(2).Value, "\[([^\]]+)\]\s+\w+").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
            Return Done(&HFD, 0, 0, 0)
        End If
        Try
            Return Results(_db.Execute(sql, New Dictionary(Of String, Object)), False)
        Catch ex As Exception
            Return ErrorTokens(ex.Message, &HFD)
        End Try
    End Function

    ''' <summary>
    ''' SqlBulkCopy: "insert bulk TABLE ([column] type, …)" names the table and columns; the bulk
    ''' load message that follows holds COLMETADATA and the rows, inserted through Database.BulkInsert.
    ''' </summary>
    Private Function BulkLoad(ByVal msg As Byte()) As Byte()
        Try
            If _bulkTable Is Nothing Then Throw New InvalidOperationException("A bulk load comes without its insert bulk statement.")
            Dim r As New RequestReader(msg, 0)
            If r.Byte() <> &H81 Then Throw New InvalidOperationException("A bulk load starts with its columns.")
            Dim infos As New List(Of Integer())
            For i As Integer = 1 To r.Word()
                r.Take(6) ' user type, flags
                infos.Add(r.TypeInfo(True))
                r.Chars(r.Byte())
            Next
            Dim rows As New List(Of Object())
            Do While r.Position < msg.Length AndAlso msg(r.Position) = &HD1
                r.Byte()
                rows.Add(infos.Select(Function(info) r.Value(info, True)).ToArray())
            Loop
            Dim count As Long = _db.BulkInsert(_bulkTable, _bulkColumns, rows)
            Return Done(&HFD, &H10, &HF0, count)
        Catch ex As Exception
            Return ErrorTokens(ex.Message, &HFD)
        Finally
            _bulkTable = Nothing
        End Try
    End Function

    Private Function Rpc(ByVal msg As Byte()) As Byte()
        Dim r As New RequestReader(msg, SkipHeaders(msg))
        Dim name As String
        Dim nameLength As Integer = r.Word()
        If nameLength = &HFFFF Then
            Dim id As Integer = r.Word()
            ' Only procedure id 10 (sp_executesql) is recognized. Any other id, such as those of
            ' sp_prepare or sp_execute, becomes the name "proc n" and goes to CallProcedure. SQL
            ' Server runs each of its special procedures.
            name = If(id = 10, "sp_executesql", "proc " & id)
        Else
            name = r.Chars(nameLength)
        End If
        r.Word() ' option flags
        Dim names As New List(Of String)
        Dim values As New List(Of Object)
        Dim outputs As New List(Of Integer)
        Try
            Do While r.Position < msg.Length AndAlso msg(r.Position) <> &H80 AndAlso msg(r.Position) <> &HFF
                names.Add(r.Chars(r.Byte()))
                If (r.Byte() And 1) <> 0 Then outputs.Add(names.Count - 1) ' status flags: by reference (output)
                values.Add(r.TypedValue())
            Loop
            Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim items As List(Of Object)
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                ' @stmt and the parameter declarations come first; the values follow, bound by name.
                For i As Integer = 2 To names.Count - 1
                    params(names(i)) = values(i)
                Next
                items = _db.Execute(CStr(values(0)), params)
            Else
                For i As Integer = 0 To names.Count - 1
                    params(names(i)) = values(i)
                Next
                items = _db.CallProcedure(name, params)
            End If
            ' RETURNVALUE: each output parameter with the value the call left it, typed by that value.
            Dim returns As New TokenWriter
            For Each i As Integer In outputs
                Dim v As Object = params(names(i))
                Dim c As New Column With {.Name = names(i), .Kind = ColumnKind.Long}
                If TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then c.Kind = ColumnKind.Float
                If TypeOf v Is String Then c.Kind = ColumnKind.String
                If TypeOf v Is Date Then c.Kind = ColumnKind.DateTime
                If TypeOf v Is Boolean Then c.Kind = ColumnKind.Bit
                If TypeOf v Is Byte() Then c.Kind = ColumnKind.Binary
                returns.Bytes(&HAC) : returns.Word(i) : returns.BVarChar(names(i)) : returns.Bytes(1) : returns.Int(0) : returns.Word(1)
                WriteTypeInfo(returns, c)
                WriteValue(returns, c, v)
            Next
            Return Results(items, True, returns.ToArray())
        Catch ex As Exception
            Return ErrorTokens(ex.Message, &HFE)
        End Try
    End Function

        ''' <summary>
        ''' Transaction manager requests (SqlConnection.BeginTransaction, Commit, Rollback): 5 begin,
        ''' 7 commit, 8 rollback, run on the SQLite connection and told back by ENVCHANGE 8, 9, 10.
        ''' </summary>
        Private Function Transaction(ByVal msg As Byte()) As Byte()
            Dim request As Integer = BitConverter.ToUInt16(msg, SkipHeaders(msg))
            Dim statement As String = If(request = 5, "BEGIN", If(request = 7, "COMMIT", If(request = 8, "ROLLBACK", Nothing)))
            If statement Is Nothing Then Return ErrorTokens("Transaction request " & request & " is not supported.", &HFD)
            Try
                _db.Transaction(statement)
            Catch ex As Exception
                Return ErrorTokens(ex.Message, &HFD)
            End Try
            If request = 5 Then _transaction += 1
            Dim descriptor As Byte() = BitConverter.GetBytes(_transaction)
            Dim w As New TokenWriter
            w.Bytes(&HE3) : w.Word(1 + 1 + 8 + 1)
            If request = 5 Then
                w.Bytes(8, 8) : w.Bytes(descriptor) : w.Bytes(0)
            Else
                w.Bytes(CByte(request + 2), 0, 8) : w.Bytes(descriptor)
            End If
            w.Bytes(Done(&HFD, 0, 0, 0))
            Return w.ToArray()
        End Function
#End Region

#Region "Responses"
    ''' <summary>Result sets and row counts, each closed by DONE (batch) or DONEINPROC (RPC).</summary>
    Private Function Results(ByVal items As List(Of Object), ByVal inProc As Boolean, Optional ByVal returnValues As Byte() = Nothing) As Byte()
        Dim w As New TokenWriter
        For i As Integer = 0 To items.Count - 1
            Dim more As Integer = If(inProc OrElse i < items.Count - 1, 1, 0)
            Dim token As Byte = If(inProc, CByte(&HFF), CByte(&HFD))
            If TypeOf items(i) Is ResultSet Then
                Dim rs As ResultSet = DirectCast(items(i), ResultSet)
                WriteResultSet(w, rs)
                w.Bytes(Done(token, more Or &H10, &HC1, rs.Rows.Count))
            Else
                w.Bytes(Done(token, more Or &H10, &HC3, CLng(items(i))))
            End If
        Next
        If inProc Then
            ' The return status is always 0, for sp_executesql and stored procedures alike. SQL
            ' Server sends the value that the procedure's RETURN statement gave.
            w.Bytes(&H79) : w.Int(0)
            If returnValues IsNot Nothing Then w.Bytes(returnValues)
            w.Bytes(Done(&HFE, 0, &HE0, 0))
        ElseIf items.Count = 0 Then
            w.Bytes(Done(&HFD, 0, 0, 0))
        End If
        Return w.ToArray()
    End Function

    Private Shared Function Done(ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal count As Long) As Byte()
        Dim w As New TokenWriter
        w.Bytes(token) : w.Word(status) : w.Word(command) : w.Long(count)
        Return w.ToArray()
    End Function

    Private Shared Function ErrorTokens(ByVal message As String, ByVal doneToken As Byte, Optional ByVal number As Integer = 50000) As Byte()
        Dim w As New TokenWriter
        Dim server As String = "SqlServer"
        w.Bytes(&HAA) : w.Word(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        w.Int(number) : w.Bytes(1, 16)
        w.Word(message.Length) : w.Chars(message)
        w.BVarChar(server) : w.BVarChar("") : w.Int(1)
        w.Bytes(Done(doneToken, 2, 0, 0))
        Return w.ToArray()
    End Function

    Private Shared Sub WriteResultSet(ByVal w As TokenWriter, ByVal rs As ResultSet)
        w.Bytes(&H81) : w.Word(rs.Columns.Count)
        For Each c As Column In rs.Columns
            w.Int(0) : w.Word(If(rs.Columns.Any(Function(b) b.BaseTable IsNot Nothing) AndAlso c.BaseTable Is Nothing, 1, 9)) ' user type, flags: nullable, updatable unknown (not an expression)
            WriteTypeInfo(w, c)
            w.BVarChar(c.Name)
        Next
        If rs.Columns.Any(Function(c) c.BaseTable IsNot Nothing) Then
            ' NO_BROWSETABLE: TABNAME (the base tables) and COLINFO (each column's table, key and base name).
            Dim tables As List(Of String) = rs.Columns.Where(Function(c) c.BaseTable IsNot Nothing).Select(Function(c) c.BaseTable).Distinct().ToList()
            w.Bytes(&HA4) : w.Word(tables.Sum(Function(t) 3 + t.Length * 2))
            For Each t As String In tables
                w.Bytes(1) : w.Word(t.Length) : w.Chars(t)
            Next
            Dim infos As New TokenWriter
            For i As Integer = 0 To rs.Columns.Count - 1
                Dim c As Column = rs.Columns(i)
                Dim different As Boolean = c.BaseName IsNot Nothing AndAlso c.BaseName <> c.Name
                infos.Bytes(CByte(i + 1), CByte(tables.IndexOf(c.BaseTable) + 1),
                            CByte(If(c.BaseTable Is Nothing, &H4, 0) Or If(c.Key, &H8, 0) Or If(different, &H20, 0)))
                If different Then infos.BVarChar(c.BaseName)
            Next
            Dim info As Byte() = infos.ToArray()
            w.Bytes(&HA5) : w.Word(info.Length) : w.Bytes(info)
        End If
        For Each row As Object() In rs.Rows
            w.Bytes(&HD1)
            For i As Integer = 0 To rs.Columns.Count - 1
                WriteValue(w, rs.Columns(i), row(i))
            Next
        Next
    End Sub

    Private Shared Sub WriteTypeInfo(ByVal w As TokenWriter, ByVal c As Column)
        Select Case c.Kind
            Case ColumnKind.Byte : w.Bytes(&H26, 1)
            Case ColumnKind.Short : w.Bytes(&H26, 2)
            Case ColumnKind.Int : w.Bytes(&H26, 4)
            Case ColumnKind.Long : w.Bytes(&H26, 8)
            Case ColumnKind.Bit : w.Bytes(&H68, 1)
            Case ColumnKind.Float : w.Bytes(&H6D, 8)
            ' Decimal values always announce precision 38 with the column's scale. SQL Server
            ' announces the precision the column was declared with.
            Case ColumnKind.Decimal : w.Bytes(&H6A, 17, 38, CByte(c.Scale))
            Case ColumnKind.DateTime : w.Bytes(&H6F, 8)
            Case ColumnKind.Binary : w.Bytes(&HA5) : w.Word(If(c.Long, &HFFFF, 8000))
            ' Every text column is described as nvarchar (&HE7), 8000 bytes or max, even one
            ' declared varchar. SQL Server describes varchar columns with type &HA7 and their
            ' declared length.
            Case Else : w.Bytes(&HE7) : w.Word(If(c.Long, &HFFFF, 8000)) : w.Bytes(Collation)
        End Select
    End Sub

    Private Shared Sub WriteValue(ByVal w As TokenWriter, ByVal c As Column, ByVal v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColumnKind.Byte, ColumnKind.Short, ColumnKind.Int, ColumnKind.Long, ColumnKind.Bit
                Dim size As Integer = If(c.Kind = ColumnKind.Short, 2, If(c.Kind = ColumnKind.Int, 4, If(c.Kind = ColumnKind.Long, 8, 1)))
                If isNull Then w.Bytes(0) : Return
                w.Bytes(CByte(size))
                w.Bytes(BitConverter.GetBytes(If(c.Kind = ColumnKind.Bit, If(CBool(v), 1L, 0L), CLng(v))).Take(size).ToArray())
            Case ColumnKind.Float
                If isNull Then w.Bytes(0) : Return
                w.Bytes(8) : w.Bytes(BitConverter.GetBytes(CDbl(v)))
            Case ColumnKind.Decimal
                If isNull Then w.Bytes(0) : Return
                Dim d As Decimal = Decimal.Round(CDec(v), c.Scale)
                Dim n As BigInteger = New BigInteger(Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, c.Scale))))
                Dim magnitude(15) As Byte
                Dim raw As Byte() = n.ToByteArray()
                Array.Copy(raw, magnitude, Math.Min(16, raw.Length))
                w.Bytes(17, If(d < 0, CByte(0), CByte(1))) : w.Bytes(magnitude)
            Case ColumnKind.DateTime
                If isNull Then w.Bytes(0) : Return
                Dim d As Date = CDate(v)
                w.Bytes(8) : w.Int((d.Date - New Date(1900, 1, 1)).Days)
                w.Int(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim data As Byte() = Nothing
                If Not isNull Then data = If(c.Kind = ColumnKind.Binary, DirectCast(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                If c.Long Then
                    ' PLP: total length, one chunk, terminator.
                    If isNull Then w.Long(-1) : Return
                    w.Long(data.Length)
                    If data.Length > 0 Then w.Int(data.Length) : w.Bytes(data)
                    w.Int(0)
                Else
                    If isNull Then w.Word(&HFFFF) : Return
                    w.Word(data.Length) : w.Bytes(data)
                End If
        End Select
    End Sub
#End Region
End Class

''' <summary>Writes TDS tokens: little-endian numbers, UTF-16 strings.</summary>
Friend Class TokenWriter
    Private ReadOnly _ms As New MemoryStream

    Public Sub Bytes(ParamArray ByVal values As Byte())
        _ms.Write(values, 0, values.Length)
    End Sub
    Public Sub Word(ByVal v As Integer)
        Bytes(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub
    Public Sub Int(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub [Long](ByVal v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Chars(ByVal s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub BVarChar(ByVal s As String)
        Bytes(CByte(s.Length)) : Chars(s)
    End Sub
    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Bytes(&HE3) : Word(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2)
        Bytes(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub
    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function
End Class

''' <summary>Reads the parameters of an RPC request: names, TYPE_INFO and values.</summary>
Friend Class RequestReader
    Private ReadOnly _data As Byte()
    Public Position As Integer

    Public Sub New(ByVal data As Byte(), ByVal position As Integer)
        _data = data
        Me.Position = position
    End Sub

    Public Function [Byte]() As Byte
        Position += 1
        Return _data(Position - 1)
    End Function
    Public Function Word() As Integer
        Position += 2
        Return BitConverter.ToUInt16(_data, Position - 2)
    End Function
    Public Function Take(ByVal count As Integer) As Byte()
        Dim b(count - 1) As Byte
        Array.Copy(_data, Position, b, 0, count)
        Position += count
        Return b
    End Function
    Public Function Chars(ByVal count As Integer) As String
        Return Encoding.Unicode.GetString(Take(count * 2))
    End Function

    ''' <summary>One TYPE_INFO and its value, as a .NET value (DBNull for NULL).</summary>
    Public Function TypedValue() As Object
        Return Value(TypeInfo(False), False)
    End Function

    ''' <summary>A TYPE_INFO: the type and its length (fixed, or the maximum; &HFFFF for PLP) and scale.</summary>
    Public Function TypeInfo(ByVal inMetadata As Boolean) As Integer()
        Dim type As Integer = [Byte]()
        Select Case type
            Case &H30, &H32 : Return {type, 1, 0}
            Case &H34 : Return {type, 2, 0}
            Case &H38, &H3B, &H3A, &H7A : Return {type, 4, 0}
            Case &H7F, &H3E, &H3D, &H3C : Return {type, 8, 0}
            Case &H1F, &H28 : Return {type, 0, 0}
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : Return {type, [Byte](), 0}
            Case &H6A, &H6C
                Dim length As Integer = [Byte]()
                [Byte]()
                Return {type, length, [Byte]()}
            Case &H29, &H2A, &H2B : Return {type, 0, [Byte]()}
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim maxLength As Integer = Word()
                If type <> &HA5 AndAlso type <> &HAD Then Take(5)
                Return {type, maxLength, 0}
            Case &H23, &H63, &H22
                Take(4)
                If type <> &H22 Then Take(5)
                If inMetadata Then
                    ' The table name: its parts.
                    For p As Integer = 1 To [Byte]()
                        Chars(Word())
                    Next
                End If
                Return {type, 0, 0}
            Case Else
                Throw New NotSupportedException("Type 0x" & type.ToString("X2") & " is not supported.")
        End Select
    End Function

    ''' <summary>A value of the type (TypeInfo); inRow for a row of a bulk load, where text, ntext and image carry a text pointer.</summary>
    Public Function Value(ByVal info As Integer(), ByVal inRow As Boolean) As Object
        Dim type As Integer = info(0)
        Select Case type
            Case &H30, &H34, &H38, &H7F : Return Decode(&H26, Take(info(1)), 0)
            Case &H32 : Return Decode(&H68, Take(1), 0)
            Case &H3B, &H3E : Return Decode(&H6D, Take(info(1)), 0)
            Case &H3D, &H3A : Return Decode(&H6F, Take(info(1)), 0)
            Case &H3C, &H7A : Return Decode(&H6E, Take(info(1)), 0)
            Case &H1F : Return DBNull.Value
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim data As Byte()
                If info(1) = &HFFFF Then
                    data = Plp()
                Else
                    Dim length As Integer = Word()
                    data = If(length = &HFFFF, Nothing, Take(length))
                End If
                Return Text(type, data)
            Case &H23, &H63, &H22
                If inRow Then
                    Dim pointer As Integer = [Byte]()
                    If pointer = 0 Then Return DBNull.Value
                    Take(pointer + 8)
                End If
                Dim length As Integer = BitConverter.ToInt32(Take(4), 0)
                Return Text(type, If(length < 0, Nothing, Take(length)))
            Case Else
                Return Decode(CByte(type), Take([Byte]()), info(2))
        End Select
    End Function

    Private Shared Function Text(ByVal type As Integer, ByVal data As Byte()) As Object
        If data Is Nothing Then Return DBNull.Value
        If type = &HE7 OrElse type = &HEF OrElse type = &H63 Then Return Encoding.Unicode.GetString(data)
        If type = &HA7 OrElse type = &HAF OrElse type = &H23 Then Return Encoding.Latin1.GetString(data)
        Return data
    End Function

    Private Function Plp() As Byte()
        Dim total As Long = BitConverter.ToInt64(Take(8), 0)
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk As Integer = BitConverter.ToInt32(Take(4), 0)
            If chunk = 0 Then Exit Do
            ms.Write(Take(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function Decode(ByVal type As Byte, ByVal b As Byte(), ByVal scale As Integer) As Object
        If b.Length = 0 Then Return DBNull.Value
        Select Case type
            Case &H26
                Select Case b.Length
                    Case 1 : Return CInt(b(0))
                    Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6E
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case &H6F
                If b.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
            Case &H24 : Return New Guid(b)
            Case &H6A, &H6C
                Dim n As New BigInteger(b.Skip(1).Concat(New Byte() {0}).ToArray())
                Dim d As Decimal = CDec(n) / CDec(Math.Pow(10, scale))
                Return If(b(0) = 0, -d, d)
            Case Else
                ' date, time, datetime2, datetimeoffset: time in 10^-scale seconds, then days from 0001-01-01.
                Dim days As Integer = 0
                Dim timeLength As Integer = If(type = &H28, 0, If(scale <= 2, 3, If(scale <= 4, 4, 5)))
                If type <> &H29 Then days = b(timeLength) Or (CInt(b(timeLength + 1)) << 8) Or (CInt(b(timeLength + 2)) << 16)
                Dim units As Long = 0
                For i As Integer = timeLength - 1 To 0 Step -1
                    units = (units << 8) Or b(i)
                Next
                Return New Date(1, 1, 1).AddDays(days).AddTicks(units * CLng(Math.Pow(10, 7 - scale)))
        End Select
    End Function
End Class
