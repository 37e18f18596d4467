' One client connection of the SqlServer stub: TDS messages in, token streams out, SQL run on SQLite.

Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

Friend NotInheritable Class Session
    Private Const CmdSelect = &HC1, CmdInsert = &HC3, CmdDelete = &HC4, CmdUpdate = &HC5
    Private Const DbName = "(\[(?:[^\]]|\]\])+\]|""(?:[^""]|"""")+""|[^\s;\[\]""]+)"
    Private Shared ReadOnly UseRx As New Regex("^USE\s+" & DbName & "(?=\s|;|$)\s*;?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly BackupRx As New Regex("^(BACKUP|RESTORE)\s+DATABASE\s+" & DbName & "\s+(?:TO|FROM)\s+DISK\s*=\s*(?:N?'((?:[^']|'')*)'|(@\w+))[^;]*;?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly NPrefixRx As New Regex("'(?:[^']|'')*'|""[^""]*""|\[[^\]]*\]|`[^`]*`|--[^\n]*|/\*[\s\S]*?(?:\*/|$)|(?<![\w@$#])[Nn](?=')")
    Private Shared ReadOnly FirstWordRx As New Regex("^\s*(?:(?:--[^\n]*(?:\n|$)|/\*[\s\S]*?\*/)\s*)*(\w+)")
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared lastSpid As Integer = 50, lastTransaction As Long

    Private ReadOnly tcp As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly spid As Integer = Interlocked.Increment(lastSpid)
    Private packetSize As Integer = 4096, packetId As Integer = 1
    Private loginDb, curDb As String
    Private db As SqliteConnection
    Private transaction As Byte() ' descriptor of a transaction begun by a TM request

    Sub New(client As TcpClient)
        tcp = client
        net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim data = ReadMessage(type, status)
                If db Is Nothing AndAlso type <> 18 AndAlso type <> 16 Then Exit Do ' only PRELOGIN, LOGIN7 first
                If db IsNot Nothing AndAlso (status And &H18) <> 0 Then ResetSession() ' RESETCONNECTION(SKIPTRAN)
                Select Case type
                    Case 18 : Send(PreloginAnswer())
                    Case 16 : If Not Login(data) Then Exit Do
                    Case 1 : Batch(data)
                    Case 3 : Rpc(data)
                    Case 14 : TransactionRequest(data)
                    Case 6 ' attention (what was running got interrupted, see UseDb)
                        Dim w As New TdsWriter()
                        w.Done(TokDone, DoneAttention, 0, 0) : Send(w)
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As IOException ' includes the client hanging up
        Catch ex As Exception
            Console.Error.WriteLine($"session {spid}: {ex}")
        Finally
            db?.Dispose()
            tcp.Close()
        End Try
    End Sub

    ' ---- packets ----

    ' Reads packets up to end-of-message and returns their joined payloads.
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim all As New MemoryStream()
        Dim hdr(7) As Byte
        Do
            net.ReadExactly(hdr, 0, 8)
            If all.Length = 0 Then type = hdr(0) : status = hdr(1)
            Dim body(((CInt(hdr(2)) << 8) Or hdr(3)) - 9) As Byte
            net.ReadExactly(body, 0, body.Length)
            all.Write(body, 0, body.Length)
        Loop Until (hdr(1) And 1) <> 0
        Return all.ToArray()
    End Function

    ' Sends a response as type 4 (tabular result) packets of the negotiated size.
    Private Sub Send(w As TdsWriter)
        Dim payload = w.ToArray(), pos = 0
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = 4 : pkt(1) = CByte(If(last, 1, 0)) : pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte(spid >> 8) : pkt(5) = CByte(spid And &HFF) : pkt(6) = CByte(packetId)
            packetId = (packetId + 1) And &HFF
            Buffer.BlockCopy(payload, pos, pkt, 8, n)
            net.Write(pkt, 0, pkt.Length)
            pos += n
            If last Then Exit Do
        Loop
    End Sub

    ' A reader over a request past its ALL_HEADERS block.
    Private Shared Function Body(data As Byte()) As BinaryReader
        Dim total = If(data.Length >= 4, BitConverter.ToInt32(data, 0), 0)
        If total < 4 OrElse total > data.Length Then total = 0
        Return New BinaryReader(New MemoryStream(data, total, data.Length - total))
    End Function

    Private Shared Function Chars(r As BinaryReader, count As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(count * 2))
    End Function

    ' ---- handshake ----

    Private Shared Function PreloginAnswer() As TdsWriter
        ' VERSION 16.0.4000, ENCRYPTION = NOT_SUP (2), INSTOPT = 0, THREADID (empty), MARS = off
        Dim options As Byte()() = {New Byte() {16, 0, &HF, &HA0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim w As New TdsWriter()
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.B(i) : w.B(offset >> 8) : w.B(offset) : w.B(0) : w.B(options(i).Length)
            offset += options(i).Length
        Next
        w.B(&HFF)
        For Each o In options : w.Bytes(o) : Next
        Return w
    End Function

    Private Function Login(data As Byte()) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, at), BitConverter.ToUInt16(data, at + 2) * 2)
        Dim user = field(40)
        Dim pw = New Byte(BitConverter.ToUInt16(data, 46) * 2 - 1) {}
        For i = 0 To pw.Length - 1 ' the client swapped the nibbles of each byte, then XORed it with 0xA5
            Dim x = data(BitConverter.ToUInt16(data, 44) + i) Xor &HA5
            pw(i) = CByte(((x << 4) Or (x >> 4)) And &HFF)
        Next
        Dim database = If(field(68) = "", "master", field(68))
        Dim w As New TdsWriter()
        Dim ok = String.Equals(user, LoginUser, StringComparison.OrdinalIgnoreCase) AndAlso Encoding.Unicode.GetString(pw) = LoginPassword
        If ok Then
            Try
                UseDb(Connect(DbPath(database)))
            Catch ex As Exception
                w.Message(TokError, 4060, 1, 11, $"Cannot open database ""{database}"" requested by the login. The login failed. ({ex.Message})")
                ok = False
            End Try
        End If
        If Not ok Then
            w.Message(TokError, 18456, 1, 14, $"Login failed for user '{user}'.")
            w.Done(TokDone, DoneError, 0, 0)
            Send(w)
            Return False
        End If
        curDb = database : loginDb = database
        w.EnvChange(1, database, "master")
        w.Message(TokInfo, 5701, 2, 0, $"Changed database context to '{database}'.")
        w.EnvChangeBin(7, Collation, {})
        w.EnvChange(2, "us_english", "")
        w.Message(TokInfo, 5703, 1, 0, "Changed language setting to us_english.")
        w.B(&HAD) ' LOGINACK: SQL interface, TDS 7.4, program name and version
        Dim p = w.BeginLength()
        w.B(1) : w.Bytes({&H74, 0, 0, 4}) : w.BVarChar("Microsoft SQL Server") : w.Bytes({16, 0, &HF, &HA0})
        w.EndLength(p)
        Dim size = BitConverter.ToInt32(data, 8)
        size = If(size <= 0, 4096, Math.Clamp(size, 512, 32767))
        w.EnvChange(4, size.ToString(Inv), packetSize.ToString(Inv))
        w.Done(TokDone, 0, 0, 0)
        Send(w)
        packetSize = size
        Return True
    End Function

    ' A pooled connection reused: roll back, go back to the login database.
    Private Sub ResetSession()
        ' Only the open transaction and the current database are reset here; SQL Server's
        ' connection reset also clears other session state, such as SET options and temporary
        ' tables.
        If raw.sqlite3_get_autocommit(db.Handle) = 0 Then Exec("ROLLBACK")
        transaction = Nothing
        If Not String.Equals(curDb, loginDb, StringComparison.OrdinalIgnoreCase) Then
            UseDb(Connect(DbPath(loginDb)))
            curDb = loginDb
        End If
    End Sub

    ' ---- databases ----

    Private Shared Function DbPath(name As String) As String
        If name = "" OrElse name = "." OrElse name = ".." OrElse name.IndexOfAny({"/"c, "\"c, ChrW(0)}) >= 0 Then
            Throw New TdsError((911, $"Database '{name}' does not exist. Make sure that the name is entered correctly."))
        End If
        For Each f In Directory.GetFiles(DataFolder, "*.db") ' names are case-insensitive, as on SQL Server
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        ' A name with no matching file gives a new path that Connect opens in ReadWriteCreate
        ' mode, so logging in to or USE of an unknown database silently creates an empty one here,
        ' whereas SQL Server fails with a "does not exist" or "cannot open database" error.
        Return Path.Combine(DataFolder, name & ".db")
    End Function

    Private Shared Function Connect(file As String, Optional readOnlyMode As Boolean = False) As SqliteConnection
        Dim c As New SqliteConnection(New SqliteConnectionStringBuilder With {
            .DataSource = file, .Pooling = False, .DefaultTimeout = 30,
            .Mode = If(readOnlyMode, SqliteOpenMode.ReadOnly, SqliteOpenMode.ReadWriteCreate)}.ToString())
        c.Open()
        raw.sqlite3_busy_timeout(c.Handle, 30000)
        Return c
    End Function

    ' Makes c the session's database. A running statement is interrupted as soon as the
    ' client sends something (that can only be an attention) or hangs up.
    Private Sub UseDb(c As SqliteConnection)
        db?.Dispose()
        db = c
        raw.sqlite3_progress_handler(db.Handle, 10000, Function(o) If(tcp.Client.Poll(0, SelectMode.SelectRead), 1, 0), Nothing)
    End Sub

    Private Sub Exec(sql As String)
        Using cmd = db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Unquote(name As String) As String
        If name.StartsWith("[") Then Return name.Substring(1, name.Length - 2).Replace("]]", "]")
        If name.StartsWith("""") Then Return name.Substring(1, name.Length - 2).Replace("""""", """")
        Return name
    End Function

    Private Sub ChangeDatabase(name As String, w As TdsWriter)
        Dim file = DbPath(name)
        Dim old = curDb
        UseDb(Connect(file))
        curDb = Path.GetFileNameWithoutExtension(file)
        w.EnvChange(1, curDb, old)
        w.Message(TokInfo, 5701, 1, 0, $"Changed database context to '{curDb}'.")
    End Sub

    ' BACKUP copies the database into the file, RESTORE copies the file over the database,
    ' both with SQLite's online backup, so other connections stay consistent.
    Private Sub BackupRestore(isBackup As Boolean, name As String, disk As String, w As TdsWriter)
        Dim verb = If(isBackup, "BACKUP", "RESTORE")
        Dim fail = Function(number As Integer, text As String) New TdsError((number, text), (3013, $"{verb} DATABASE is terminating abnormally."))
        Dim bak = disk.Replace("''", "'").Replace("\"c, "/"c)
        Dim file = DbPath(name)
        Dim src As SqliteConnection = Nothing, dst As SqliteConnection = Nothing
        If isBackup Then
            If Not IO.File.Exists(file) Then Throw fail(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.")
            If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(bak))) Then
                Throw fail(3201, $"Cannot open backup device '{bak}'. Operating system error 3(The system cannot find the path specified.).")
            End If
            ' An existing backup file is replaced by the new backup, whereas SQL Server by default
            ' appends another backup set to existing media unless WITH INIT or FORMAT is given.
            IO.File.Delete(bak)
        Else
            If Not IO.File.Exists(bak) Then
                Throw fail(3201, $"Cannot open backup device '{bak}'. Operating system error 2(The system cannot find the file specified.).")
            End If
            If file = DbPath(curDb) Then
                Throw fail(3102, $"RESTORE cannot process database '{name}' because it is in use by this session. It is recommended that the master database be used when performing this operation.")
            End If
        End If
        Try
            src = Connect(If(isBackup, file, bak), Not isBackup)
            dst = Connect(If(isBackup, bak, file))
            src.BackupDatabase(dst)
            Using cmd = dst.CreateCommand()
                cmd.CommandText = "PRAGMA page_count"
                w.Message(TokInfo, 3014, 1, 0, $"{verb} DATABASE successfully processed {cmd.ExecuteScalar()} pages.")
            End Using
        Catch ex As SqliteException When Not isBackup
            Throw fail(3241, $"The media family on device '{bak}' is incorrectly formed. SQL Server cannot process this media family. ({ex.Message})")
        Finally
            src?.Dispose() : dst?.Dispose()
        End Try
    End Sub

    ' ---- requests ----

    Private Sub Batch(data As Byte())
        Dim w As New TdsWriter()
        RunSql(Chars(Body(data), data.Length \ 2), Nothing, w, TokDone)
        If Not w.HasDone() Then w.Done(TokDone, 0, 0, 0)
        w.Final()
        Send(w)
    End Sub

    Private Sub Rpc(data As Byte())
        Dim r = Body(data)
        Dim w As New TdsWriter()
        Try
            While r.BaseStream.Position < r.BaseStream.Length
                Dim nameLen = r.ReadUInt16()
                Dim proc = If(nameLen = &HFFFF, If(r.ReadUInt16() = 10, "sp_executesql", "(procedure id)"), Chars(r, nameLen))
                r.ReadUInt16() ' option flags
                Dim args As New List(Of (Name As String, Value As Object))
                While r.BaseStream.Position < r.BaseStream.Length
                    Dim nameOrEnd = r.ReadByte()
                    If nameOrEnd = &H80 OrElse nameOrEnd = &HFF Then Exit While ' another RPC follows
                    Dim pname = Chars(r, nameOrEnd)
                    r.ReadByte() ' status flags (output, default)
                    args.Add((pname, ParamValue(r)))
                End While
                Dim ok As Boolean
                ' Only sp_executesql is carried out; every other procedure name ends in error 2812
                ' here, whereas SQL Server runs system and user stored procedures by name.
                If proc.Split("."c).Last().Trim("["c, "]"c).Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) AndAlso
                        args.Count > 0 AndAlso TypeOf args(0).Value Is String Then
                    ' @stmt, @params (declarations, not needed), then the named parameters
                    Dim prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For Each a In args.Skip(2)
                        prms(a.Name.TrimStart("@"c)) = a.Value
                    Next
                    ok = RunSql(CStr(args(0).Value), prms, w, TokDoneInProc)
                    w.B(&H79) : w.I32(If(ok, 0, -6)) ' RETURNSTATUS
                Else
                    w.Message(TokError, 2812, 62, 16, $"Could not find stored procedure '{proc}'.")
                End If
                w.Done(TokDoneProc, DoneMore Or If(ok, 0, DoneError), 0, 0)
            End While
        Catch ex As Exception When TypeOf ex IsNot IOException
            w.Message(TokError, 50000, 1, 16, ex.Message)
            w.Done(TokDoneProc, DoneError, 0, 0)
        End Try
        If Not w.HasDone() Then w.Done(TokDoneProc, 0, 0, 0)
        w.Final()
        Send(w)
    End Sub

    ' SqlConnection.BeginTransaction and SqlTransaction: BEGIN, COMMIT, ROLLBACK, SAVEPOINT.
    Private Sub TransactionRequest(data As Byte())
        Dim r = Body(data)
        Dim w As New TdsWriter()
        Try
            Dim kind = r.ReadUInt16()
            ' The isolation level and transaction name that come with TM_BEGIN_XACT are not read
            ' here; SQL Server applies them to the new transaction.
            If kind = 5 Then BeginTransaction(w) ' TM_BEGIN_XACT
            If kind = 9 Then Exec($"SAVEPOINT ""{Chars(r, r.ReadByte()).Replace("""", """""")}""") ' TM_SAVE_XACT
            If kind = 7 OrElse kind = 8 Then ' TM_COMMIT_XACT, TM_ROLLBACK_XACT: name, flags
                Dim name = Chars(r, r.ReadByte())
                Dim flags = If(r.BaseStream.Position < r.BaseStream.Length, r.ReadByte(), 0)
                If kind = 8 AndAlso name <> "" Then
                    Exec($"ROLLBACK TO ""{name.Replace("""", """""")}""")
                Else
                    If raw.sqlite3_get_autocommit(db.Handle) = 0 Then Exec(If(kind = 7, "COMMIT", "ROLLBACK"))
                    w.EnvChangeBin(If(kind = 7, 9, 10), {}, If(transaction, New Byte(7) {}))
                    transaction = Nothing
                    If (flags And 1) <> 0 Then BeginTransaction(w)
                End If
            End If
            w.Done(TokDone, 0, 0, 0)
        Catch ex As Exception When TypeOf ex IsNot IOException
            w.Message(TokError, 50000, 1, 16, ex.Message)
            w.Done(TokDone, DoneError, 0, 0)
        End Try
        Send(w)
    End Sub

    Private Sub BeginTransaction(w As TdsWriter)
        Exec("BEGIN")
        transaction = BitConverter.GetBytes(Interlocked.Increment(lastTransaction))
        w.EnvChangeBin(8, transaction, {})
    End Sub

    ' ---- SQL ----

    ' Runs a batch: USE, BACKUP and RESTORE here, the rest statement by statement on SQLite.
    ' Writes result sets and DONE tokens (with "more" set); returns False after an error.
    Private Function RunSql(sql As String, prms As Dictionary(Of String, Object), w As TdsWriter, doneToken As Integer) As Boolean
        Try
            Dim rest = StripNPrefixes(sql)
            Do
                rest = rest.TrimStart()
                If rest.StartsWith(";") Then rest = rest.Substring(1) : Continue Do
                If rest = "" Then Exit Do
                Dim m = UseRx.Match(rest)
                If m.Success Then
                    ChangeDatabase(Unquote(m.Groups(1).Value), w)
                    w.Done(doneToken, DoneMore, 0, 0)
                    rest = rest.Substring(m.Length) : Continue Do
                End If
                m = BackupRx.Match(rest)
                If m.Success Then
                    ' The database and the file may be given as parameters (@name), as T-SQL allows.
                    Dim name = Unquote(m.Groups(2).Value), disk = m.Groups(3).Value
                    If name.StartsWith("@") Then name = CStr(Param(prms, name))
                    If m.Groups(4).Success Then disk = CStr(Param(prms, m.Groups(4).Value)).Replace("'", "''")
                    BackupRestore(m.Groups(1).Value.ToUpperInvariant() = "BACKUP", name, disk, w)
                    w.Done(doneToken, DoneMore, 0, 0)
                    rest = rest.Substring(m.Length) : Continue Do
                End If
                ' SQLite tells where the first statement ends and which parameters it uses.
                Dim stmt As sqlite3_stmt = Nothing, tail As String = Nothing
                ' Apart from USE, BACKUP, RESTORE and dropped N prefixes, the text goes to SQLite
                ' unchanged, so T-SQL that SQLite does not understand fails here with error 50000
                ' instead of running as it would on SQL Server.
                If raw.sqlite3_prepare_v2(db.Handle, rest, stmt, tail) <> raw.SQLITE_OK Then
                    Throw New TdsError((50000, "SQLite error: " & raw.sqlite3_errmsg(db.Handle).utf8_to_string()))
                End If
                If stmt Is Nothing OrElse stmt.IsInvalid Then Exit Do ' only comments were left
                Dim names = Enumerable.Range(1, raw.sqlite3_bind_parameter_count(stmt)).Select(Function(i) raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string()).ToList()
                Dim writes = raw.sqlite3_stmt_readonly(stmt) = 0
                stmt.Dispose()
                tail = If(tail, "")
                RunStatement(rest.Substring(0, rest.Length - tail.Length), names, writes, prms, w, doneToken)
                rest = tail
            Loop
            Return True
        Catch ex As Exception When TypeOf ex IsNot IOException
            Dim errors = If(TryCast(ex, TdsError)?.Errors, {(50000, ex.Message)})
            For Each e In errors
                w.Message(TokError, e.Item1, 1, 16, e.Item2)
            Next
            w.Done(doneToken, DoneMore Or DoneError, 0, 0)
            Return False
        End Try
    End Function

    Private Shared Function Param(prms As Dictionary(Of String, Object), name As String) As Object
        Dim v As Object = Nothing
        If prms Is Nothing OrElse Not prms.TryGetValue(name.Substring(1), v) Then
            Throw New TdsError((137, $"Must declare the scalar variable ""{name}""."))
        End If
        Return v
    End Function

    Private Sub RunStatement(text As String, names As List(Of String), writes As Boolean, prms As Dictionary(Of String, Object), w As TdsWriter, doneToken As Integer)
        Using cmd = db.CreateCommand()
            cmd.CommandText = text
            For Each n In names.Where(Function(x) x IsNot Nothing)
                cmd.Parameters.AddWithValue(n, If(Param(prms, n), DBNull.Value))
            Next
            Using r = cmd.ExecuteReader()
                If r.FieldCount > 0 Then
                    Dim rows As New List(Of String())
                    While r.Read()
                        rows.Add(Enumerable.Range(0, r.FieldCount).Select(Function(i) AsText(r.GetValue(i))).ToArray())
                    End While
                    WriteResultSet(r, rows, w)
                    w.Done(doneToken, DoneMore Or DoneCount, CmdSelect, rows.Count)
                    Return
                End If
                Dim cmdCode = 0
                Select Case FirstWordRx.Match(text).Groups(1).Value.ToUpperInvariant()
                    Case "INSERT", "REPLACE" : cmdCode = CmdInsert
                    Case "UPDATE" : cmdCode = CmdUpdate
                    Case "DELETE" : cmdCode = CmdDelete
                    Case "WITH" : cmdCode = If(writes, CmdUpdate, 0)
                End Select
                ' Like SQL Server, only INSERT/UPDATE/DELETE report a row count (DDL does not).
                w.Done(doneToken, DoneMore Or If(cmdCode = 0, 0, DoneCount), cmdCode, If(cmdCode = 0, 0, Math.Max(0, r.RecordsAffected)))
            End Using
        End Using
    End Sub

    Private Shared Function AsText(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(DirectCast(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    ' COLMETADATA (every column a nullable NVARCHAR(4000), or NVARCHAR(MAX) when one of its
    ' values is longer) and a ROW token per row.
    Private Shared Sub WriteResultSet(r As SqliteDataReader, rows As List(Of String()), w As TdsWriter)
        ' No column's real type is reported, whereas SQL Server describes each column with its own
        ' type. Clients therefore get numbers, dates and blobs as text, with blobs written as "0x"
        ' and hex digits.
        Dim n = r.FieldCount
        Dim isMax = Enumerable.Range(0, n).Select(Function(i) rows.Any(Function(row) If(row(i)?.Length, 0) > 4000)).ToArray()
        w.B(&H81) : w.U16(n)
        For i = 0 To n - 1
            w.I32(0) : w.U16(1) ' user type; flags: nullable
            w.B(&HE7) : w.U16(If(isMax(i), &HFFFF, 8000)) : w.Bytes(Collation)
            w.BVarChar(r.GetName(i))
        Next
        For Each row In rows
            w.B(&HD1)
            For i = 0 To n - 1
                Dim bytes = If(row(i) Is Nothing, Nothing, Encoding.Unicode.GetBytes(row(i)))
                If Not isMax(i) Then
                    If bytes Is Nothing Then w.U16(&HFFFF) Else w.U16(bytes.Length) : w.Bytes(bytes)
                ElseIf bytes Is Nothing Then
                    w.I64(-1) ' PLP NULL
                Else
                    w.I64(bytes.Length) ' PLP: total length, one chunk, terminator
                    If bytes.Length > 0 Then w.I32(bytes.Length) : w.Bytes(bytes)
                    w.I32(0)
                End If
            Next
        Next
    End Sub

    ' Drops the N of N'...' literals outside quotes and comments (SQLite has no N'').
    Friend Shared Function StripNPrefixes(sql As String) As String
        Return NPrefixRx.Replace(sql, Function(m) If(m.Length = 1, "", m.Value))
    End Function

    ' ---- RPC parameter values ----

    ' Reads TYPE_INFO and value of one RPC parameter as a value SQLite can bind.
    Private Shared Function ParamValue(r As BinaryReader) As Object
        Dim t = r.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN, BITN, FLTN, MONEYN, DATETIMEN, GUID
                r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                If t = &H24 Then Return New Guid(r.ReadBytes(16)).ToString().ToUpperInvariant()
                If t = &H68 Then Return r.ReadByte() <> 0
                If t = &H6D Then Return If(n = 4, r.ReadSingle(), r.ReadDouble())
                If t = &H26 Then Return If(n = 1, r.ReadByte(), If(n = 2, r.ReadInt16(), If(n = 4, r.ReadInt32(), r.ReadInt64())))
                If t = &H6E Then Return If(n = 4, r.ReadInt32(), (CLng(r.ReadInt32()) << 32) Or r.ReadUInt32()) / 10000D
                Dim day0 As New DateTime(1900, 1, 1) ' SMALLDATETIME: days, minutes; DATETIME: days, 1/300 s
                If n = 4 Then Return day0.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                Return day0.AddDays(r.ReadInt32()).AddTicks(CLng(Math.Round(r.ReadUInt32() * 10 / 3.0)) * TimeSpan.TicksPerMillisecond)
            Case &H6A, &H6C ' DECIMALN, NUMERICN: length, precision, scale; sign and magnitude
                r.ReadBytes(2)
                Dim scale = r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim sign = If(r.ReadByte() = 1, "", "-")
                Dim digits = New BigInteger(r.ReadBytes(n - 1).Append(CByte(0)).ToArray()).ToString(Inv).PadLeft(scale + 1, "0"c)
                Dim s = sign & digits.Insert(digits.Length - scale, ".").TrimEnd("."c)
                Dim d As Decimal
                Return If(Decimal.TryParse(s, NumberStyles.Number, Inv, d), CObj(d), s)
            Case &H28, &H29, &H2A, &H2B ' DATEN, TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = If(t = &H28, 0, CInt(r.ReadByte()))
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b = r.ReadBytes(n)
                Dim timeLen = If(t = &H28, 0, If(scale <= 2, 3, If(scale <= 4, 4, 5)))
                Dim ticks As Long = 0
                For i = timeLen - 1 To 0 Step -1
                    ticks = (ticks << 8) Or b(i)
                Next
                ticks *= CLng(Math.Pow(10, 7 - scale))
                If t = &H29 Then Return New TimeSpan(ticks)
                Dim value = DateTime.MinValue.AddDays(b(timeLen) Or (CInt(b(timeLen + 1)) << 8) Or (CInt(b(timeLen + 2)) << 16)).AddTicks(ticks)
                If t = &H28 Then Return DateOnly.FromDateTime(value)
                If t = &H2A Then Return value
                Dim offset = TimeSpan.FromMinutes(BitConverter.ToInt16(b, timeLen + 3)) ' the value is in UTC
                Return New DateTimeOffset(value + offset, offset)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maxLen = r.ReadUInt16()
                If t <> &HA5 AndAlso t <> &HAD Then r.ReadBytes(5) ' collation
                If maxLen = &HFFFF Then Return Decode(t, ReadPlp(r)) ' (MAX) types
                Dim n = r.ReadUInt16()
                Return Decode(t, If(n = &HFFFF, Nothing, r.ReadBytes(n)))
            Case &H63, &H23, &H22 ' NTEXT, TEXT, IMAGE
                r.ReadInt32()
                If t <> &H22 Then r.ReadBytes(5)
                Dim n = r.ReadInt32()
                Return Decode(t, If(n < 0, Nothing, r.ReadBytes(n)))
            Case Else
                ' Other types, such as XML, sql_variant or table-valued parameters, are refused
                ' here, whereas SQL Server accepts them.
                Throw New NotSupportedException($"The SQL Server stub cannot read RPC parameters of TDS type 0x{t:X2}.")
        End Select
    End Function

    Private Shared Function Decode(t As Byte, b As Byte()) As Object
        If b Is Nothing Then Return DBNull.Value
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(b)
        If t = &HA7 OrElse t = &HAF OrElse t = &H23 Then Return Encoding.GetEncoding(1252).GetString(b)
        Return b
    End Function

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = ULong.MaxValue Then Return Nothing ' PLP NULL
        Dim ms As New MemoryStream()
        Do
            Dim n = r.ReadInt32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
    End Function
End Class
