' Stand-in for Microsoft SQL Server, for LanlaTo's tests and local runs.
'
' It listens on 127.0.0.1:PORT, speaks the part of the TDS protocol (7.4) that the managed
' System.Data.SqlClient sends, and hands the SQL to SQLite (Microsoft.Data.Sqlite): one file
' per database, DATAFOLDER\<Initial Catalog>.db, made on first use.
'   Start:  dotnet SqlServer.dll PORT DATAFOLDER
'
' What it does: PRELOGIN (answers ENCRYPT_NOT_SUP, so no TLS), LOGIN7 (any user and password),
' SQL batches, RPC sp_executesql with typed parameters, the transaction-manager requests
' (begin, commit, rollback), ATTENTION, the reset-connection flag of pooled connections, and
' errors as ERROR tokens. T-SQL is turned into SQLite's dialect by general rules: [dbo].
' prefixes dropped, ISNULL -> IFNULL, SCOPE_IDENTITY() and @@IDENTITY -> last_insert_rowid(),
' GETDATE() and NEWID() are functions added to SQLite (local time as
' "yyyy-MM-dd HH:mm:ss.fffffff" text; upper-case GUID text), INFORMATION_SCHEMA.TABLES is a
' view over sqlite_master, IF [NOT] <condition> BEGIN ... END [ELSE ...] is run here (the
' condition is asked of SQLite), and CREATE TABLE loses the SQL Server-only parts (IDENTITY
' becomes INTEGER PRIMARY KEY AUTOINCREMENT; (max) is dropped; CLUSTERED, WITH (...) and
' ON/TEXTIMAGE_ON [filegroup] are dropped; text and uniqueidentifier columns get COLLATE
' NOCASE, as SQL Server's default collation is case-insensitive). Parameter names match
' without regard to case. A uniqueidentifier parameter is stored and compared as upper-case
' text; datetime parameters as "yyyy-MM-dd HH:mm:ss.fffffff" text; decimal and money as REAL.
' Result column types come from the declared column type (int, bigint, bit, uniqueidentifier,
' datetime/datetime2/date, nvarchar, varchar, float/real/decimal/numeric/money as float),
' otherwise from the values (integer -> int, or bigint when a value needs it; real -> float;
' text -> nvarchar; blob -> varbinary; a column with no rows and no declared type is nvarchar).
' A text column goes as nvarchar(max) or varchar(max) when a value is over 4000 characters
' (8000 bytes for varchar). Errors carry SQLite's message, with SQL Server's number where one
' is known (208, 207, 102, 2627, 515, 137), else 50000.
'
' What it skips: TLS, MARS, SSPI and federated login, passwords; savepoints and isolation
' levels (a transaction is SQLite's BEGIN IMMEDIATE); ALTER TABLE ... ADD CONSTRAINT (so
' DEFAULT ... FOR, e.g. newsequentialid(), is not applied); IDENTITY seeds and increments
' other than (1,1); statements not ended by ";" unless the next starts with IF, BEGIN, END or
' ELSE; SET statements (ignored, so SET NOCOUNT has no effect); T-SQL variables, DECLARE,
' TOP, string "+" concatenation, table hints, other INFORMATION_SCHEMA views, stored
' procedures other than sp_executesql, RPC batches of several calls, sql_variant, xml, UDT
' and table-valued parameters, datetimeoffset (kept as that offset's local time). ATTENTION
' (cancel) is answered with DONE_ATTN only after the running statement has finished.
' SCOPE_IDENTITY() is SQLite's last_insert_rowid(), so it is the connection's last rowid, also
' after an insert into a table without an identity column. An unaliased expression column is
' sent with an empty name, as SQL Server does; this is guessed from SQLite's column name.
' Set SQLSERVER_STANDIN_LOG=1 to print each statement to stderr.

Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

