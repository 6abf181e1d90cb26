' SQL Server stand-in: a small replacement for Microsoft SQL Server, for machines where SQL Server cannot be
' installed. It speaks TDS 7.x over TCP (PRELOGIN without TLS, LOGIN7 with SQL logins, SQL batches, RPC of
' sp_executesql and of stored procedures; MARS off) to the managed System.Data.SqlClient (Mono's), and keeps
' each database as one SQLite file <name>.db in the data folder. "master" is virtual (no file).
' Like SQL Server Browser it answers the SSRP instance query on UDP 1434, and like SQL Setup it registers the
' instance name under HKLM\SOFTWARE\[Wow6432Node\]Microsoft\Microsoft SQL Server, value InstalledInstances, in
' Mono's file registry (/etc/mono/registry/LocalMachine/<lower-case key path>/values.xml).
'
' Usage:
'   dotnet run --project stubs/sqlserver -- --port 1433 --data /tmp/sqldata --login agent_user:DB_PASSWORD_PLACEHOLDER
'       [--create autoMinder5=db/autoMinder5.sql]... [--instance SQLEXPRESS] [--verbose]
'   --port N         TCP port, bound on 127.0.0.1 and ::1 only (default 1433)
'   --data DIR       folder of the database files (created if missing)
'   --login U:P      a SQL login and its password (repeatable)
'   --create DB=F    if DB has no file yet: create it and run script F (batches separated by GO lines) (repeatable)
'   --instance NAME  answer SSRP queries for NAME on UDP 127.0.0.1/::1:1434 and register NAME in Mono's registry
'   --verbose        print every batch and RPC
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq

Module Program
    Public Port As Integer = 1433
    Public Instance As String
    Public Verbose As Boolean
    Public Logins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Property ServerName As String
        Get
            Return Environment.MachineName & If(Instance Is Nothing, "", "\" & Instance)
        End Get
    End Property

    Function Main(args As String()) As Integer
        Dim creates As New List(Of String())
        Dim i = 0
        While i < args.Length
            Dim a = args(i), v = If(i + 1 < args.Length, args(i + 1), Nothing)
            i += 2
            Select Case a
                Case "--port" : Port = CInt(v)
                Case "--data" : Engine.DataDir = Path.GetFullPath(v)
                Case "--login" : Logins(v.Split(":"c)(0)) = v.Substring(v.IndexOf(":"c) + 1)
                Case "--create" : creates.Add(v.Split("="c, 2))
                Case "--instance" : Instance = v
                Case "--verbose" : Verbose = True : i -= 1
                Case Else : v = Nothing
            End Select
            If v Is Nothing AndAlso a <> "--verbose" Then
                Console.Error.WriteLine("usage: --port N --data DIR --login USER:PASSWORD [--create DB=SCRIPT]... [--instance NAME] [--verbose]")
                Return 2
            End If
        End While
        If Engine.DataDir Is Nothing Then Console.Error.WriteLine("--data DIR is required") : Return 2
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Directory.CreateDirectory(Engine.DataDir)
        For Each c In creates
            Engine.CreateFromScript(c(0), c(1))
        Next

        Dim listening = 0
        For Each addr In {IPAddress.Loopback, IPAddress.IPv6Loopback}
            Try
                Dim l As New TcpListener(addr, Port)
                l.Start()
                listening += 1
                Start(Sub()
                          Do
                              Dim s = l.AcceptSocket()
                              s.NoDelay = True
                              Start(Sub() Call New TdsConnection(s).Run())
                          Loop
                      End Sub)
                If Instance IsNot Nothing Then
                    Dim u As New UdpClient(New IPEndPoint(addr, 1434))
                    Start(Sub() Browser(u))
                End If
            Catch ex As SocketException
                Console.Error.WriteLine($"cannot listen on {addr}: {ex.Message}")
            End Try
        Next
        If listening = 0 Then Return 1
        If Instance IsNot Nothing Then RegisterInstance(Instance)
        Console.WriteLine($"SQL Server stand-in {ServerName} listening on port {Port}, data in {Engine.DataDir}")
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    Sub Start(work As ThreadStart)
        Dim t As New Thread(work) With {.IsBackground = True}
        t.Start()
    End Sub

    ' SQL Server Browser (MC-SQLR): CLNT_BCAST_EX 0x02 / CLNT_UCAST_EX 0x03 list all instances, CLNT_UCAST_INST 0x04
    ' asks for one by name; the answer is SVR_RESP 0x05, a 16-bit length and "key;value;..." ASCII text.
    Sub Browser(u As UdpClient)
        Do
            Dim ep As IPEndPoint = Nothing
            Dim q As Byte()
            Try
                q = u.Receive(ep)
            Catch ex As SocketException
                Continue Do
            End Try
            If q.Length = 0 OrElse q(0) < 2 OrElse q(0) > 4 Then Continue Do
            If q(0) = 4 AndAlso Not Encoding.ASCII.GetString(q, 1, q.Length - 1).TrimEnd(ChrW(0)).Equals(Instance, StringComparison.OrdinalIgnoreCase) Then Continue Do
            Dim text = $"ServerName;{Environment.MachineName};InstanceName;{Instance};IsClustered;No;Version;15.0.2000.5;tcp;{Port};;"
            Dim b = Encoding.ASCII.GetBytes(text)
            Dim r(b.Length + 2) As Byte
            r(0) = 5 : r(1) = CByte(b.Length And 255) : r(2) = CByte(b.Length >> 8)
            b.CopyTo(r, 3)
            u.Send(r, r.Length, ep)
        Loop
    End Sub

    ' Mono keeps HKEY_LOCAL_MACHINE as one folder per key (names in lower case) with a values.xml such as
    ' <values><value name="InstalledInstances" type="string-array"><string>SQLEXPRESS</string></value></values>.
    Sub RegisterInstance(name As String)
        For Each key In {"software/wow6432node/microsoft/microsoft sql server", "software/microsoft/microsoft sql server"}
            Try
                Dim dir = Path.Combine("/etc/mono/registry/LocalMachine", key)
                Directory.CreateDirectory(dir)
                Dim f = Path.Combine(dir, "values.xml")
                Dim x = If(File.Exists(f), XElement.Load(f), New XElement("values"))
                Dim v = x.Elements("value").FirstOrDefault(Function(e) CStr(e.Attribute("name")) = "InstalledInstances")
                If v Is Nothing Then
                    v = New XElement("value", New XAttribute("name", "InstalledInstances"), New XAttribute("type", "string-array"))
                    x.Add(v)
                End If
                If Not v.Elements("string").Any(Function(e) e.Value.Equals(name, StringComparison.OrdinalIgnoreCase)) Then v.Add(New XElement("string", name))
                File.WriteAllText(f, x.ToString() & vbLf)
            Catch ex As Exception
                Console.Error.WriteLine($"cannot register instance in Mono's registry: {ex.Message}")
            End Try
        Next
    End Sub
End Module
