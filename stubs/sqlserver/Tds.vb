' SQL Server stand-in: the TDS side (MS-TDS packets, tokens, PRELOGIN, LOGIN7, requests).
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text

' Little-endian writer for TDS token streams.
Public Class Buf
    Public ReadOnly M As New MemoryStream
    Public LastDone As Long = -1
    Sub U8(v As Integer)
        M.WriteByte(CByte(v And 255))
    End Sub
    Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Sub I32(v As Integer)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Sub U32(v As Long)
        Raw(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)))
    End Sub
    Sub I64(v As Long)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Sub Raw(b As Byte())
        M.Write(b, 0, b.Length)
    End Sub
    Sub BVar(s As String)
        U8(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsVar(s As String)
        U16(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Function ToArray() As Byte()
        Return M.ToArray()
    End Function
    ' A token with a 16-bit length before its body.
    Sub Token(tok As Integer, body As Buf)
        U8(tok) : U16(CInt(body.M.Length)) : Raw(body.ToArray())
    End Sub
    ' DONE 0xFD, DONEPROC 0xFE, DONEINPROC 0xFF; status 1 MORE, 2 ERROR, 0x10 COUNT, 0x20 ATTN.
    Sub Done(tok As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(tok) : LastDone = M.Position : U16(status) : U16(curCmd) : I64(count)
    End Sub
    ' Clears DONE_MORE on the last DONE written, so that it ends the response.
    Sub EndDone()
        If LastDone < 0 Then Done(&HFD, 0, 0, 0) : Return
        M.Position = LastDone
        Dim s = M.ReadByte()
        M.Position = LastDone : M.WriteByte(CByte(s And &HFE)) : M.Position = M.Length
    End Sub
    Sub ErrorToken(number As Integer, cls As Integer, msg As String, Optional proc As String = "")
        Dim b As New Buf
        b.I32(number) : b.U8(1) : b.U8(cls) : b.UsVar(msg) : b.BVar(Program.ServerName) : b.BVar(proc) : b.I32(1)
        Token(&HAA, b)
    End Sub
    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim b As New Buf
        b.U8(type) : b.BVar(newValue) : b.BVar(oldValue)
        Token(&HE3, b)
    End Sub
    Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim b As New Buf
        b.U8(type) : b.U8(newValue.Length) : b.Raw(newValue) : b.U8(oldValue.Length) : b.Raw(oldValue)
        Token(&HE3, b)
    End Sub
End Class

' Little-endian reader over a TDS message.
Public Class Rd
    Public B As Byte(), P As Integer
    Sub New(b As Byte())
        Me.B = b
    End Sub
    Function U8() As Integer
        P += 1 : Return B(P - 1)
    End Function
    Function U16() As Integer
        P += 2 : Return BitConverter.ToUInt16(B, P - 2)
    End Function
    Function U32() As Long
        P += 4 : Return BitConverter.ToUInt32(B, P - 4)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r = B.Skip(P).Take(n).ToArray()
        P += n : Return r
    End Function
    Function Str(chars As Integer) As String
        P += chars * 2 : Return Encoding.Unicode.GetString(B, P - chars * 2, chars * 2)
    End Function
    Function Eof() As Boolean
        Return P >= B.Length
    End Function
    ' ALL_HEADERS (TDS 7.2+) before SQL batch, RPC and transaction manager requests.
    Sub SkipAllHeaders()
        P = CInt(BitConverter.ToUInt32(B, 0))
    End Sub
End Class

' The state of one login: the current database.
Public Class DbState
    Public Name As String = "master", Conn As Microsoft.Data.Sqlite.SqliteConnection, LoginDb As String
End Class

Public Class TdsConnection
    ReadOnly S As NetworkStream
    Dim PacketSize As Integer = 4096, PacketId As Integer, Xact As Long, Reset As Boolean
    ReadOnly Db As New DbState

    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409 with case-insensitive flags, sort id 52 (code page 1252).
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub New(sock As Socket)
        S = New NetworkStream(sock, True)
    End Sub

    Sub Run()
        Try
            Dim m = ReadMessage()
            If m.Item1 <> &H12 Then Return
            ' PRELOGIN answer: VERSION, ENCRYPTION = NOT_SUP (2), INSTOPT = 0 (ok), MARS = 0 (off: Mono's SqlClient
            ' then goes on without MARS even when the connection string asks for it, so no SMP framing is needed).
            Write(Packet(4, {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             15, 0, 7, &HD0, 0, 0, 2, 0, 0}))
            m = ReadMessage()
            If m.Item1 <> &H10 OrElse Not Login(m.Item2) Then Return
            Do ' requests, each answered in full before the next is read (an ATTENTION included)
                m = ReadMessage()
                ' RESETCONNECTION (a pooled connection reused): back to the login's database, as the client assumes.
                If Reset AndAlso Db.Name <> Db.LoginDb Then Engine.Use(Db, Db.LoginDb, New Buf)
                Send(Handle(m.Item1, m.Item2))
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine($"connection error: {ex}")
        Finally
            Close()
        End Try
    End Sub

    Sub Close()
        S.Dispose()
        Nego?.Dispose()
        Db.Conn?.Dispose()
    End Sub

    Function ReadMessage() As Tuple(Of Integer, Byte())
        Dim h(7) As Byte, body As New MemoryStream
        Do
            S.ReadExactly(h, 0, 8)
            If body.Length = 0 Then Reset = (h(1) And &H18) <> 0
            Dim b((h(2) * 256 + h(3)) - 9) As Byte
            S.ReadExactly(b, 0, b.Length)
            body.Write(b, 0, b.Length)
        Loop While (h(1) And 1) = 0
        Return Tuple.Create(CInt(h(0)), body.ToArray())
    End Function

    Shared Function Packet(type As Integer, data As Byte()) As Byte()
        Dim p(data.Length + 7) As Byte
        p(0) = CByte(type) : p(1) = 1 : p(2) = CByte((data.Length + 8) >> 8) : p(3) = CByte((data.Length + 8) And 255) : p(6) = 1
        data.CopyTo(p, 8)
        Return p
    End Function

    Sub Write(p As Byte())
        S.Write(p, 0, p.Length)
    End Sub

    ' Sends a tabular response (packet type 4) in packets of the negotiated size.
    Sub Send(data As Byte())
        Dim off = 0
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - off)
            Dim p = Packet(4, data.Skip(off).Take(n).ToArray())
            off += n
            If off < data.Length Then p(1) = 0
            PacketId = (PacketId + 1) And 255 : p(6) = CByte(PacketId)
            Write(p)
        Loop While off < data.Length
    End Sub

    ' LOGIN7. Fixed part: Length, TDSVersion, PacketSize, ClientProgVer, ClientPID, ConnectionID, OptionFlags1,
    ' OptionFlags2 (0x80 fIntSecurity), TypeFlags, OptionFlags3, ClientTimeZone, ClientLCID; then offset/length pairs
    ' from byte 36: HostName, UserName, Password, AppName, ServerName, Extension, CltIntName, Language, Database,
    ' ClientID (6 bytes), SSPI (offset, length at 78/80; cbSSPILong at 90), AtchDBFile, ChangePassword.
    Function Login(d As Byte()) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2)
        Dim user = field(40), database = field(68)
        Dim pwd = d.Skip(BitConverter.ToUInt16(d, 44)).Take(BitConverter.ToUInt16(d, 46) * 2).
            Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And 255)).ToArray()
        Dim sspi As Byte() = Nothing
        If (d(25) And &H80) <> 0 Then
            Dim cb As Long = BitConverter.ToUInt16(d, 80)
            If cb = &HFFFF Then cb = BitConverter.ToUInt32(d, 90)
            sspi = d.Skip(BitConverter.ToUInt16(d, 78)).Take(CInt(cb)).ToArray()
        End If
        Dim o As New Buf, challenge As Byte() = Nothing
        Dim who = Authenticate(user, Encoding.Unicode.GetString(pwd), sspi, challenge)
        ' Integrated security is a loop: SSPI token (0xED) to the client, its next SSPI message (type 0x11) back in.
        While who Is Nothing AndAlso challenge IsNot Nothing
            Dim t As New Buf
            t.U8(&HED) : t.U16(challenge.Length) : t.Raw(challenge)
            Write(Packet(4, t.ToArray()))
            who = Authenticate(user, Nothing, ReadMessage().Item2, challenge)
        End While
        Dim dbName = If(database = "", "master", database)
        If who IsNot Nothing AndAlso Not dbName.Equals("master", StringComparison.OrdinalIgnoreCase) Then
            dbName = Engine.FindDb(dbName)
            If dbName Is Nothing Then o.ErrorToken(4060, 11, $"Cannot open database ""{database}"" requested by the login. The login failed.")
        End If
        If who Is Nothing OrElse dbName Is Nothing Then
            Console.WriteLine($"login failed for '{user}' (database '{database}')")
            o.ErrorToken(18456, 14, $"Login failed for user '{If(sspi Is Nothing, user, "")}'.")
            o.Done(&HFD, 2, 0, 0)
            Write(Packet(4, o.ToArray()))
            Return False
        End If
        Dim size = BitConverter.ToInt32(d, 8) ' the client's packet size
        If size < 512 OrElse size > 32767 Then size = 4096
        Engine.Use(Db, dbName, o)
        Db.LoginDb = dbName
        o.EnvChangeBytes(7, Collation, {})
        o.EnvChange(2, "us_english", "")
        Dim ack As New Buf
        ack.U8(1) : ack.Raw({d(7), d(6), d(5), d(4)}) : ack.BVar("Microsoft SQL Server") : ack.Raw({15, 0, 7, &HD0})
        o.Token(&HAD, ack)
        o.EnvChange(4, size.ToString(), "4096")
        o.Done(&HFD, 0, 0, 0)
        Send(o.ToArray()) ' still in packets of the old size
        PacketSize = size
        Return True
    End Function

    ' Returns the login name when the credentials are good. SQL logins are checked against --login. Integrated
    ' security (sspi token from the client) goes to AcceptSspi: challenge is set to the next token to send while the
    ' exchange goes on (Nothing when it is over or failed).
    Function Authenticate(user As String, password As String, sspi As Byte(), ByRef challenge As Byte()) As String
        challenge = Nothing
        If sspi IsNot Nothing Then Return AcceptSspi(sspi, challenge)
        Dim p As String = Nothing
        Return If(Program.Logins.TryGetValue(user, p) AndAlso p = password, user, Nothing)
    End Function

    ' Integrated security: the server side of SPNEGO (Kerberos) with the service keys from the keytab (KRB5_KTNAME,
    ' else /etc/krb5.keytab; stubs/kerberos/realm.sh makes both). One NegotiateAuthentication per connection, fed
    ' every token of the exchange. Kerberos completes on the first token; its mutual-auth reply is not sent.
    Dim Nego As NegotiateAuthentication

    Function AcceptSspi(token As Byte(), ByRef challenge As Byte()) As String
        If Nego Is Nothing Then Nego = New NegotiateAuthentication(New NegotiateAuthenticationServerOptions With {.Package = "Negotiate"})
        Dim status As NegotiateAuthenticationStatusCode
        Dim reply = Nego.GetOutgoingBlob(token, status)
        Select Case status
            Case NegotiateAuthenticationStatusCode.Completed
                Return Nego.RemoteIdentity.Name
            Case NegotiateAuthenticationStatusCode.ContinueNeeded
                challenge = reply
                Return Nothing
            Case Else
                Console.WriteLine($"integrated login failed: {status}")
                Return Nothing
        End Select
    End Function

    ' One request message; returns the response token stream.
    Function Handle(type As Integer, data As Byte()) As Byte()
        Dim o As New Buf
        Try
            Select Case type
                Case 1 ' SQL batch
                    Dim r As New Rd(data)
                    r.SkipAllHeaders()
                    Dim sql = r.Str((data.Length - r.P) \ 2)
                    If Program.Verbose Then Console.WriteLine($"[{Db.Name}] batch: {sql}")
                    Engine.Batch(Db, sql, Nothing, False, o)
                    o.EndDone()
                Case 3 ' RPC
                    Rpc(data, o)
                Case 6 ' ATTENTION: everything before it has been answered in full; acknowledge
                    o.Done(&HFD, &H20, 0, 0)
                Case &HE ' transaction manager request: TM_BEGIN_XACT 5, TM_COMMIT_XACT 7, TM_ROLLBACK_XACT 8
                    Dim r As New Rd(data)
                    r.SkipAllHeaders()
                    Dim req = r.U16(), id = BitConverter.GetBytes(Xact)
                    If req = 5 Then
                        Engine.Exec(Db.Conn, "BEGIN")
                        Xact += 1 : id = BitConverter.GetBytes(Xact)
                        o.EnvChangeBytes(8, id, {})
                    ElseIf req = 7 OrElse req = 8 Then
                        Engine.Exec(Db.Conn, If(req = 7, "COMMIT", "ROLLBACK"))
                        o.EnvChangeBytes(If(req = 7, 9, 10), {}, id)
                    End If
                    o.Done(&HFD, 0, 0, 0)
                Case Else
                    o.ErrorToken(50000, 16, $"unsupported TDS message type {type}")
                    o.Done(&HFD, 2, 0, 0)
            End Select
        Catch ex As Exception ' a request this stand-in cannot read or run
            Console.Error.WriteLine($"request type {type} failed: {ex.Message}")
            o = New Buf
            o.ErrorToken(50000, 16, ex.Message)
            o.Done(&HFD, 2, 0, 0)
        End Try
        Return o.ToArray()
    End Function

    ' RPC request: one or more calls, each NameLenProcID (or 0xFFFF + ProcID), OptionFlags, then parameters
    ' (B_VARCHAR name, status flags, TYPE_INFO, value); calls are separated by 0x80 (or 0xFF).
    Sub Rpc(data As Byte(), o As Buf)
        Dim r As New Rd(data)
        r.SkipAllHeaders()
        While Not r.Eof()
            Dim n = r.U16()
            Dim name = If(n = &HFFFF, If(r.U16() = 10, "sp_executesql", "unsupported system procedure"), r.Str(n))
            r.U16()
            Dim ps As New List(Of KeyValuePair(Of String, Object))
            While Not r.Eof() AndAlso r.B(r.P) <> &H80 AndAlso r.B(r.P) <> &HFF
                Dim pn = r.Str(r.U8())
                r.U8()
                ps.Add(New KeyValuePair(Of String, Object)(pn, ReadValue(r)))
            End While
            If Not r.Eof() Then r.P += 1
            If Program.Verbose Then Console.WriteLine($"[{Db.Name}] rpc {name}: {String.Join(", ", ps.Select(Function(p) $"{p.Key}={p.Value}"))}")
            Dim ok = Engine.CallProc(Db, name, ps, o)
            o.U8(&H79) : o.I32(If(ok, 0, -6)) ' RETURNSTATUS
            o.Done(&HFE, If(ok, 0, 2) Or If(r.Eof(), 0, 1), 0, 0)
        End While
    End Sub

    ' One parameter value: TYPE_INFO then the value, as .NET object (DBNull for NULL).
    Function ReadValue(r As Rd) As Object
        Dim t = r.U8(), len As Integer, scale = 0
        Select Case t
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3A, &H3D, &H3C, &H7A ' fixed-length types
                Dim fixedLen As New Dictionary(Of Integer, Integer) From {{&H30, 1}, {&H32, 1}, {&H34, 2}, {&H38, 4}, {&H7F, 8}, {&H3B, 4}, {&H3E, 8}, {&H3A, 4}, {&H3D, 8}, {&H3C, 8}, {&H7A, 4}}
                Dim nullable As New Dictionary(Of Integer, Integer) From {{&H30, &H26}, {&H32, &H68}, {&H34, &H26}, {&H38, &H26}, {&H7F, &H26}, {&H3B, &H6D}, {&H3E, &H6D}, {&H3A, &H6F}, {&H3D, &H6F}, {&H3C, &H6E}, {&H7A, &H6E}}
                Return Decode(nullable(t), r.Bytes(fixedLen(t)))
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN, BITN, FLTN, DATETIMN, MONEYN, GUIDN
                r.U8()
                len = r.U8()
                Return If(len = 0, DBNull.Value, Decode(t, r.Bytes(len)))
            Case &H6A, &H6C ' DECIMALN, NUMERICN: length, precision, scale; value: length, sign, magnitude
                r.U8() : r.U8() : scale = r.U8()
                len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim sign = r.U8(), m = r.Bytes(len - 1).Concat(New Byte(11) {}).ToArray()
                Return CDbl(New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), sign = 0, CByte(scale)))
            Case &H28, &H29, &H2A, &H2B ' DATE, TIME, DATETIME2, DATETIMEOFFSET: time (by scale) then days since 0001-01-01
                If t <> &H28 Then scale = r.U8()
                len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim b = r.Bytes(len), tl = If(t = &H28, 0, If(scale <= 2, 3, If(scale <= 4, 4, 5)))
                Dim ticks = b.Take(tl).Reverse().Aggregate(0L, Function(a, x) a * 256 + x) * CLng(Math.Pow(10, 7 - scale))
                Dim days = If(t = &H29, 0, b(tl) + b(tl + 1) * 256 + b(tl + 2) * 65536)
                Return New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' (N)VARCHAR, (N)CHAR, VARBINARY, BINARY; 0xFFFF max length = PLP
                Dim max = r.U16()
                If t <> &HA5 AndAlso t <> &HAD Then r.Bytes(5)
                Dim b As Byte()
                If max = &HFFFF Then
                    If r.Bytes(8).All(Function(x) x = 255) Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        len = CInt(r.U32())
                        ms.Write(r.Bytes(len), 0, len)
                    Loop While len > 0
                    b = ms.ToArray()
                Else
                    len = r.U16()
                    If len = &HFFFF Then Return DBNull.Value
                    b = r.Bytes(len)
                End If
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(b)
                If t = &HA7 OrElse t = &HAF Then Return Encoding.GetEncoding(1252).GetString(b)
                Return b
            Case Else
                Throw New NotSupportedException($"parameter type 0x{t:X2} is not supported")
        End Select
    End Function

    Shared Function Decode(t As Integer, b As Byte()) As Object
        Select Case t
            Case &H26 : Return If(b.Length = 1, CLng(b(0)), If(b.Length = 2, CLng(BitConverter.ToInt16(b, 0)), If(b.Length = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6E : Return If(b.Length = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
            Case &H24 : Return New Guid(b).ToString()
            Case Else ' DATETIMN: days since 1900-01-01 and 1/300 s (8 bytes), or days and minutes (4 bytes)
                If b.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
        End Select
    End Function
End Class
