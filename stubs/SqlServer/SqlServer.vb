' SqlServer: a plain stand-in for SQL Server, for tests and runs on a machine without it.
' It speaks the part of SQL Server's TDS protocol (TDS 7.4, no encryption) that Mono's
' System.Data.SqlClient uses: pre-login, login with any user and password, SQL batches, RPC calls
' of sp_executesql with parameters and of stored procedures by name, result sets, row counts and
' errors. The data is kept in SQLite (Mono.Data.Sqlite); the T-SQL forms SQLite lacks and the
' project sends are rewritten: SELECT TOP n, ISNULL(a, b), SCOPE_IDENTITY(), DELETE without FROM, GETDATE(),
' IDENTITY(1,1) (the table's key), dbo. prefixes, N'...' literals, (max) lengths, CLUSTERED and
' ON [PRIMARY], CREATE PROCEDURE name [@p type, ...] AS ... (kept in the table
' sqlserver_procedures) and EXEC name [args]; text columns compare case-insensitively.
' Usage: mono SqlServer.exe <port> <SQLite database file> [<T-SQL script, GO-separated>]
' The script runs only when the database file is new. Result columns take the .NET types SQL
' Server would give from the declared types of the table columns.
Module Program
    Const PacketSize As Integer = 4096
    Dim Db As SqliteConnection
    ReadOnly DbLock As New Object
    ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ' A response being built: the tokens, and where the status of the last DONE token is, so
    ' that Send can mark it final.
    Class Reply
        Public ReadOnly M As New MemoryStream
        Public ReadOnly W As New BinaryWriter(M)
        Public LastDone As Long = -1
    End Class

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <database file> [<T-SQL script>]")
            Environment.Exit(2)
        End If
        Dim isNew = Not File.Exists(args(1))
        Db = New SqliteConnection("Data Source=" & args(1) & ";Version=3")
        Db.Open()
        Using c = Db.CreateCommand()
            c.CommandText = "CREATE TABLE IF NOT EXISTS sqlserver_procedures (name TEXT PRIMARY KEY, params TEXT, body TEXT)"
            c.ExecuteNonQuery()
        End Using
        If args.Length > 2 AndAlso isNew Then
            For Each part In Regex.Split(File.ReadAllText(args(2)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    Execute(part, New Dictionary(Of String, Object), New Reply, False)
                Catch ex As Exception
                    Console.Error.WriteLine(args(2) & ": " & ex.Message & vbLf & "in:" & vbLf & part.Trim())
                    Db.Close()
                    File.Delete(args(1))
                    Environment.Exit(1)
                End Try
            Next
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ' One client connection: answers each request message until the client goes away.
    Sub Serve(client As TcpClient)
        Try
            Using s = client.GetStream()
                Do
                    Dim type As Byte
                    Dim data = ReadMessage(s, type)
                    If data Is Nothing Then Exit Do
                    Dim r As New Reply
                    Select Case type
                        Case &H12 : Prelogin(r)
                        Case &H10 : Login(data, r)
                        Case &H1 : RunBatch(Encoding.Unicode.GetString(data, BitConverter.ToInt32(data, 0), data.Length - BitConverter.ToInt32(data, 0)), r)
                        Case &H3 : RunRpc(data, r)
                        Case &H6 : Done(r, &HFD, &H20, 0, 0)
                        Case Else
                            WriteError(r, "The stand-in does not take TDS messages of type " & type & ".")
                            Done(r, &HFD, 2, 0, 0)
                    End Select
                    Send(s, r)
                Loop
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            client.Close()
        End Try
    End Sub

    Function ReadMessage(s As Stream, ByRef type As Byte) As Byte()
        Dim m As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not ReadFull(s, h) Then Return Nothing
            type = h(0)
            Dim b(h(2) * 256 + h(3) - 9) As Byte
            If Not ReadFull(s, b) Then Return Nothing
            m.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return m.ToArray()
        Loop
    End Function

    Function ReadFull(s As Stream, b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim k = s.Read(b, n, b.Length - n)
            If k <= 0 Then Return False
            n += k
        End While
        Return True
    End Function

    ' Sends a reply as tabular-result packets, its last DONE token marked final.
    Sub Send(s As Stream, r As Reply)
        Dim data = r.M.ToArray()
        If r.LastDone >= 0 Then data(CInt(r.LastDone)) = data(CInt(r.LastDone)) And CByte(&HFE)
        Dim pos = 0, id = 1, last = False
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            last = pos + n >= data.Length
            s.Write(New Byte() {4, If(last, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 51, id And 255, 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n
            id += 1
        Loop Until last
    End Sub

    ' Pre-login answer: server version 11.0, encryption not supported, no MARS.
    Sub Prelogin(r As Reply)
        r.W.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 255,
                              11, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    ' Any user and password are taken. Answers with the database asked for, the collation,
    ' LOGINACK (TDS 7.4), the packet size and DONE.
    Sub Login(data As Byte(), r As Reply)
        ' The database name is neither checked nor used. SQL Server fails the login when the
        ' requested database does not exist, but here any name is accepted and every client shares
        ' the one SQLite file.
        Dim db = Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, 68), BitConverter.ToUInt16(data, 70) * 2)
        EnvChange(r, 1, BVarchar(If(db = "", "master", db)), BVarchar("master"))
        EnvChange(r, 7, New Byte() {5, 9, 4, &HD0, 0, &H34}, New Byte() {0})
        Dim name = BVarchar("Microsoft SQL Server")
        r.W.Write(CByte(&HAD))
        r.W.Write(CShort(9 + name.Length))
        r.W.Write(New Byte() {1, &H74, 0, 0, 4})
        r.W.Write(name)
        r.W.Write(New Byte() {11, 0, 0, 0})
        EnvChange(r, 4, BVarchar(CStr(PacketSize)), BVarchar(CStr(PacketSize)))
        Done(r, &HFD, 0, 0, 0)
    End Sub

    Sub EnvChange(r As Reply, type As Byte, newValue As Byte(), oldValue As Byte())
        r.W.Write(CByte(&HE3))
        r.W.Write(CShort(1 + newValue.Length + oldValue.Length))
        r.W.Write(type)
        r.W.Write(newValue)
        r.W.Write(oldValue)
    End Sub

    Function BVarchar(s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Sub Done(r As Reply, token As Byte, status As Integer, curCmd As Integer, count As Long)
        r.W.Write(token)
        r.LastDone = r.M.Position
        r.W.Write(CShort(status Or 1))
        r.W.Write(CShort(curCmd))
        r.W.Write(count)
    End Sub

    Sub WriteError(r As Reply, message As String)
        message = Regex.Replace(message, "^SQLite error\r?\n", "")
        Dim msg = Encoding.Unicode.GetBytes(message), server = BVarchar("SqlServer")
        r.W.Write(CByte(&HAA))
        r.W.Write(CShort(4 + 1 + 1 + 2 + msg.Length + server.Length + 1 + 4))
        ' Every error goes out as number 50000, state 1, severity 16, whatever failed. SQL Server
        ' sends the error's own number, such as 208 for an unknown object, so code that tests
        ' SqlException.Number always sees 50000 here.
        r.W.Write(50000)
        r.W.Write(New Byte() {1, 16})
        r.W.Write(CShort(message.Length))
        r.W.Write(msg)
        r.W.Write(server)
        r.W.Write(CByte(0))
        r.W.Write(1)
    End Sub

    Sub RunBatch(sql As String, r As Reply)
        Try
            SyncLock DbLock
                Execute(sql, New Dictionary(Of String, Object), r, False)
            End SyncLock
            If r.LastDone < 0 Then Done(r, &HFD, 0, 0, 0)
        Catch ex As Exception
            WriteError(r, ex.Message)
            Done(r, &HFD, 2, 0, 0)
        End Try
    End Sub

    ' An RPC request: sp_executesql (statement, parameter list, parameters) or a stored procedure.
    Sub RunRpc(data As Byte(), r As Reply)
        Try
            Dim rd As New BinaryReader(New MemoryStream(data))
            rd.BaseStream.Position = rd.ReadInt32()
            Dim nameLength = rd.ReadUInt16()
            Dim proc = If(nameLength = &HFFFF, If(rd.ReadUInt16() = 10, "sp_executesql", "?"), Encoding.Unicode.GetString(rd.ReadBytes(nameLength * 2)))
            rd.ReadUInt16()
            Dim args As New List(Of KeyValuePair(Of String, Object))
            While rd.BaseStream.Position < data.Length
                Dim name = Encoding.Unicode.GetString(rd.ReadBytes(rd.ReadByte() * 2))
                rd.ReadByte()
                args.Add(New KeyValuePair(Of String, Object)(name, ReadValue(rd)))
            End While
            SyncLock DbLock
                If ProcName(proc) = "sp_executesql" Then
                    Dim prms As New Dictionary(Of String, Object)
                    For Each a In args.Skip(2)
                        prms(ParamName(a.Key)) = a.Value
                    Next
                    Execute(CStr(args(0).Value), prms, r, True)
                Else
                    RunProc(ProcName(proc), args, r)
                End If
            End SyncLock
            ProcDone(r)
        Catch ex As Exception
            WriteError(r, ex.Message)
            Done(r, &HFE, 2, 0, 0)
        End Try
    End Sub

    Function ParamName(name As String) As String
        Return If(name.StartsWith("@"), name, "@" & name).ToLowerInvariant()
    End Function

    ' "dbo.Name" or "[Name]" -> "name"
    Function ProcName(name As String) As String
        Return name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c).ToLowerInvariant()
    End Function

    ' One typed value of an RPC parameter, as SQLite stores it: Long, Double, String (datetimes
    ' as "yyyy-MM-dd HH:mm:ss.fff"), Byte() or DBNull.
    Function ReadValue(rd As BinaryReader) As Object
        Dim type = rd.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E ' INTN BITN FLTN DATETIMN MONEYN
                rd.ReadByte()
                Dim n = rd.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b = rd.ReadBytes(n)
                Select Case type
                    Case &H26 : Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : Return CLng(b(0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                    Case Else
                        Dim d = If(n = 4, New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                                   New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0)))
                        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
                End Select
            Case &H6A, &H6C ' DECIMALN NUMERICN
                rd.ReadBytes(2)
                Dim scale = rd.ReadByte(), n = rd.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim positive = rd.ReadByte() = 1, b = rd.ReadBytes(n - 1).Concat(New Byte(11) {}).ToArray()
                Return CDbl(New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), Not positive, scale))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR NCHAR VARCHAR CHAR VARBINARY BINARY
                Dim max = rd.ReadUInt16()
                If type <> &HA5 AndAlso type <> &HAD Then rd.ReadBytes(5)
                Dim b As Byte() = Nothing
                If max = &HFFFF Then
                    If rd.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
                    Dim m As New MemoryStream
                    Dim chunk = rd.ReadInt32()
                    While chunk > 0
                        m.Write(rd.ReadBytes(chunk), 0, chunk)
                        chunk = rd.ReadInt32()
                    End While
                    b = m.ToArray()
                Else
                    Dim n = rd.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    b = rd.ReadBytes(n)
                End If
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(b)
                If type = &HA7 OrElse type = &HAF Then Return Encoding.GetEncoding(1252).GetString(b)
                Return b
        End Select
        Throw New NotSupportedException("The stand-in does not take parameters of TDS type 0x" & Hex(type) & ".")
    End Function

    ' Runs the statements of a batch or a procedure body, in order; the first failing one throws.
    Sub Execute(sql As String, prms As Dictionary(Of String, Object), r As Reply, inProc As Boolean)
        For Each st In SplitStatements(Lex(sql))
            Dim start = r.M.Position
            Try
                RunStatement(st, prms, r, inProc)
            Catch
                r.M.SetLength(start)
                Throw
            End Try
        Next
    End Sub

    Sub RunStatement(st As List(Of String), prms As Dictionary(Of String, Object), r As Reply, inProc As Boolean)
        Dim words = st.Where(Function(t) t.Trim() <> "").Select(Function(t) t.ToUpperInvariant()).ToList()
        Dim doneToken As Byte = If(inProc, &HFF, &HFD)
        Select Case words(0)
            ' These are only acknowledged. SET options, SET @variable assignments, USE and PRINT
            ' do nothing here. SQL Server would change the session's options, a variable or the
            ' database, or send PRINT's text as an informational message.
            Case "SET", "USE", "PRINT"
                Done(r, doneToken, 0, 0, 0)
                Return
            Case "EXEC", "EXECUTE"
                ExecStatement(st, prms, r)
                Return
            Case "CREATE"
                If words(1) = "PROC" OrElse words(1) = "PROCEDURE" Then
                    CreateProc(st)
                    Done(r, doneToken, 0, 0, 0)
                    Return
                End If
        End Select
        Dim names As New List(Of String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = Rewrite(st, names)
            For Each n In names
                If Not prms.ContainsKey(n) Then Throw New Exception("Must declare the scalar variable """ & n & """.")
                cmd.Parameters.AddWithValue(n, prms(n))
            Next
            Using rd = cmd.ExecuteReader()
                If rd.FieldCount > 0 Then
                    Done(r, doneToken, &H10, &HC1, WriteRows(rd, r))
                Else
                    Dim dml = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, words(0))
                    If dml < 0 Then Done(r, doneToken, 0, 0, 0) Else Done(r, doneToken, &H10, &HC3 + dml, Math.Max(rd.RecordsAffected, 0))
                End If
            End Using
        End Using
    End Sub

    ' CREATE PROC[EDURE] name [(] [@p type [, ...]] [)] AS body: keeps the parameter names and body.
    Sub CreateProc(st As List(Of String))
        Dim i = NextSig(st, NextSig(st, -1)), depth = 0
        Dim name = ""
        i = NextSig(st, i)
        Do
            name &= st(i)
            i = NextSig(st, i)
        Loop While st(i) = "." OrElse name.EndsWith(".")
        Dim prms As New List(Of String)
        While depth > 0 OrElse Not st(i).Equals("AS", StringComparison.OrdinalIgnoreCase)
            If st(i) = "(" Then depth += 1
            If st(i) = ")" Then depth -= 1
            ' Only the parameters' names are kept. Types, default values and OUTPUT are dropped,
            ' so an OUTPUT parameter never hands a value back to the caller.
            If st(i).StartsWith("@") Then prms.Add(st(i).ToLowerInvariant())
            i = NextSig(st, i)
        End While
        Dim body = st.Skip(i + 1).ToList()
        Dim first = NextSig(body, -1), last = body.FindLastIndex(Function(t) t.Trim() <> "")
        If first >= 0 AndAlso body(first).ToUpperInvariant() = "BEGIN" AndAlso body(last).ToUpperInvariant() = "END" Then
            body = body.Skip(first + 1).Take(last - first - 1).ToList()
        End If
        Using cmd = Db.CreateCommand()
            ' With INSERT OR REPLACE, a second CREATE PROCEDURE with the same name silently
            ' replaces the first. SQL Server refuses this with an "already an object named" error.
            cmd.CommandText = "INSERT OR REPLACE INTO sqlserver_procedures VALUES (@n, @p, @b)"
            cmd.Parameters.AddWithValue("@n", ProcName(name))
            cmd.Parameters.AddWithValue("@p", String.Join(",", prms))
            cmd.Parameters.AddWithValue("@b", String.Concat(body))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' EXEC name [@p = ] value, ...: each value is an expression SQLite works out.
    Sub ExecStatement(st As List(Of String), prms As Dictionary(Of String, Object), r As Reply)
        Dim i = NextSig(st, NextSig(st, -1)), name = ""
        Do
            name &= st(i)
            i = NextSig(st, i)
        Loop While i >= 0 AndAlso (st(i) = "." OrElse name.EndsWith("."))
        Dim args As New List(Of KeyValuePair(Of String, Object))
        Dim depth = 0, arg As New List(Of String)
        For k = If(i < 0, st.Count, i) To st.Count
            If k = st.Count OrElse (depth = 0 AndAlso st(k) = ",") Then
                If arg.Any(Function(t) t.Trim() <> "") Then
                    Dim argName = ""
                    Dim eq = arg.IndexOf("=")
                    If eq >= 0 AndAlso arg(NextSig(arg, -1)).StartsWith("@") Then
                        argName = arg(NextSig(arg, -1))
                        arg = arg.Skip(eq + 1).ToList()
                    End If
                    Dim names As New List(Of String)
                    Using cmd = Db.CreateCommand()
                        cmd.CommandText = "SELECT " & Rewrite(arg, names)
                        For Each n In names
                            cmd.Parameters.AddWithValue(n, If(prms.ContainsKey(n), prms(n), DBNull.Value))
                        Next
                        args.Add(New KeyValuePair(Of String, Object)(argName, cmd.ExecuteScalar()))
                    End Using
                End If
                arg = New List(Of String)
            Else
                If st(k) = "(" Then depth += 1
                If st(k) = ")" Then depth -= 1
                arg.Add(st(k))
            End If
        Next
        RunProc(ProcName(name), args, r)
        ProcDone(r)
    End Sub

    ' RETURNSTATUS 0 and DONEPROC, the end of a procedure call.
    Sub ProcDone(r As Reply)
        r.W.Write(CByte(&H79))
        r.W.Write(0)
        ' The return status is always 0. SQL Server sends the value of the procedure's RETURN, so
        ' a caller that reads the return value sees 0 here.
        Done(r, &HFE, 0, 0, 0)
    End Sub

    ' Runs a stored procedure's body with its arguments (named, or unnamed in declared order).
    Sub RunProc(name As String, args As List(Of KeyValuePair(Of String, Object)), r As Reply)
        Dim decl As String = Nothing, body As String = Nothing
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "SELECT params, body FROM sqlserver_procedures WHERE name = @n"
            cmd.Parameters.AddWithValue("@n", name)
            Using rd = cmd.ExecuteReader()
                If Not rd.Read() Then Throw New Exception("Could not find stored procedure '" & name & "'.")
                decl = rd.GetString(0)
                body = rd.GetString(1)
            End Using
        End Using
        Dim declared = decl.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim prms As New Dictionary(Of String, Object)
        For k = 0 To args.Count - 1
            If args(k).Key <> "" Then
                ' A named argument that the procedure does not declare is stored here and never
                ' used. SQL Server rejects it as not a parameter of the procedure.
                prms(ParamName(args(k).Key)) = args(k).Value
            ElseIf k < declared.Length Then
                prms(declared(k)) = args(k).Value
            Else
                Throw New Exception("Procedure or function " & name & " has too many arguments specified.")
            End If
        Next
        For Each p In declared
            ' Defaults are not kept, so every declared parameter must be passed. SQL Server lets a
            ' parameter that has a default be left out.
            If Not prms.ContainsKey(p) Then Throw New Exception("Procedure or function '" & name & "' expects parameter '" & p & "', which was not supplied.")
        Next
        Execute(body, prms, r, True)
    End Sub

    ' COLMETADATA and ROW tokens of a result set; returns the number of rows.
    Function WriteRows(rd As SqliteDataReader, r As Reply) As Integer
        Dim n = rd.FieldCount
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim v(n - 1) As Object
            For i = 0 To n - 1
                Try
                    v(i) = rd.GetValue(i)
                Catch ex As Exception
                    v(i) = rd.GetString(i)
                End Try
            Next
            rows.Add(v)
        End While
        Dim kinds(n - 1) As String
        r.W.Write(CByte(&H81))
        r.W.Write(CShort(n))
        For i = 0 To n - 1
            Dim col = i
            kinds(i) = KindOf(rd.GetDataTypeName(i), rows.Select(Function(row) row(col)).Where(Function(x) Not IsDBNull(x)).ToList())
            r.W.Write(0)
            r.W.Write(CShort(1))
            Select Case kinds(i)
                Case "int" : r.W.Write(New Byte() {&H26, 4})
                Case "bigint" : r.W.Write(New Byte() {&H26, 8})
                Case "smallint" : r.W.Write(New Byte() {&H26, 2})
                Case "tinyint" : r.W.Write(New Byte() {&H26, 1})
                Case "bit" : r.W.Write(New Byte() {&H68, 1})
                Case "float" : r.W.Write(New Byte() {&H6D, 8})
                Case "real" : r.W.Write(New Byte() {&H6D, 4})
                Case "money" : r.W.Write(New Byte() {&H6E, 8})
                Case "datetime" : r.W.Write(New Byte() {&H6F, 8})
                Case Else : r.W.Write(New Byte() {&HE7, &HFF, &HFF, 9, 4, &HD0, 0, &H34}) ' nvarchar(max)
            End Select
            r.W.Write(BVarchar(rd.GetName(i)))
        Next
        For Each row In rows
            r.W.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(r.W, kinds(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' The SQL Server type of a result column: from the column's declared type, or for computed
    ' columns from the values (whole numbers -> int, or bigint when one is too large).
    Function KindOf(decl As String, values As List(Of Object)) As String
        Dim d = Regex.Replace(decl.ToLowerInvariant(), "\(.*|\[|\]", "").Trim()
        Select Case d
            Case "int", "integer" : Return "int"
            Case "bigint", "smallint", "tinyint", "bit", "datetime", "float", "real", "money" : Return d
            ' These columns come back as datetime. A date column's values arrive with a time of
            ' midnight, and datetime2 values are rounded to datetime's 1/300 s steps, whereas SQL
            ' Server keeps each type.
            Case "smalldatetime", "date", "datetime2" : Return "datetime"
            Case "double" : Return "float"
            ' These columns are sent as money, with four decimals. A decimal(10,6) value of
            ' 1.234567 becomes 12345.67 ten-thousandths, rounded to 12346, and arrives as 1.2346;
            ' SQL Server keeps the column's precision and scale.
            Case "smallmoney", "decimal", "numeric" : Return "money"
            Case ""
                If values.Count = 0 Then Return "nvarchar"
                If values.All(Function(x) TypeOf x Is Long) Then Return If(values.All(Function(x) CLng(x) >= Integer.MinValue AndAlso CLng(x) <= Integer.MaxValue), "int", "bigint")
                If values.All(Function(x) TypeOf x Is Long OrElse TypeOf x Is Double) Then Return "float"
        End Select
        Return "nvarchar"
    End Function

    Sub WriteValue(w As BinaryWriter, kind As String, v As Object)
        If kind = "nvarchar" Then
            If IsDBNull(v) Then
                w.Write(&HFFFFFFFFFFFFFFFFUL)
                Return
            End If
            ' Any other type, including varbinary and image, is sent as nvarchar(max). Its bytes
            ' are read as UTF-8, so the reader gets a String where SQL Server would give Byte().
            Dim b = Encoding.Unicode.GetBytes(If(TypeOf v Is Byte(), Encoding.UTF8.GetString(v), Convert.ToString(v, Inv)))
            w.Write(CULng(b.Length))
            If b.Length > 0 Then
                w.Write(b.Length)
                w.Write(b)
            End If
            w.Write(0)
            Return
        End If
        If IsDBNull(v) Then
            w.Write(CByte(0))
            Return
        End If
        Select Case kind
            Case "int" : w.Write(CByte(4)) : w.Write(Convert.ToInt32(v, Inv))
            Case "bigint" : w.Write(CByte(8)) : w.Write(Convert.ToInt64(v, Inv))
            Case "smallint" : w.Write(CByte(2)) : w.Write(Convert.ToInt16(v, Inv))
            Case "tinyint" : w.Write(CByte(1)) : w.Write(Convert.ToByte(v, Inv))
            Case "bit" : w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v, Inv), 1, 0)))
            Case "float" : w.Write(CByte(8)) : w.Write(Convert.ToDouble(v, Inv))
            Case "real" : w.Write(CByte(4)) : w.Write(Convert.ToSingle(v, Inv))
            Case "money"
                Dim m = CLng(Math.Round(Convert.ToDecimal(v, Inv) * 10000D))
                w.Write(CByte(8))
                w.Write(CInt(m >> 32))
                w.Write(CUInt(m And &HFFFFFFFFL))
            Case "datetime"
                Dim d As DateTime = If(TypeOf v Is DateTime, v, DateTime.Parse(CStr(v), Inv))
                w.Write(CByte(8))
                w.Write((d.Date - New DateTime(1900, 1, 1)).Days)
                w.Write(CInt(Math.Min(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3), 25919999)))
        End Select
    End Sub

    ' Splits T-SQL into tokens: whitespace (comments become a space), 'strings', [names], "names",
    ' words (letters, digits, _ @ # $) and single other characters. Concatenated, they give the text back.
    Function Lex(sql As String) As List(Of String)
        Dim toks As New List(Of String)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i), j = i + 1
            If Char.IsWhiteSpace(c) Then
                While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j))
                    j += 1
                End While
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim close = If(c = "["c, "]"c, c)
                Do
                    Dim e = sql.IndexOf(close, j)
                    j = If(e < 0, sql.Length, e + 1)
                    If j >= sql.Length OrElse sql(j) <> close Then Exit Do
                    j += 1
                Loop
            ElseIf (c = "-"c OrElse c = "/"c) AndAlso j < sql.Length AndAlso sql(j) = If(c = "-"c, "-"c, "*"c) Then
                j = If(c = "-"c, sql.IndexOf(vbLf, j), sql.IndexOf("*/", j + 1) + 2)
                If j < 2 Then j = sql.Length
                toks.Add(" ")
                i = j
                Continue While
            ElseIf Char.IsLetterOrDigit(c) OrElse "_@#$".Contains(c) Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                    j += 1
                End While
            End If
            toks.Add(sql.Substring(i, j - i))
            i = j
        End While
        Return toks
    End Function

    ' Index of the next token after i that is not whitespace, or -1.
    Function NextSig(toks As List(Of String), i As Integer) As Integer
        For k = i + 1 To toks.Count - 1
            If toks(k).Trim() <> "" Then Return k
        Next
        Return -1
    End Function

    ' Splits a batch into statements: at semicolons, and (T-SQL needs no separator) where a
    ' keyword that starts a statement comes outside parentheses. CREATE PROCEDURE takes the rest.
    Function SplitStatements(toks As List(Of String)) As List(Of List(Of String))
        Dim all As New List(Of List(Of String)), cur As New List(Of String)
        Dim depth = 0, first = "", prev = "", sawValues = False
        For i = 0 To toks.Count - 1
            Dim t = toks(i), u = t.ToUpperInvariant()
            If depth = 0 AndAlso first <> "" AndAlso (t = ";" OrElse StartsStatement(u, first, prev, sawValues)) Then
                all.Add(cur)
                cur = New List(Of String)
                first = ""
                sawValues = False
                If t = ";" Then Continue For
            End If
            If t.Trim() = "" Then
                cur.Add(t)
                Continue For
            End If
            If first = "" Then
                first = u
                If u = "CREATE" AndAlso NextSig(toks, i) > 0 AndAlso toks(NextSig(toks, i)).ToUpperInvariant().StartsWith("PROC") Then
                    cur.AddRange(toks.Skip(i))
                    Exit For
                End If
            End If
            If t = "(" Then depth += 1
            If t = ")" Then depth -= 1
            If u = "VALUES" Then sawValues = True
            prev = u
            cur.Add(t)
        Next
        If first <> "" Then all.Add(cur)
        Return all
    End Function

    Function StartsStatement(u As String, first As String, prev As String, sawValues As Boolean) As Boolean
        Select Case u
            Case "INSERT", "DELETE", "UPDATE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "TRUNCATE", "USE", "PRINT"
                Return prev <> "ON" OrElse first = "SET"
            Case "SELECT"
                Return (first <> "INSERT" OrElse sawValues) AndAlso Not {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(prev)
            Case "SET"
                Return first <> "UPDATE"
        End Select
        Return False
    End Function

    ' Rewrites one statement's T-SQL into SQLite's dialect and lists the @parameters it uses
    ' (lower-cased: T-SQL names are not case-sensitive).
    Function Rewrite(st As List(Of String), names As List(Of String)) As String
        Dim o As New List(Of String)
        Dim limits As New Dictionary(Of Integer, String)
        Dim depth = 0, identity = False, i = 0
        Dim createTable = Regex.IsMatch(String.Concat(st), "^\s*CREATE\s+TABLE", RegexOptions.IgnoreCase)
        While i < st.Count
            Dim t = st(i), u = t.ToUpperInvariant(), nx = NextSig(st, i)
            Dim nu = If(nx >= 0, st(nx).ToUpperInvariant(), "")
            If (u = "DBO" OrElse u = "[DBO]") AndAlso nu = "." Then
                i = nx + 1
            ElseIf u = "N" AndAlso i + 1 < st.Count AndAlso st(i + 1).StartsWith("'") Then
                i += 1
            ElseIf u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then
                i += 1
            ElseIf (u = "ON" OrElse u = "TEXTIMAGE_ON") AndAlso nu = "[PRIMARY]" Then
                i = nx + 1
            ElseIf u = "(" AndAlso nu = "MAX" AndAlso st(NextSig(st, nx)) = ")" Then
                i = NextSig(st, nx) + 1
            ElseIf u = "GETDATE" AndAlso nu = "(" Then
                ' SQLite's datetime() gives local time as text to the whole second, so GETDATE()
                ' here has no milliseconds. SQL Server's datetime steps by about 3 ms.
                o.Add("(datetime('now','localtime'))")
                i = NextSig(st, nx) + 1
            ElseIf u = "TOP" AndAlso o.Count > 0 AndAlso o(LastSig(o)).ToUpperInvariant() = "SELECT" Then
                Dim k = If(nu = "(", NextSig(st, nx), nx)
                limits(depth) = st(k)
                i = If(nu = "(", NextSig(st, k), k) + 1
            ElseIf u = "IDENTITY" AndAlso nu = "(" Then
                o(LastSig(o)) = "INTEGER PRIMARY KEY AUTOINCREMENT"
                identity = True
                i = Matching(st, nx) + 1
            ElseIf createTable AndAlso {"CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT"}.Contains(u.Trim("["c, "]"c)) AndAlso
                   {"(", ","}.Contains(o(LastSig(o, LastSig(o)))) Then
                ' Text columns compare without regard to case, as under SQL Server's usual collations.
                Dim e = If(nu = "(", Matching(st, nx), i)
                ' NOCASE folds only ASCII letters, so "É" and "é" still differ here. SQL Server's
                ' case-insensitive collations treat them as equal.
                o.Add(If(nu = "(" AndAlso st(NextSig(st, nx)).ToUpperInvariant() = "MAX", t, String.Concat(st.Skip(i).Take(e - i + 1))) & " COLLATE NOCASE")
                i = e + 1
            ElseIf u = "PRIMARY" AndAlso identity Then
                ' The IDENTITY column is the key: drop any other PRIMARY KEY [(...)] and its CONSTRAINT name.
                Dim k = NextSig(st, nx)
                If k >= 0 AndAlso st(k).ToUpperInvariant().EndsWith("CLUSTERED") Then k = NextSig(st, k)
                Dim tableLevel = k >= 0 AndAlso st(k) = "("
                i = If(tableLevel, Matching(st, k), nx) + 1
                If o.Count > 1 AndAlso o(LastSig(o, LastSig(o))).ToUpperInvariant() = "CONSTRAINT" Then o.RemoveRange(LastSig(o, LastSig(o)), o.Count - LastSig(o, LastSig(o)))
                If tableLevel AndAlso o(LastSig(o)) = "," Then o.RemoveRange(LastSig(o), o.Count - LastSig(o))
            Else
                If u = "ISNULL" AndAlso nu = "(" Then t = "ifnull"
                ' last_insert_rowid() belongs to the one connection all clients share and keeps an
                ' earlier statement's insert. SCOPE_IDENTITY() is per session and scope, gives
                ' NULL when the scope inserted nothing, and is numeric(38,0), read as Decimal;
                ' here it comes back as int or bigint.
                If u = "SCOPE_IDENTITY" AndAlso nu = "(" Then t = "last_insert_rowid"
                If u = "DELETE" AndAlso nu <> "FROM" AndAlso NextSig(o, -1) < 0 Then t &= " FROM"
                If t.StartsWith("@") AndAlso Not t.StartsWith("@@") Then
                    t = t.ToLowerInvariant()
                    If Not names.Contains(t) Then names.Add(t)
                End If
                If t = "(" Then depth += 1
                If t = ")" Then
                    If limits.ContainsKey(depth) Then o.Add(" LIMIT " & limits(depth))
                    limits.Remove(depth)
                    depth -= 1
                End If
                ' All other tokens pass through unchanged. A + between two strings therefore adds
                ' them as numbers in SQLite ('a' + 'b' gives 0), whereas SQL Server joins them.
                o.Add(t)
                i += 1
            End If
        End While
        If limits.ContainsKey(0) Then o.Add(" LIMIT " & limits(0))
        Return String.Concat(o)
    End Function

    ' Index of the last token before position before (default: the end) that is not whitespace.
    Function LastSig(toks As List(Of String), Optional before As Integer = -1) As Integer
        For k = If(before < 0, toks.Count, before) - 1 To 0 Step -1
            If toks(k).Trim() <> "" Then Return k
        Next
        Return 0
    End Function

    ' Index of the ")" closing the "(" at i.
    Function Matching(toks As List(Of String), i As Integer) As Integer
        Dim depth = 0
        For k = i To toks.Count - 1
            If toks(k) = "(" Then depth += 1
            If toks(k) = ")" Then depth -= 1
            If depth = 0 Then Return k
        Next
        Return toks.Count - 1
    End Function
End Module
