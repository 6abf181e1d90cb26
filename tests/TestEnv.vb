Imports System.Collections.ObjectModel
Imports System.Reflection

''' <summary>
''' Gives each test a fresh settings folder and runs the program's forms as a start without
''' command-line arguments does (the runner's own arguments are hidden from My.Application).
''' </summary>
Public Module TestEnv
    Public ReadOnly BinFolder As String = Path.GetDirectoryName(GetType(TestEnv).Assembly.Location)
    Public ReadOnly RepoRoot As String = FindRepoRoot()

    Private Function FindRepoRoot() As String
        Dim dir As String = BinFolder
        Do Until File.Exists(Path.Combine(dir, "db", "autoMinder5.sql"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    '''<summary>The program's default form instances (My.Forms), as its own code reaches them.</summary>
    Friend ReadOnly Property Program As autoMinder.Agent.My.MyProject.MyForms
        Get
            Return autoMinder.Agent.My.MyProject.Forms
        End Get
    End Property

    Public Sub Init()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        Ui.Run(Sub() GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
                   .SetValue(autoMinder.Agent.My.MyProject.Application, New ReadOnlyCollection(Of String)(New String() {})))
        autoMinder.Agent.General.bParamStart = False
        ' A fresh start: DoCheckUp_Angajati adds to its counters without resetting them.
        autoMinder.Agent.General.nAngajati_AlerteExpirate = 0
        autoMinder.Agent.General.nAngajati_AlerteInPerioadaNotificare = 0
        Ui.Messages.Clear()
    End Sub

    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "amtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function Settings() As autoMinder.Agent.AppSettings
        Return New autoMinder.Agent.AppSettings(autoMinder.Agent.AppSettings.Config.PrivateFile)
    End Function

    ''' <summary>Points the program's saved connection string at the stand-in's autoMinder5, as a log-in does.</summary>
    Public Sub UseDatabase(sql As SqlServerStandIn)
        autoMinder.Agent.My.MySettings.Default.UserMyconnectionstring = sql.ConnectionString
    End Sub

    '''<summary>Fills the login window as a user does and presses OK (on the UI thread).</summary>
    Public Sub LogIn(server As String, user As String, password As String)
        Program.frmLogin.Show()
        Program.frmLogin.ComboBox4.Text = server
        Program.frmLogin.ComboBox3.Text = "autoMinder5"
        Program.frmLogin.TextBox1.Text = user
        Program.frmLogin.TextBox2.Text = password
        Program.frmLogin.Button1.PerformClick()
    End Sub

    '''<summary>Closes every window the program left open, as its close button does, and disposes the default forms.</summary>
    Public Sub CloseForms()
        Ui.Run(Sub()
                   ' Mono's NotifyIcon does not join the form's components, so a closed form leaves its
                   ' tray icon to a finalizer that would run after the display is gone: disposed here.
                   Dim forms As Object = Program
                   Dim icons = forms.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public).Select(Function(f) f.GetValue(forms)).OfType(Of Form)() _
                                    .Select(Function(f) f.GetType().GetField("_NotifyIcon1", BindingFlags.Instance Or BindingFlags.NonPublic)?.GetValue(f)).OfType(Of NotifyIcon)().ToList()
                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                       If Not f.IsDisposed Then f.Close()
                   Next
                   Program.frmStatus = Nothing
                   Program.frmLogin = Nothing
                   icons.ForEach(Sub(icon) icon.Dispose())
               End Sub)
    End Sub
End Module
