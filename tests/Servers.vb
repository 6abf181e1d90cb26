Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The servers a test needs, each started on a free port with a fresh folder and stopped at the
''' end: the SQL Server stand-in (database autoMinder5 made from db/autoMinder5.sql) and Debian's
''' aiosmtpd, which drops each message it receives as a file in its mailbox folder.
''' </summary>
Public MustInherit Class TestServer
    Implements IDisposable
    Public ReadOnly Port As Integer = FreePort()
    Protected ServerProcess As Process

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Protected Sub Launch(fileName As String, arguments As String)
        ServerProcess = Process.Start(New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        AddHandler ServerProcess.OutputDataReceived, AddressOf Discard
        AddHandler ServerProcess.ErrorDataReceived, AddressOf Discard
        ServerProcess.BeginOutputReadLine()
        ServerProcess.BeginErrorReadLine()
        Dim until As Date = Now.AddSeconds(30)
        Do
            Try
                Using c As New TcpClient("localhost", Port)
                    Exit Sub
                End Using
            Catch ex As SocketException
                If ServerProcess.HasExited OrElse Now > until Then Throw New Exception(fileName & " did not start")
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Private Sub Discard(sender As Object, e As DataReceivedEventArgs)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not ServerProcess.HasExited Then ServerProcess.Kill()
        ServerProcess.WaitForExit()
    End Sub
End Class

Public Class SqlServerStandIn
    Inherits TestServer
    Public Const Login As String = "agent_user"
    Public Const Password As String = "DB_PASSWORD_PLACEHOLDER"
    Public ReadOnly DataFolder As String = TestEnv.NewFolder()

    Public Sub New(Optional extraArguments As String = "")
        Launch("dotnet", String.Format("""{0}"" --port {1} --data ""{2}"" --login {3}:{4} --create autoMinder5=""{5}"" {6}",
                                       Path.Combine(TestEnv.RepoRoot, "stubs", "sqlserver", "bin", "Debug", "net10.0", "SqlServerStandIn.dll"),
                                       Port, DataFolder, Login, Password, Path.Combine(TestEnv.RepoRoot, "db", "autoMinder5.sql"), extraArguments))
    End Sub

    ''' <summary>The server name as a user types it in the login window.</summary>
    Public ReadOnly Property Server As String
        Get
            Return "localhost," & Port
        End Get
    End Property

    ''' <summary>The agent's own connection string to autoMinder5 on this server.</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return String.Format("Data Source={0};Initial Catalog=autoMinder5;User Id={1};Password={2};MultipleActiveResultSets=True", Server, Login, Password)
        End Get
    End Property

    ''' <summary>Runs one statement with @p0, @p1... bound to the values given.</summary>
    Public Sub Exec(sql As String, ParamArray values As Object())
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The established TCP connections to this server's port, from /proc/net/tcp and tcp6.</summary>
    Public Function OpenConnections() As Integer
        Dim remote As String = ":" & Port.ToString("X4")
        Return {"/proc/net/tcp", "/proc/net/tcp6"}.SelectMany(Function(f) File.ReadAllLines(f).Skip(1)) _
                   .Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)) _
                   .Count(Function(c) c(2).EndsWith(remote) AndAlso c(3) = "01")
    End Function

    Public Function Scalar(sql As String) As Object
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class

Public Class SmtpServer
    Inherits TestServer
    Public ReadOnly Mailbox As String = Path.Combine(TestEnv.NewFolder(), "mailbox")

    Public Sub New()
        Launch("/usr/bin/python3", String.Format("-m aiosmtpd -n -l localhost:{0} -c aiosmtpd.handlers.Mailbox ""{1}""", Port, Mailbox))
    End Sub

    ''' <summary>The messages received so far, each as its raw text.</summary>
    Public Function Messages() As List(Of String)
        Dim folder As String = Path.Combine(Mailbox, "new")
        If Not Directory.Exists(folder) Then Return New List(Of String)
        Return Directory.GetFiles(folder).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function
End Class
