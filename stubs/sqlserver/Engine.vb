' SQL Server stand-in: the SQL side. Each database is a SQLite file <name>.db in the data folder; T-SQL batches are
' split into statements, given SQLite spellings, run by Microsoft.Data.Sqlite and answered as TDS tokens.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

' An error with a SQL Server error number (a failing SQLite statement gets 102, 207, 208 or 50000).
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Module Engine
    Public DataDir As String
    Const ProcTable = "_standin_procedures" ' CREATE PROCEDURE keeps name, parameter list and body here
    ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ReadOnly IdentityArgs As New Regex("\G\s*\([^)]*\)"), CloseParen As New Regex("\G\s*\)"), SysDb As New Regex("\G\s*\.\s*(dbo)?\s*\.\s*sysdatabases\b", RegexOptions.IgnoreCase)
    ReadOnly Starters As New HashSet(Of String) From {"CREATE", "INSERT", "UPDATE", "DELETE", "DROP", "ALTER", "SET", "USE", "PRINT", "TRUNCATE"}

    Function FindDb(name As String) As String
        Return Directory.GetFiles(DataDir, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).
            FirstOrDefault(Function(n) n.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    Function Open(name As String) As SqliteConnection
        Dim c As New SqliteConnection(If(name Is Nothing, "Data Source=:memory:", "Data Source=" & Path.Combine(DataDir, name & ".db")))
        c.Open()
        ' Only the two-argument form is registered, so a call with SQL Server's optional third
        ' argument (a start position) fails; matching ignores case under any collation.
        c.CreateFunction(Of String, String, Object)("CHARINDEX", Function(a, b) If(a Is Nothing OrElse b Is Nothing, Nothing,
            CObj(If(a = "", 0L, CLng(b.IndexOf(a, StringComparison.OrdinalIgnoreCase) + 1)))), True)
        ' GETDATE gives text cut to whole seconds, where SQL Server returns a datetime value with
        ' fractions of a second.
        c.CreateFunction("GETDATE", Function() Date.Now.ToString("yyyy-MM-dd HH:mm:ss", Inv), False)
        Return c
    End Function

    ' Switches the connection's database ("master" is an empty in-memory database) and reports it to the client.
    Sub Use(db As DbState, name As String, o As Buf)
        ' Switching to "master" opens a new in-memory database each time, so tables made there are
        ' lost once the connection leaves it or closes; SQL Server's master persists.
        Dim c = Open(If(name.Equals("master", StringComparison.OrdinalIgnoreCase), Nothing, name))
        db.Conn?.Dispose()
        o.EnvChange(1, name, db.Name)
        db.Conn = c : db.Name = name
    End Sub

    Sub CreateFromScript(name As String, script As String)
        If FindDb(name) IsNot Nothing Then Console.WriteLine($"database {name} exists; {script} not run") : Return
        Dim db As New DbState, o As New Buf, failed = 0
        Use(db, name, o)
        For Each b In Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If Batch(db, b, Nothing, False, o) IsNot Nothing Then failed += 1
        Next
        db.Conn.Dispose()
        Console.WriteLine($"created database {name} from {script}: {failed} batches failed")
    End Sub

    ' Runs a T-SQL batch statement by statement, writing each result set or row count into o (DONEINPROC tokens
    ' inside an RPC). Stops at the first failing statement: ERROR and DONE with the error bit; returns its message.
    Function Batch(db As DbState, sql As String, prms As IList(Of KeyValuePair(Of String, Object)), inProc As Boolean, o As Buf) As String
        Dim tok = If(inProc, &HFF, &HFD)
        For Each st In Statements(sql)
            Try
                Statement(db, st, prms, tok, o)
            Catch ex As Exception
                Dim msg = Regex.Replace(ex.Message, "^SQLite Error \d+: '(.*)'\.$", "$1", RegexOptions.Singleline)
                Dim num = If(TypeOf ex Is SqlError, CType(ex, SqlError).Number, If(msg.Contains("syntax error"), 102,
                    If(msg.StartsWith("no such table"), 208, If(msg.StartsWith("no such column"), 207, 50000))))
                Console.Error.WriteLine($"[{db.Name}] error {num}: {msg}{vbLf}    in: {st}")
                o.ErrorToken(num, 16, msg)
                o.Done(tok, 3, 0, 0)
                ' Any failing statement ends the batch here, and the statements before it stay
                ' done. SQL Server runs none of a batch with a syntax error (102), and after many
                ' run-time errors, such as a key violation, it goes on with the next statement.
                Return msg
            End Try
        Next
        Return Nothing
    End Function

    Sub Statement(db As DbState, st As String, prms As IList(Of KeyValuePair(Of String, Object)), tok As Integer, o As Buf)
        Dim m = Regex.Match(st, "^(?:CREATE(?:\s+OR\s+ALTER)?|ALTER)\s+PROC(?:EDURE)?\s+(?<n>[^\s(]+)(?<p>.*?)\bAS\b(?<b>.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If m.Success Then
            Exec(db.Conn, $"CREATE TABLE IF NOT EXISTS {ProcTable} (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
            ' INSERT OR REPLACE lets plain CREATE PROCEDURE overwrite an existing procedure and
            ' lets ALTER PROCEDURE create a missing one. SQL Server rejects both cases.
            Exec(db.Conn, $"INSERT OR REPLACE INTO {ProcTable} VALUES (@p0, @p1, @p2)", ProcName(m.Groups("n").Value), m.Groups("p").Value,
                 Regex.Replace(m.Groups("b").Value, "^\s*BEGIN\b(.*)\bEND\s*;?\s*$", "$1", RegexOptions.Singleline Or RegexOptions.IgnoreCase))
            o.Done(tok, 1, 0, 0) : Return
        End If
        Dim words = Regex.Match(st, "^(\w+)\s*\[?(\w*)\]?\s*\[?(\w*)").Groups
        Dim kw = words(1).Value.ToUpperInvariant(), arg = words(2).Value
        ' PRINT sends no informational message, though SQL Server returns its text. SET NOCOUNT ON
        ' changes nothing, so row counts are still sent.
        If kw = "SET" OrElse kw = "PRINT" Then o.Done(tok, 1, 0, 0) : Return ' session options: accepted, no effect
        If kw = "USE" Then
            Dim name = If(arg.Equals("master", StringComparison.OrdinalIgnoreCase), "master", FindDb(arg))
            If name Is Nothing Then Throw New SqlError(911, $"Database '{arg}' does not exist. Make sure that the name is entered correctly.")
            Use(db, name, o) : o.Done(tok, 1, 0, 0) : Return
        End If
        If kw = "CREATE" AndAlso arg.Equals("DATABASE", StringComparison.OrdinalIgnoreCase) Then
            Dim name = words(3).Value
            If FindDb(name) IsNot Nothing OrElse name.Equals("master", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(1801, $"Database '{name}' already exists. Choose a different database name.")
            Open(name).Dispose() : o.Done(tok, 1, 0, 0) : Return
        End If
        If kw = "DROP" AndAlso arg.StartsWith("PROC", StringComparison.OrdinalIgnoreCase) Then
            Exec(db.Conn, $"CREATE TABLE IF NOT EXISTS {ProcTable} (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
            ' Dropping a procedure that does not exist still reports success, where SQL Server
            ' raises error 3701.
            Exec(db.Conn, $"DELETE FROM {ProcTable} WHERE name = @p0", ProcName(words(3).Value)) : o.Done(tok, 1, 0, 0) : Return
        End If
        If st.Contains("temp.sysdatabases") Then SysDatabases(db.Conn)
        Using cmd = db.Conn.CreateCommand()
            cmd.CommandText = st
            ' T-SQL parameters are @names, as in SQLite; bind those the statement uses, matching names without case.
            For Each pn In Regex.Matches(st, "@\w+").Select(Function(x) x.Value).Distinct()
                Dim found = If(prms, {}).Where(Function(p) ("@" & p.Key.TrimStart("@"c)).Equals(pn, StringComparison.OrdinalIgnoreCase)).ToList()
                If found.Count > 0 Then cmd.Parameters.AddWithValue(pn, SqliteValue(found(0).Value))
            Next
            Using rd = cmd.ExecuteReader()
                If rd.FieldCount > 0 Then
                    o.Done(tok, &H11, &HC1, WriteResult(rd, o))
                Else
                    Dim cur = If(kw = "INSERT", &HC3, If(kw = "DELETE", &HC4, If(kw = "UPDATE", &HC5, 0)))
                    o.Done(tok, If(cur = 0, 1, &H11), cur, Math.Max(rd.RecordsAffected, 0))
                End If
            End Using
        End Using
    End Sub

    ' RPC: sp_executesql (statement, parameter declarations, then the parameters) or a procedure kept by
    ' CREATE PROCEDURE, its declared parameters bound by name (or position), defaults where not given.
    Function CallProc(db As DbState, name As String, ps As List(Of KeyValuePair(Of String, Object)), o As Buf) As Boolean
        name = ProcName(name)
        ' The declaration list in ps(1) is not read, and values bind to the statement's @names by
        ' name only. Declared types and OUTPUT have no effect, and unnamed values bind nothing.
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then Return Batch(db, CStr(ps(0).Value), ps.Skip(2).ToList(), True, o) Is Nothing
        Dim body As Object = Nothing, decl As Object = Nothing
        Try
            body = Scalar(db.Conn, $"SELECT body FROM {ProcTable} WHERE name = @p0", name)
            decl = Scalar(db.Conn, $"SELECT params FROM {ProcTable} WHERE name = @p0", name)
        Catch ex As SqliteException
        End Try
        Try
            If body Is Nothing Then Throw New SqlError(2812, $"Could not find stored procedure '{name}'.")
            Dim bound As New List(Of KeyValuePair(Of String, Object)), list = CStr(decl).Trim()
            If list.StartsWith("(") AndAlso list.EndsWith(")") Then list = list.Substring(1, list.Length - 2)
            Dim decls = Regex.Split(list, ",(?![^(]*\))").Where(Function(x) x.Trim() <> "").ToList()
            For k = 0 To decls.Count - 1
                ' OUT and OUTPUT markers are dropped, and no output values go back to the client,
                ' unlike SQL Server.
                Dim dm = Regex.Match(decls(k).Trim(), "^(@\w+)[^=]*?(?:=\s*(.+?))?(?:\s+(?:OUT|OUTPUT|READONLY))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim pn = dm.Groups(1).Value
                Dim given = ps.Where(Function(p) ("@" & p.Key.TrimStart("@"c)).Equals(pn, StringComparison.OrdinalIgnoreCase)).ToList()
                If given.Count = 0 AndAlso k < ps.Count AndAlso ps(k).Key = "" Then given.Add(ps(k))
                If given.Count > 0 Then
                    bound.Add(New KeyValuePair(Of String, Object)(pn, given(0).Value))
                ElseIf dm.Groups(2).Success Then
                    bound.Add(New KeyValuePair(Of String, Object)(pn, Scalar(db.Conn, Statements("SELECT " & dm.Groups(2).Value)(0))))
                Else
                    Throw New SqlError(201, $"Procedure or function '{name}' expects parameter '{pn}', which was not supplied.")
                End If
            Next
            Return Batch(db, CStr(body), bound, True, o) Is Nothing
        Catch ex As SqlError
            Console.Error.WriteLine($"[{db.Name}] error {ex.Number}: {ex.Message}")
            o.ErrorToken(ex.Number, 16, ex.Message, name)
            Return False
        End Try
    End Function

    Function ProcName(n As String) As String
        n = n.Replace("[", "").Replace("]", "")
        Return n.Substring(n.LastIndexOf("."c) + 1)
    End Function

    ' master..sysdatabases as a temporary table: the system databases, then every database file (dbid 5 on).
    Sub SysDatabases(c As SqliteConnection)
        Exec(c, "DROP TABLE IF EXISTS temp.sysdatabases")
        Exec(c, "CREATE TEMP TABLE sysdatabases (dbid INT, name NVARCHAR(128))")
        Dim names = {"master", "tempdb", "model", "msdb"}.Concat(Directory.GetFiles(DataDir, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(x) x)).ToList()
        For k = 0 To names.Count - 1
            ' Each dbid follows the sorted file names at the time of the call, so a new database
            ' file can renumber others; SQL Server keeps a dbid fixed.
            Exec(c, "INSERT INTO temp.sysdatabases VALUES (@p0, @p1)", k + 1, names(k))
        Next
    End Sub

    Sub Exec(c As SqliteConnection, sql As String, ParamArray args As Object())
        Using cmd = Command(c, sql, args)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Function Scalar(c As SqliteConnection, sql As String, ParamArray args As Object()) As Object
        Using cmd = Command(c, sql, args)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Function Command(c As SqliteConnection, sql As String, args As Object()) As SqliteCommand
        Dim cmd = c.CreateCommand()
        cmd.CommandText = sql
        For k = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & k, SqliteValue(args(k)))
        Next
        Return cmd
    End Function

    ' Client values as stored in SQLite: dates as text 'yyyy-MM-dd HH:mm:ss', bits as 1/0, decimals as REAL.
    Function SqliteValue(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Date Then Return CDate(v).ToString(If(CDate(v).Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    ' COLMETADATA and ROW tokens for a result set; returns the row count. Column types come from the declared
    ' type (INT... -> INT4/INT8, BIT, DATE... -> DATETIME, DECIMAL/NUMERIC/FLOAT/REAL/MONEY -> FLT8, else NVARCHAR),
    ' for an expression from its first value; a column with a value that does not convert goes as NVARCHAR.
    ' Kinds: 1 INT4, 2 INT8, 3 BIT, 4 DATETIME, 5 FLT8, 6 NVARCHAR(4000), 7 NVARCHAR(MAX).
    Function WriteResult(rd As SqliteDataReader, o As Buf) As Integer
        Dim n = rd.FieldCount, rows As New List(Of Object()), decl(n - 1) As String, kinds(n - 1) As Integer
        For i = 0 To n - 1 ' declared types, also for an empty result (an expression's may need a row)
            Try
                decl(i) = rd.GetDataTypeName(i)
            Catch
            End Try
        Next
        While rd.Read()
            If rows.Count = 0 Then decl = Enumerable.Range(0, n).Select(Function(i) rd.GetDataTypeName(i)).ToArray()
            Dim v(n - 1) As Object
            rd.GetValues(v)
            rows.Add(v)
        End While
        For i = 0 To n - 1
            Dim col = i, d = If(decl(i), "").ToUpperInvariant(), k = 6
            Dim first = rows.Select(Function(r) r(col)).FirstOrDefault(Function(x) x IsNot DBNull.Value)
            If d = "" OrElse d = "BLOB" Then d = If(TypeOf first Is Long, "INT", If(TypeOf first Is Double, "FLOAT", "TEXT"))
            If d.Contains("INT") Then
                k = If(d.StartsWith("BIG"), 2, 1)
            ElseIf d = "BIT" OrElse d = "BOOLEAN" Then
                k = 3
            ElseIf d.StartsWith("DATE") OrElse d = "SMALLDATETIME" Then
                k = 4
            ElseIf {"DEC", "NUMERIC", "FLOAT", "REAL", "DOUBLE", "MONEY", "SMALLMONEY"}.Any(Function(x) d.StartsWith(x)) Then
                ' Decimal and money columns are sent as 8-byte floats, so the client reads Double
                ' values instead of exact decimals.
                k = 5
            End If
            For Each r In rows
                If r(i) Is DBNull.Value Then Continue For
                Dim c = Conv(r(i), k)
                If c Is Nothing Then k = 6 : Exit For
                If k = 1 AndAlso (c > Integer.MaxValue OrElse c < Integer.MinValue) Then k = 2
            Next
            If k = 6 AndAlso rows.Any(Function(r) r(col) IsNot DBNull.Value AndAlso CStr(Conv(r(col), 6)).Length > 4000) Then k = 7
            kinds(i) = k
        Next
        o.U8(&H81) : o.U16(n)
        For i = 0 To n - 1
            o.U32(0) : o.U16(1) ' user type; flags: nullable
            Select Case kinds(i)
                Case 1, 2 : o.U8(&H26) : o.U8(If(kinds(i) = 1, 4, 8))
                Case 3 : o.U8(&H68) : o.U8(1)
                Case 4 : o.U8(&H6F) : o.U8(8)
                Case 5 : o.U8(&H6D) : o.U8(8)
                Case Else : o.U8(&HE7) : o.U16(If(kinds(i) = 6, 8000, &HFFFF)) : o.Raw(TdsConnection.Collation)
            End Select
            o.BVar(rd.GetName(i))
        Next
        For Each r In rows
            o.U8(&HD1)
            For i = 0 To n - 1
                Dim v = If(r(i) Is DBNull.Value, Nothing, Conv(r(i), kinds(i)))
                Select Case kinds(i)
                    Case 1 : If v Is Nothing Then o.U8(0) Else o.U8(4) : o.I32(CInt(v))
                    Case 2 : If v Is Nothing Then o.U8(0) Else o.U8(8) : o.I64(CLng(v))
                    Case 3 : If v Is Nothing Then o.U8(0) Else o.U8(1) : o.U8(If(CBool(v), 1, 0))
                    Case 5 : If v Is Nothing Then o.U8(0) Else o.U8(8) : o.Raw(BitConverter.GetBytes(CDbl(v)))
                    Case 4
                        If v Is Nothing Then o.U8(0) : Continue For
                        Dim d As Date = v, days = (d.Date - New Date(1900, 1, 1)).Days, ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                        If ticks >= 25920000 Then days += 1 : ticks = 0
                        o.U8(8) : o.I32(days) : o.U32(ticks)
                    Case 6
                        If v Is Nothing Then o.U16(&HFFFF) : Continue For
                        Dim b = Encoding.Unicode.GetBytes(CStr(v))
                        o.U16(b.Length) : o.Raw(b)
                    Case 7 ' PLP: total length, one chunk, terminator
                        If v Is Nothing Then o.I64(-1) : Continue For
                        Dim b = Encoding.Unicode.GetBytes(CStr(v))
                        o.I64(b.Length)
                        If b.Length > 0 Then o.U32(b.Length) : o.Raw(b)
                        o.U32(0)
                End Select
            Next
        Next
        Return rows.Count
    End Function

    ' A SQLite value as the kind's .NET value, or Nothing when it does not convert.
    Function Conv(v As Object, kind As Integer) As Object
        Try
            Select Case kind
                Case 1, 2 : Return Convert.ToInt64(v, Inv)
                Case 3
                    Dim l As Long
                    If TypeOf v Is String AndAlso Not Long.TryParse(v, l) Then Return Boolean.Parse(CStr(v).Trim())
                    Return Convert.ToInt64(v, Inv) <> 0
                Case 4
                    Dim d = If(TypeOf v Is String, Date.Parse(v, Inv, DateTimeStyles.AllowWhiteSpaces), Nothing)
                    Return If(d.Year < 1753, Nothing, CObj(d))
                Case 5 : Return Convert.ToDouble(v, Inv)
                Case Else : Return If(TypeOf v Is Byte(), "0x" & Convert.ToHexString(v), Convert.ToString(v, Inv))
            End Select
        Catch
            Return Nothing
        End Try
    End Function

    ' Splits a batch into statements, at ';' and where a statement keyword starts a new statement (T-SQL needs no
    ' ';'), and gives T-SQL spellings their SQLite form outside strings and comments: N'..' -> '..', ISNULL ->
    ' IFNULL, IDENTITY(n,m), CLUSTERED and dbo. prefixes dropped, (MAX) -> a number, master..sysdatabases ->
    ' temp.sysdatabases. CREATE PROCEDURE takes the rest of the batch as its body, as in T-SQL.
    Function Statements(sql As String) As List(Of String)
        Dim list As New List(Of String), sb As New StringBuilder, depth = 0, i = 0, head As New List(Of String)
        Dim flush = Sub()
                        If sb.ToString().Trim() <> "" Then list.Add(sb.ToString().Trim())
                        sb.Clear() : head.Clear()
                    End Sub
        While i < sql.Length
            Dim c = sql(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim q = If(c = "["c, "]"c, c), j = i + 1
                Do While j < sql.Length
                    If sql(j) = q Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = q Then j += 1 Else Exit Do
                    End If
                    j += 1
                Loop
                Dim quoted = sql.Substring(i, Math.Min(j + 1, sql.Length) - i)
                i = j + 1
                If quoted.Equals("[dbo]", StringComparison.OrdinalIgnoreCase) AndAlso i < sql.Length AndAlso sql(i) = "."c Then i += 1 : Continue While
                If head.Count < 4 AndAlso c = "["c Then head.Add(quoted.ToUpperInvariant())
                sb.Append(quoted) : Continue While
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                i = sql.IndexOf(vbLf, i) : If i < 0 Then i = sql.Length
                sb.Append(" "c) : Continue While
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                i = sql.IndexOf("*/", i + 2) : i = If(i < 0, sql.Length, i + 2)
                sb.Append(" "c) : Continue While
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j = i
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                    j += 1
                End While
                Dim w = sql.Substring(i, j - i), u = w.ToUpperInvariant(), nx = If(j < sql.Length, sql(j), " "c)
                i = j
                If u = "N" AndAlso nx = "'"c OrElse u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then Continue While
                If u = "DBO" AndAlso nx = "."c Then i += 1 : Continue While
                If u = "IDENTITY" Then i += IdentityArgs.Match(sql, i).Length : Continue While
                If u = "ISNULL" Then w = "IFNULL"
                If u = "MAX" AndAlso sb.ToString().TrimEnd().EndsWith("(") AndAlso CloseParen.IsMatch(sql, i) Then w = "2147483647"
                Dim sys = If(u = "MASTER", SysDb.Match(sql, i), Nothing)
                If sys IsNot Nothing AndAlso sys.Success Then w = "temp.sysdatabases" : i += sys.Length
                If depth = 0 AndAlso Starters.Contains(u) AndAlso head.Count > 0 AndAlso Not (u = "SET" AndAlso head(0) = "UPDATE") AndAlso
                    Not (u = "ALTER" AndAlso head.Last() = "OR") Then flush()
                sb.Append(w)
                If head.Count < 4 Then
                    head.Add(u)
                    If Regex.IsMatch(String.Join(" ", head), "^(CREATE (OR ALTER )?|ALTER )PROC(EDURE)?$") Then sb.Append(sql.Substring(i)) : i = sql.Length
                End If
                Continue While
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf c = ";"c AndAlso depth = 0 Then
                flush() : i += 1 : Continue While
            End If
            sb.Append(c) : i += 1
        End While
        flush()
        Return list
    End Function
End Module