''' <summary>
''' Main accepts loopback connections and gives each one a Session, with its own spid, running on a
''' background thread. A Session loops over TDS messages. The reply to each request is built in a
''' memory buffer through Out and then sent as packets of the agreed size, so a request is answered
''' only after it has fully run. Login opens the SQLite file that later batches, RPCs and
''' transaction requests use through Db and Tx. SQL text flows from RunSql to RunOne, which walks
''' BEGIN and IF blocks, and then to Execute, which rewrites each statement with Dialect and writes
''' any rows through WriteResultSet and WriteValue.
''' </summary>
Module Program
    Public DataFolder As String
    Public LogSql As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_LOG") = "1"
    Private NextSpid As Integer = 50

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: dotnet SqlServer.dll PORT DATAFOLDER")
            Return 2
        End If
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        DataFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(DataFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0), CultureInfo.InvariantCulture))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0) & ", data in " & DataFolder)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Session(client, Interlocked.Increment(NextSpid))
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module

''' <summary>An error reported to the client as an ERROR token.</summary>
Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>One client connection: reads TDS messages and writes the answers.</summary>
Class Session
    ' Packet types
    Const PktBatch As Byte = 1, PktRpc As Byte = 3, PktReply As Byte = 4, PktAttention As Byte = 6
    Const PktTransMgr As Byte = 14, PktLogin As Byte = 16, PktPrelogin As Byte = 18
    ' DONE status bits
    Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive flags, sort id 52 (code page 1252)
    Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private ReadOnly Spid As Integer
    Private PacketSize As Integer = 4096
    Private Db As SqliteConnection
    Private Tx As SqliteTransaction
    Private TxId As Long
    Private Out As BinaryWriter
    Private Pars As Dictionary(Of String, Object)   ' parameters of the current RPC, by upper-case name
    Private InProc As Boolean                        ' answering an RPC (DONEINPROC) or a batch (DONE)

    Sub New(client As TcpClient, spid As Integer)
        Me.Client = client
        Net = client.GetStream()
        Me.Spid = spid
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                Dim buffer As New MemoryStream()
                Out = New BinaryWriter(buffer)
                If (status And &H8) <> 0 Then ResetConnection()
                Dim r As New BinaryReader(New MemoryStream(msg))
                Select Case type
                    Case PktPrelogin : Prelogin()
                    Case PktLogin : Login(msg)
                    Case PktBatch : Batch(r)
                    Case PktRpc : Rpc(r)
                    Case PktTransMgr : TransactionRequest(r)
                    Case PktAttention : DoneToken(&HFD, DoneAttn, 0, 0)
                    Case Else : Throw New InvalidDataException("unknown packet type " & type)
                End Select
                Out.Flush()
                Send(buffer.ToArray())
                If type = PktLogin AndAlso Db Is Nothing Then Exit Do
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & Spid & ": " & ex.ToString())
        Finally
            If Tx IsNot Nothing Then Tx.Dispose()
            If Db IsNot Nothing Then Db.Dispose()
            Client.Close()
        End Try
    End Sub

    ' ---- packets ----

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Dim first = True
        Do
            If Not ReadFull(header) Then Return Nothing
            Dim length = header(2) * 256 + header(3)
            If first Then type = header(0) : status = header(1) : first = False
            Dim data = New Byte(length - 9) {}
            If Not ReadFull(data) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadFull(buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = Net.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends one reply message, split into packets of the agreed size.</summary>
    Private Sub Send(payload As Byte())
        Dim pos = 0, packetId = 1
        Do
            Dim n = Math.Min(PacketSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim packet(n + 7) As Byte
            packet(0) = PktReply
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            packet(4) = CByte(Spid >> 8) : packet(5) = CByte(Spid And &HFF)
            packet(6) = CByte(packetId And &HFF)
            Array.Copy(payload, pos, packet, 8, n)
            Net.Write(packet, 0, packet.Length)
            pos += n : packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---- tokens ----

    Private Sub WriteUnicode(s As String)
        Out.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(kind As Byte, newValue As Byte(), oldValue As Byte(), Optional isText As Boolean = False)
        Dim divisor = If(isText, 2, 1)
        Out.Write(CByte(&HE3))
        Out.Write(CUShort(3 + newValue.Length + oldValue.Length))
        Out.Write(kind)
        Out.Write(CByte(newValue.Length \ divisor)) : Out.Write(newValue)
        Out.Write(CByte(oldValue.Length \ divisor)) : Out.Write(oldValue)
    End Sub

    Private Sub DoneToken(token As Integer, status As Integer, curCmd As Integer, count As Long)
        Out.Write(CByte(token))
        Out.Write(CUShort(status))
        Out.Write(CUShort(curCmd))
        Out.Write(count)
    End Sub

    Private Sub ErrorToken(number As Integer, message As String)
        Const server As String = "SqlServerStandIn"
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        Out.Write(CByte(&HAA))
        Out.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        Out.Write(number)
        Out.Write(CByte(1))   ' state
        Out.Write(CByte(16))  ' class: a user error, so the client throws SqlException
        Out.Write(CUShort(message.Length)) : WriteUnicode(message)
        Out.Write(CByte(server.Length)) : WriteUnicode(server)
        Out.Write(CByte(0))   ' procedure name
        Out.Write(1)          ' line number
    End Sub

    ' ---- requests ----

    Private Sub Prelogin()
        ' Options VERSION, ENCRYPTION, INSTOPT, MARS: 4 entries of 5 bytes and the terminator.
        Dim data As Byte() = {16, 0, 7, 208, 0, 0, 2, 0, 0}   ' version 16.0.2000; ENCRYPT_NOT_SUP; instance ok; no MARS
        Dim sizes As Integer() = {6, 1, 1, 1}
        Dim offset = 21
        For i = 0 To 3
            Out.Write(CByte(If(i = 3, 4, i)))
            Out.Write(CByte(offset >> 8)) : Out.Write(CByte(offset And &HFF))
            Out.Write(CByte(0)) : Out.Write(CByte(sizes(i)))
            offset += sizes(i)
        Next
        Out.Write(CByte(&HFF))
        Out.Write(data)
    End Sub

    Private Sub Login(m As Byte())
        Dim requestedSize = BitConverter.ToInt32(m, 8)
        Dim dbOffset = BitConverter.ToUInt16(m, 68), dbLength = BitConverter.ToUInt16(m, 70)
        Dim dbName = Encoding.Unicode.GetString(m, dbOffset, dbLength * 2)
        ' An empty database name always opens master here, whereas SQL Server opens the login's
        ' default database.
        If dbName = "" Then dbName = "master"
        ' Names with spaces, dots or other characters are refused with 4060 here, though SQL
        ' Server can open such a database when it exists.
        If Not System.Text.RegularExpressions.Regex.IsMatch(dbName, "^[A-Za-z0-9_\-]+$") Then
            ErrorToken(4060, "Cannot open database """ & dbName & """ requested by the login. The login failed.")
            DoneToken(&HFD, DoneError, 0, 0)
            Return
        End If
        Dim csb As New SqliteConnectionStringBuilder With {
            .DataSource = Path.Combine(DataFolder, dbName & ".db"), .DefaultTimeout = 30}
        Db = New SqliteConnection(csb.ToString())
        Db.Open()
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "PRAGMA journal_mode=WAL"
            cmd.ExecuteNonQuery()
        End Using
        Db.CreateFunction("GETDATE", Function() DateText(DateTime.Now))
        Db.CreateFunction("NEWID", Function() Guid.NewGuid().ToString("D").ToUpperInvariant())

        If requestedSize >= 512 AndAlso requestedSize <= 32767 Then PacketSize = requestedSize
        EnvChange(1, Encoding.Unicode.GetBytes(dbName), Encoding.Unicode.GetBytes("master"), True)
        EnvChange(2, Encoding.Unicode.GetBytes("us_english"), New Byte() {}, True)
        EnvChange(7, Collation, New Byte() {})
        Const progName As String = "Microsoft SQL Server"
        Out.Write(CByte(&HAD))
        Out.Write(CUShort(1 + 4 + 1 + progName.Length * 2 + 4))
        Out.Write(CByte(1))                               ' interface: T-SQL
        Out.Write(New Byte() {&H74, 0, 0, 4})             ' TDS 7.4
        Out.Write(CByte(progName.Length)) : WriteUnicode(progName)
        Out.Write(New Byte() {16, 0, 7, 208})             ' server version 16.0.2000
        EnvChange(4, Encoding.Unicode.GetBytes(PacketSize.ToString(CultureInfo.InvariantCulture)),
                  Encoding.Unicode.GetBytes("4096"), True)
        DoneToken(&HFD, 0, 0, 0)
    End Sub

    ''' <summary>A pooled connection's first request after reuse: undo what the last user left.</summary>
    Private Sub ResetConnection()
        ' Only an open transaction is rolled back here, whereas SQL Server's connection reset also
        ' drops temporary tables and restores session settings.
        If Tx IsNot Nothing Then
            Tx.Rollback() : Tx.Dispose() : Tx = Nothing
        End If
        EnvChange(18, New Byte() {}, New Byte() {})
    End Sub

    Private Shared Sub SkipAllHeaders(r As BinaryReader)
        Dim total = r.ReadInt32()
        r.BaseStream.Position += total - 4
    End Sub

    Private Sub Batch(r As BinaryReader)
        SkipAllHeaders(r)
        Dim sql = Encoding.Unicode.GetString(r.ReadBytes(CInt(r.BaseStream.Length - r.BaseStream.Position)))
        Pars = Nothing
        InProc = False
        RunSql(sql)
    End Sub

    Private Sub Rpc(r As BinaryReader)
        SkipAllHeaders(r)
        Dim nameLength = r.ReadUInt16()
        Dim procName As String
        If nameLength = &HFFFF Then
            Dim procId = r.ReadUInt16()
            ' Only id 10 is mapped to a name, so other well-known ids such as sp_prepexec end in
            ' error 2812 here, while SQL Server runs them.
            procName = If(procId = 10, "sp_executesql", "procedure id " & procId)
        Else
            procName = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16()   ' option flags
        InProc = True
        Dim values As New List(Of Object)
        Pars = New Dictionary(Of String, Object)
        Try
            If Not procName.ToLowerInvariant().EndsWith("sp_executesql") Then
                Throw New SqlError(2812, "Could not find stored procedure '" & procName & "'.")
            End If
            While r.BaseStream.Position < r.BaseStream.Length
                Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte()   ' status flags
                Dim value = ReadValue(r)
                If values.Count >= 2 Then Pars(name.ToUpperInvariant()) = value
                values.Add(value)
            End While
        Catch ex As SqlError
            ErrorToken(ex.Number, ex.Message)
            DoneToken(&HFE, DoneError, 0, 0)
            Return
        End Try
        RunSql(If(values.Count > 0, TryCast(values(0), String), ""))
    End Sub

    Private Sub TransactionRequest(r As BinaryReader)
        SkipAllHeaders(r)
        Dim request = r.ReadUInt16()
        Try
            Select Case request
                Case 5   ' begin
                    If Tx IsNot Nothing Then Throw New SqlError(3902, "A transaction is already open on this connection.")
                    BeginTransaction()
                Case 7, 8   ' commit, rollback
                    Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                    If name <> "" Then Throw New SqlError(40000, "Savepoints are not supported by this stand-in.")
                    If Tx Is Nothing Then Throw New SqlError(If(request = 7, 3902, 3903),
                        "The " & If(request = 7, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                    If request = 7 Then Tx.Commit() Else Tx.Rollback()
                    Tx.Dispose() : Tx = Nothing
                    EnvChange(CByte(If(request = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(TxId))
                    Dim flags = If(r.BaseStream.Position < r.BaseStream.Length, r.ReadByte(), CByte(0))
                    If (flags And 1) <> 0 Then BeginTransaction()
                Case Else
                    Throw New SqlError(40000, "Transaction request " & request & " is not supported by this stand-in.")
            End Select
            DoneToken(&HFD, 0, 0, 0)
        Catch ex As Exception
            ErrorToken(If(TypeOf ex Is SqlError, DirectCast(ex, SqlError).Number, 50000), ex.Message)
            DoneToken(&HFD, DoneError, 0, 0)
        End Try
    End Sub

    Private Sub BeginTransaction()
        Tx = Db.BeginTransaction()
        TxId += 1
        EnvChange(8, BitConverter.GetBytes(TxId), New Byte() {})
    End Sub

    ' ---- parameters ----

    ''' <summary>Reads one parameter's TYPE_INFO and value, as a value SQLite can bind.</summary>
    Private Shared Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D, &H24, &H6F, &H6E   ' INTN, BITN, FLTN, GUID, DATETIMN, MONEYN
                r.ReadByte()
                Dim n As Integer = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26 : Return If(n = 1, r.ReadByte(), If(n = 2, r.ReadInt16(), If(n = 4, r.ReadInt32(), r.ReadInt64())))
                    Case &H68 : Return r.ReadByte() <> 0
                    Case &H6D : Return If(n = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                    Case &H24 : Return GuidText(New Guid(r.ReadBytes(16)))
                    Case &H6F
                        If n = 4 Then Return DateText(New DateTime(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16()))
                        Dim days = r.ReadInt32(), ticks300 = r.ReadUInt32()
                        Return DateText(New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks300 / 0.3)) * 10000))
                    Case Else
                        If n = 4 Then Return r.ReadInt32() / 10000.0
                        Dim high = r.ReadInt32(), low = r.ReadUInt32()
                        Return ((CLng(high) << 32) Or low) / 10000.0
                End Select
            Case &H6A, &H6C   ' DECIMALN, NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte()
                Dim n As Integer = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim positive = r.ReadByte() = 1
                Dim magnitude(15) As Byte
                Array.Copy(r.ReadBytes(n - 1), magnitude, n - 1)
                ' Magnitudes over 96 bits (above about 7.9e28) fail with 8115 here, though SQL
                ' Server's decimal holds up to 38 digits.
                If BitConverter.ToInt32(magnitude, 12) <> 0 Then Throw New SqlError(8115, "Arithmetic overflow converting a decimal parameter.")
                Return CDbl(New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4),
                                        BitConverter.ToInt32(magnitude, 8), Not positive, scale))
            Case &H28, &H29, &H2A, &H2B   ' DATEN, TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = If(type = &H28, 0, CInt(r.ReadByte()))
                Dim n As Integer = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b = r.ReadBytes(n)
                Dim timeLength = If(type = &H28, 0, If(type = &H29, n, If(type = &H2A, n - 3, n - 5)))
                Dim units As Long = 0
                For i = timeLength - 1 To 0 Step -1
                    units = (units << 8) Or b(i)
                Next
                Dim time = TimeSpan.FromTicks(units * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return time.ToString("hh\:mm\:ss\.fffffff", CultureInfo.InvariantCulture)
                Dim days = b(timeLength) Or (CInt(b(timeLength + 1)) << 8) Or (CInt(b(timeLength + 2)) << 16)
                Dim value = New DateTime(1, 1, 1).AddDays(days).Add(time)
                If type = &H2B Then value = value.AddMinutes(BitConverter.ToInt16(b, n - 2))
                Return DateText(value)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD   ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maxLength = r.ReadUInt16()
                Dim isText = type <> &HA5 AndAlso type <> &HAD
                If isText Then r.ReadBytes(5)   ' collation
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim n = r.ReadUInt16()
                    data = If(n = &HFFFF, Nothing, r.ReadBytes(n))
                End If
                Return BytesValue(type, data)
            Case &H63, &H23, &H22   ' NTEXT, TEXT, IMAGE
                r.ReadInt32()
                If type <> &H22 Then r.ReadBytes(5)
                Dim n = r.ReadInt32()
                Return BytesValue(type, If(n = -1, Nothing, r.ReadBytes(n)))
            Case Else
                Throw New SqlError(8016, "Parameter type 0x" & type.ToString("X2") & " is not supported by this stand-in.")
        End Select
    End Function

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    Private Shared Function BytesValue(type As Byte, data As Byte()) As Object
        If data Is Nothing Then Return DBNull.Value
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Ansi.GetString(data)
            Case Else : Return data
        End Select
    End Function

    Shared Function GuidText(g As Guid) As String
        Return g.ToString("D").ToUpperInvariant()
    End Function

    Shared Function DateText(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture)
    End Function

    ' ---- running SQL ----

    ''' <summary>Runs a batch: statements, BEGIN ... END blocks and IF, stopping at the first error.</summary>
    Private Sub RunSql(sql As String)
        If LogSql Then Console.Error.WriteLine("[" & Spid & "] " & sql)
        Dim final = If(InProc, &HFE, &HFD)
        Try
            Dim toks = Dialect.Lex(sql)
            Dim i = 0
            While i < toks.Count
                If toks(i).Text = ";" Then
                    i += 1
                ElseIf Dialect.IsWord(toks(i), "END") OrElse Dialect.IsWord(toks(i), "ELSE") Then
                    Throw New SqlError(156, "Incorrect syntax near the keyword '" & toks(i).Text & "'.")
                Else
                    RunOne(toks, i, False)
                End If
            End While
        Catch ex As Exception
            ' The batch ends at the first failing statement, whereas SQL Server goes on after
            ' statement-level errors such as 2627 or 515 and sends the later results too; results
            ' of statements that already ran stay in Out ahead of the ERROR token.
            ErrorToken(ErrorNumber(ex), ex.Message)
            DoneToken(final, DoneError, 0, 0)
            Return
        End Try
        If InProc Then
            Out.Write(CByte(&H79)) : Out.Write(0)   ' RETURNSTATUS 0
        End If
        DoneToken(final, 0, 0, 0)
    End Sub

    Private Shared Function ErrorNumber(ex As Exception) As Integer
        If TypeOf ex Is SqlError Then Return DirectCast(ex, SqlError).Number
        Dim m = ex.Message
        If m.Contains("no such table") Then Return 208
        If m.Contains("no such column") Then Return 207
        If m.Contains("syntax error") Then Return 102
        If m.Contains("UNIQUE constraint") Then Return 2627
        If m.Contains("NOT NULL constraint") Then Return 515
        If m.Contains("Must add values for the following parameters") Then Return 137
        Return 50000
    End Function

    ''' <summary>Runs (or, when skip is set, steps over) one statement, BEGIN ... END block or IF.</summary>
    Private Sub RunOne(toks As List(Of Tok), ByRef i As Integer, skip As Boolean)
        Dim t = toks(i)
        If Dialect.IsWord(t, "BEGIN") AndAlso Not (i + 1 < toks.Count AndAlso
                (Dialect.IsWord(toks(i + 1), "TRAN") OrElse Dialect.IsWord(toks(i + 1), "TRANSACTION"))) Then
            i += 1
            While i < toks.Count
                If toks(i).Text = ";" Then
                    i += 1
                ElseIf Dialect.IsWord(toks(i), "END") Then
                    i += 1
                    Return
                Else
                    RunOne(toks, i, skip)
                End If
            End While
            Throw New SqlError(102, "Incorrect syntax: BEGIN without END.")
        End If
        If Dialect.IsWord(t, "IF") Then
            i += 1
            Dim start = i, depth = 0
            While i < toks.Count
                If toks(i).Text = "(" Then depth += 1
                If toks(i).Text = ")" Then depth -= 1
                If depth = 0 AndAlso i > start AndAlso toks(i).Kind = "w"c AndAlso
                    (Dialect.IsWord(toks(i), "BEGIN") OrElse Dialect.StartsStatement(toks(i))) Then Exit While
                i += 1
            End While
            If i >= toks.Count Then Throw New SqlError(102, "Incorrect syntax: IF without a statement.")
            Dim truth = False
            If Not skip Then
                Dim condition = Dialect.Rewrite(toks.GetRange(start, i - start))
                Using cmd = NewCommand("SELECT CASE WHEN " & Dialect.Join(condition) & " THEN 1 ELSE 0 END")
                    truth = Convert.ToInt64(cmd.ExecuteScalar()) = 1
                End Using
            End If
            RunOne(toks, i, skip OrElse Not truth)
            While i < toks.Count AndAlso toks(i).Text = ";"
                i += 1
            End While
            If i < toks.Count AndAlso Dialect.IsWord(toks(i), "ELSE") Then
                i += 1
                RunOne(toks, i, skip OrElse truth)
            End If
            Return
        End If
        Dim statement = Dialect.CollectStatement(toks, i)
        If Not skip AndAlso statement.Count > 0 Then Execute(statement)
    End Sub

    Private Function NewCommand(sql As String) As SqliteCommand
        Dim cmd = Db.CreateCommand()
        cmd.CommandText = sql
        cmd.Transaction = Tx
        If Pars IsNot Nothing Then
            For Each p In Pars
                cmd.Parameters.AddWithValue(p.Key, p.Value)
            Next
        End If
        Return cmd
    End Function

    ''' <summary>Runs one statement and writes its result set, if any, and its DONE token.</summary>
    Private Sub Execute(statement As List(Of Tok))
        Dim rewritten = Dialect.Rewrite(statement)
        Dim verb = rewritten(0).Text.ToUpperInvariant()
        If verb = "SET" Then Return   ' session options have no SQLite counterpart
        If verb = "ALTER" AndAlso rewritten.Count > 4 AndAlso Dialect.IsWord(rewritten(3), "ADD") AndAlso
            Dialect.IsWord(rewritten(4), "CONSTRAINT") Then Return   ' SQLite cannot add constraints
        Dim sql As String
        If verb = "CREATE" AndAlso rewritten.Count > 1 AndAlso Dialect.IsWord(rewritten(1), "TABLE") Then
            sql = Dialect.CreateTable(rewritten)
        Else
            sql = Dialect.Join(rewritten)
        End If
        If LogSql Then Console.Error.WriteLine("[" & Spid & "]   -> " & sql)
        Dim token = If(InProc, &HFF, &HFD)
        Using cmd = NewCommand(sql)
            Dim affected As Integer
            Using reader = cmd.ExecuteReader()
                If reader.FieldCount > 0 Then
                    ' Built aside first, so that a value that fails to convert leaves no half result set.
                    Dim reply = Out, resultSet As New MemoryStream(), rows As Integer
                    Out = New BinaryWriter(resultSet)
                    Try
                        rows = WriteResultSet(reader)
                        Out.Flush()
                    Finally
                        Out = reply
                    End Try
                    Out.Write(resultSet.ToArray())
                    DoneToken(token, DoneMore Or DoneCount, &HC1, rows)
                    Return
                End If
                reader.Close()
                affected = reader.RecordsAffected
            End Using
            Select Case verb
                Case "INSERT" : DoneToken(token, DoneMore Or DoneCount, &HC3, affected)
                Case "DELETE" : DoneToken(token, DoneMore Or DoneCount, &HC4, affected)
                Case "UPDATE" : DoneToken(token, DoneMore Or DoneCount, &HC5, affected)
                Case Else : DoneToken(token, DoneMore, 0, 0)
            End Select
        End Using
    End Sub

    ' ---- result sets ----

    ''' <summary>Reads all rows, picks a TDS type per column, and writes COLMETADATA and ROW tokens.</summary>
    Private Function WriteResultSet(reader As SqliteDataReader) As Integer
        Dim n = reader.FieldCount
        Dim declared(n - 1) As String
        For c = 0 To n - 1
            Try
                declared(c) = reader.GetDataTypeName(c).Trim("["c, "]"c).ToLowerInvariant()
            Catch ex As Exception
                declared(c) = ""
            End Try
        Next
        Dim rows As New List(Of Object())
        ' Every row is read into memory before COLMETADATA is written, because the column types
        ' can depend on the values; SQL Server streams rows instead.
        While reader.Read()
            Dim values(n - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim types(n - 1) As String
        Out.Write(CByte(&H81)) : Out.Write(CUShort(n))
        For c = 0 To n - 1
            types(c) = ColumnType(declared(c), rows, c)
            Out.Write(0)                 ' user type
            ' Every column is flagged nullable, whereas SQL Server reports each column's own
            ' nullability, which shows in the client's schema table.
            Out.Write(CUShort(1))        ' flags: nullable
            Select Case types(c)
                Case "int" : Out.Write(New Byte() {&H26, 4})
                Case "bigint" : Out.Write(New Byte() {&H26, 8})
                Case "bit" : Out.Write(New Byte() {&H68, 1})
                Case "float" : Out.Write(New Byte() {&H6D, 8})
                Case "guid" : Out.Write(New Byte() {&H24, 16})
                ' datetime, date and smalldatetime columns all go as datetime2 with scale 7 here;
                ' SQL Server sends each as its own type, so a client asking for the column's type
                ' name sees datetime2.
                Case "datetime2" : Out.Write(New Byte() {&H2A, 7})
                Case "varbinary" : Out.Write(CByte(&HA5)) : Out.Write(UShort.MaxValue)
                Case Else   ' nvarchar, varchar, and their (max) forms
                    Out.Write(CByte(If(types(c).StartsWith("n"), &HE7, &HA7)))
                    Out.Write(If(types(c).EndsWith("max"), UShort.MaxValue, CUShort(8000)))
                    Out.Write(Collation)
            End Select
            Dim name = ColumnName(reader.GetName(c))
            Out.Write(CByte(name.Length)) : WriteUnicode(name)
        Next
        For Each values In rows
            Out.Write(CByte(&HD1))
            For c = 0 To n - 1
                WriteValue(types(c), values(c))
            Next
        Next
        Return rows.Count
    End Function

    Private Shared Function ColumnType(declared As String, rows As List(Of Object()), c As Integer) As String
        Dim kind As String
        Select Case declared
            Case "int", "smallint", "tinyint" : kind = "int"
            Case "bigint" : kind = "bigint"
            Case "bit" : kind = "bit"
            Case "uniqueidentifier" : kind = "guid"
            Case "datetime", "datetime2", "date", "smalldatetime" : kind = "datetime2"
            Case "float", "real", "decimal", "numeric", "money" : kind = "float"
            Case "nvarchar", "nchar", "ntext", "sysname" : kind = "nvarchar"
            Case "varchar", "char" : kind = "varchar"
            Case Else   ' no declared type (an expression), or one SQLite made up: go by the values
                Dim hasText = False, hasBlob = False, hasReal = False, hasInteger = False, isBig = False
                For Each row In rows
                    Dim v = row(c)
                    If TypeOf v Is String Then hasText = True
                    If TypeOf v Is Byte() Then hasBlob = True
                    If TypeOf v Is Double Then hasReal = True
                    If TypeOf v Is Long Then
                        hasInteger = True
                        If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then isBig = True
                    End If
                Next
                If hasText OrElse Not (hasBlob OrElse hasReal OrElse hasInteger) Then
                    kind = "nvarchar"
                ElseIf hasBlob Then
                    Return "varbinary"
                ElseIf hasReal Then
                    Return "float"
                Else
                    Return If(isBig, "bigint", "int")
                End If
        End Select
        If kind = "nvarchar" OrElse kind = "varchar" Then
            For Each row In rows
                If Not IsDBNull(row(c)) Then
                    Dim s = TextOf(row(c))
                    If If(kind = "nvarchar", s.Length > 4000, Ansi.GetByteCount(s) > 8000) Then Return kind & "max"
                End If
            Next
        End If
        Return kind
    End Function

    ''' <summary>SQL Server names an unaliased expression column ""; SQLite names it by its text.</summary>
    Private Shared Function ColumnName(name As String) As String
        Dim number As Double
        If name.Contains("(") OrElse name.Contains("'") OrElse name.StartsWith("@") OrElse name.StartsWith("CASE ") OrElse
            Double.TryParse(name, NumberStyles.Float, CultureInfo.InvariantCulture, number) OrElse
            name.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return ""
        For Each op In {"+", "-", "*", "/", "%", "||", "=", "<", ">", "."}
            If name.Contains(" " & op & " ") Then Return ""
        Next
        Return If(name.Length > 128, name.Substring(0, 128), name)
    End Function

    Private Shared Function TextOf(v As Object) As String
        If TypeOf v Is Byte() Then Return BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "")
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Sub WriteValue(type As String, v As Object)
        Dim isNull = IsDBNull(v)
        Select Case type
            Case "int", "bigint", "bit", "float", "guid", "datetime2"
                If isNull Then Out.Write(CByte(0)) : Return
        End Select
        Try
            Select Case type
                Case "int" : Out.Write(CByte(4)) : Out.Write(Convert.ToInt32(v, CultureInfo.InvariantCulture))
                Case "bigint" : Out.Write(CByte(8)) : Out.Write(Convert.ToInt64(v, CultureInfo.InvariantCulture))
                Case "float" : Out.Write(CByte(8)) : Out.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture))
                Case "bit"
                    Dim s = TextOf(v).ToLowerInvariant()
                    ' Any value other than 0, false or 0.0 becomes 1, for example the text 'abc',
                    ' whereas SQL Server fails when converting such text to bit.
                    Out.Write(CByte(1)) : Out.Write(CByte(If(s = "0" OrElse s = "false" OrElse s = "0.0", 0, 1)))
                Case "guid"
                    Dim g = If(TypeOf v Is Byte(), New Guid(DirectCast(v, Byte())), Guid.Parse(TextOf(v)))
                    Out.Write(CByte(16)) : Out.Write(g.ToByteArray())
                Case "datetime2"
                    Dim d = DateTime.Parse(TextOf(v), CultureInfo.InvariantCulture)
                    Dim ticks = d.TimeOfDay.Ticks, days = CInt(d.Date.Ticks \ TimeSpan.TicksPerDay)
                    Out.Write(CByte(8))
                    For k = 0 To 4
                        Out.Write(CByte((ticks >> (8 * k)) And &HFF))
                    Next
                    For k = 0 To 2
                        Out.Write(CByte((days >> (8 * k)) And &HFF))
                    Next
                Case "varbinary"
                    WritePlp(If(isNull, Nothing, If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(TextOf(v)))))
                Case Else
                    Dim bytes = If(isNull, Nothing, If(type.StartsWith("n"), Encoding.Unicode, Ansi).GetBytes(TextOf(v)))
                    If type.EndsWith("max") Then
                        WritePlp(bytes)
                    ElseIf bytes Is Nothing Then
                        Out.Write(UShort.MaxValue)
                    Else
                        Out.Write(CUShort(bytes.Length)) : Out.Write(bytes)
                    End If
            End Select
        Catch ex As FormatException
            ' Every failed conversion is reported as 241, the number SQL Server uses for date and
            ' time; for int it reports 245, and for uniqueidentifier 8169.
            Throw New SqlError(241, "Conversion failed when converting '" & TextOf(v) & "' to " & type & ".")
        End Try
    End Sub

    Private Sub WritePlp(bytes As Byte())
        If bytes Is Nothing Then Out.Write(ULong.MaxValue) : Return
        Out.Write(CULng(bytes.Length))
        If bytes.Length > 0 Then Out.Write(bytes.Length) : Out.Write(bytes)
        Out.Write(0)
    End Sub
End Class

''' <summary>A T-SQL token: kind w = word, q = quoted name, s = string, n = number, p = @name, o = other.</summary>
Class Tok
    Public ReadOnly Kind As Char
    Public ReadOnly Text As String
    Sub New(kind As Char, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub
End Class

''' <summary>Turns T-SQL into SQLite's SQL by general rules over tokens.</summary>
Module Dialect
    ''' <summary>INFORMATION_SCHEMA.TABLES, made from sqlite_master.</summary>
    Const TablesView As String = "(SELECT name COLLATE NOCASE AS TABLE_NAME, 'dbo' AS TABLE_SCHEMA, " &
        "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master " &
        "WHERE type IN ('table', 'view') AND substr(name, 1, 7) <> 'sqlite_')"

    Function Lex(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim j = i + 1
            Dim kind = "o"c
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "-"c AndAlso j < sql.Length AndAlso sql(j) = "-"c Then
                j = sql.IndexOf(ControlChars.Lf, i)
                i = If(j < 0, sql.Length, j)
                Continue While
            ElseIf c = "/"c AndAlso j < sql.Length AndAlso sql(j) = "*"c Then
                j = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(j < 0, sql.Length, j + 2)
                Continue While
            ElseIf (c = "N"c OrElse c = "n"c) AndAlso j < sql.Length AndAlso sql(j) = "'"c Then
                i += 1   ' N'...' is a plain string to SQLite
                Continue While
            ElseIf c = "'"c OrElse c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, c)
                kind = If(c = "'"c, "s"c, "q"c)
                Do
                    j = sql.IndexOf(close, j)
                    If j < 0 Then Throw New SqlError(105, "Unclosed quotation mark after the character string '" & sql.Substring(i) & "'.")
                    j += 1
                    If j < sql.Length AndAlso sql(j) = close Then j += 1 Else Exit Do
                Loop
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                kind = If(c = "@"c, "p"c, "w"c)
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_$#@".IndexOf(sql(j)) >= 0)
                    j += 1
                End While
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < sql.Length AndAlso Char.IsDigit(sql(j))) Then
                kind = "n"c
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "."c)
                    j += 1
                End While
            ElseIf j < sql.Length AndAlso Array.IndexOf({"<=", ">=", "<>", "!=", "||", "==", "!<", "!>"}, sql.Substring(i, 2)) >= 0 Then
                j += 1
            End If
            toks.Add(New Tok(kind, sql.Substring(i, j - i)))
            i = j
        End While
        Return toks
    End Function

    Function IsWord(t As Tok, word As String) As Boolean
        Return t.Kind = "w"c AndAlso String.Equals(t.Text, word, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>A name without its brackets or quotes.</summary>
    Function Name(t As Tok) As String
        If t.Kind <> "q"c Then Return t.Text
        Dim q = t.Text(t.Text.Length - 1)
        Return t.Text.Substring(1, t.Text.Length - 2).Replace(q & q, q)
    End Function

    Private Function IsName(t As Tok, word As String) As Boolean
        Return (t.Kind = "w"c OrElse t.Kind = "q"c) AndAlso String.Equals(Name(t), word, StringComparison.OrdinalIgnoreCase)
    End Function

    Function StartsStatement(t As Tok) As Boolean
        Return Array.IndexOf({"SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "SET", "WITH",
                              "PRINT", "RETURN", "EXEC", "EXECUTE", "DECLARE"}, t.Text.ToUpperInvariant()) >= 0
    End Function

    Function Join(toks As IEnumerable(Of Tok)) As String
        Return String.Join(" ", toks.Select(Function(t) t.Text))
    End Function

    ''' <summary>Takes tokens up to a ";" or, outside brackets and CASE, a keyword that ends a statement.</summary>
    Function CollectStatement(toks As List(Of Tok), ByRef i As Integer) As List(Of Tok)
        Dim statement As New List(Of Tok)
        Dim depth = 0, caseDepth = 0
        While i < toks.Count
            Dim t = toks(i)
            If depth = 0 Then
                If t.Text = ";" Then
                    i += 1
                    Exit While
                End If
                If statement.Count > 0 AndAlso t.Kind = "w"c Then
                    Select Case t.Text.ToUpperInvariant()
                        Case "CASE" : caseDepth += 1
                        Case "END"
                            If caseDepth = 0 Then Exit While
                            caseDepth -= 1
                        Case "ELSE"
                            If caseDepth = 0 Then Exit While
                        Case "BEGIN" : Exit While
                        Case "IF"   ' but not DROP TABLE IF EXISTS
                            If Array.IndexOf({"TABLE", "VIEW", "INDEX", "TRIGGER"}, statement(statement.Count - 1).Text.ToUpperInvariant()) < 0 Then Exit While
                    End Select
                End If
            End If
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            statement.Add(t)
            i += 1
        End While
        Return statement
    End Function

    ''' <summary>The rules for every statement: names, functions and parameters.</summary>
    Function Rewrite(toks As List(Of Tok)) As List(Of Tok)
        Dim result As New List(Of Tok)
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            Dim nextText = If(i + 1 < toks.Count, toks(i + 1).Text, "")
            If IsName(t, "dbo") AndAlso nextText = "." AndAlso i + 2 < toks.Count Then
                i += 2   ' schema prefix: SQLite has one schema per file
                Continue While
            End If
            If IsName(t, "INFORMATION_SCHEMA") AndAlso nextText = "." AndAlso i + 2 < toks.Count AndAlso IsName(toks(i + 2), "TABLES") Then
                result.AddRange(Lex(TablesView))
                i += 3
                Continue While
            End If
            If t.Kind = "w"c AndAlso nextText = "(" Then
                Select Case t.Text.ToUpperInvariant()
                    Case "ISNULL" : t = New Tok("w"c, "IFNULL")
                    Case "SCOPE_IDENTITY" : t = New Tok("w"c, "last_insert_rowid")
                End Select
            End If
            If t.Kind = "p"c Then
                If t.Text.ToUpperInvariant() = "@@IDENTITY" Then
                    result.AddRange(Lex("last_insert_rowid()"))
                    i += 1
                    Continue While
                End If
                t = New Tok("p"c, t.Text.ToUpperInvariant())   ' parameters are bound by upper-case name
            End If
            result.Add(t)
            i += 1
        End While
        Return result
    End Function

    Private Function MatchParen(toks As List(Of Tok), open As Integer) As Integer
        Dim depth = 0
        For k = open To toks.Count - 1
            If toks(k).Text = "(" Then depth += 1
            If toks(k).Text = ")" Then depth -= 1
            If depth = 0 Then Return k
        Next
        Throw New SqlError(102, "Incorrect syntax: unbalanced parentheses.")
    End Function

    ''' <summary>CREATE TABLE without SQL Server's storage options; IDENTITY becomes SQLite's AUTOINCREMENT.</summary>
    Function CreateTable(toks As List(Of Tok)) As String
        Dim open = toks.FindIndex(Function(t) t.Text = "(")
        If open < 0 Then Return Join(toks)
        Dim close = MatchParen(toks, open)
        ' Split the definitions at top-level commas.
        Dim defs As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim depth = 0
        For k = open + 1 To close - 1
            Dim t = toks(k)
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            If depth = 0 AndAlso t.Text = "," Then defs.Add(New List(Of Tok)) Else defs(defs.Count - 1).Add(t)
        Next
        Dim isConstraint As Func(Of List(Of Tok), Boolean) = Function(d) d.Count > 0 AndAlso d(0).Kind = "w"c AndAlso
            Array.IndexOf({"CONSTRAINT", "PRIMARY", "UNIQUE", "CHECK", "FOREIGN", "INDEX"}, d(0).Text.ToUpperInvariant()) >= 0
        Dim parts As New List(Of String)
        Dim identityColumn As String = Nothing
        For Each d In defs.Where(Function(x) x.Count >= 2 AndAlso Not isConstraint(x))
            Dim type = Name(d(1)).ToLowerInvariant()
            Dim k = 2
            If k < d.Count AndAlso d(k).Text = "(" Then
                Dim e = MatchParen(d, k)
                If Not (e = k + 2 AndAlso IsWord(d(k + 1), "max")) Then type &= "(" & Join(d.GetRange(k + 1, e - k - 1)) & ")"
                k = e + 1
            End If
            Dim isIdentity = False
            Dim collate = Array.IndexOf({"char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "uniqueidentifier"},
                                        type.Split("("c)(0)) >= 0
            Dim rest As New List(Of Tok)
            While k < d.Count
                If IsWord(d(k), "IDENTITY") Then
                    isIdentity = True
                    k = If(k + 1 < d.Count AndAlso d(k + 1).Text = "(", MatchParen(d, k + 1), k)
                ElseIf IsWord(d(k), "COLLATE") AndAlso k + 1 < d.Count Then
                    ' Only a collation name containing _CS stays case-sensitive; a binary one such
                    ' as Latin1_General_BIN still gets NOCASE, whereas SQL Server compares it by
                    ' code point.
                    collate = collate AndAlso Not Name(d(k + 1)).ToUpperInvariant().Contains("_CS")
                    k += 1
                ElseIf Not (IsWord(d(k), "CLUSTERED") OrElse IsWord(d(k), "NONCLUSTERED") OrElse IsWord(d(k), "ROWGUIDCOL")) Then
                    rest.Add(d(k))
                End If
                k += 1
            End While
            If isIdentity Then
                identityColumn = Name(d(0))
                rest.RemoveAll(Function(t) IsWord(t, "PRIMARY") OrElse IsWord(t, "KEY"))
                ' Whatever the declared type, the column becomes SQLite INTEGER, a name ColumnType
                ' does not list, so the values decide: a bigint identity column holding 5 comes
                ' back as int, where SQL Server sends bigint.
                parts.Add(d(0).Text & " INTEGER PRIMARY KEY AUTOINCREMENT " & Join(rest))
            Else
                ' The length in a type such as nvarchar(50) is kept as text, but SQLite does not
                ' enforce it, so longer values are stored where SQL Server raises a truncation
                ' error.
                parts.Add(d(0).Text & " " & type & If(collate, " COLLATE NOCASE ", " ") & Join(rest))
            End If
        Next
        For Each d In defs.Where(isConstraint)
            Dim clean As New List(Of Tok)
            Dim k = 0
            While k < d.Count
                If IsWord(d(k), "WITH") AndAlso k + 1 < d.Count AndAlso d(k + 1).Text = "(" Then
                    k = MatchParen(d, k + 1)
                ElseIf IsWord(d(k), "ON") AndAlso k + 1 < d.Count AndAlso Not (IsWord(d(k + 1), "DELETE") OrElse IsWord(d(k + 1), "UPDATE")) Then
                    k += 1   ' ON [filegroup]
                ElseIf Not (IsWord(d(k), "CLUSTERED") OrElse IsWord(d(k), "NONCLUSTERED")) Then
                    clean.Add(d(k))
                End If
                k += 1
            End While
            ' The identity column is already SQLite's primary key.
            Dim keyAt = clean.FindIndex(Function(t) IsWord(t, "PRIMARY"))
            If keyAt >= 0 AndAlso identityColumn IsNot Nothing Then
                Dim columns = clean.Skip(keyAt).Where(Function(t) t.Kind = "q"c OrElse
                    (t.Kind = "w"c AndAlso Array.IndexOf({"PRIMARY", "KEY", "ASC", "DESC"}, t.Text.ToUpperInvariant()) < 0)).ToList()
                If columns.Count = 1 AndAlso String.Equals(Name(columns(0)), identityColumn, StringComparison.OrdinalIgnoreCase) Then Continue For
            End If
            parts.Add(Join(clean))
        Next
        Return Join(toks.GetRange(0, open)) & " (" & String.Join(", ", parts) & ")"
    End Function
End Module
