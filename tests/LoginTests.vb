Imports System.Diagnostics
Imports autoMinder.Agent

<Collection("UI")>
Public Class LoginTests
    Inherits ProgramTest

    <Fact>
    Public Sub LoginWindowShowsTheSavedSettings()
        ' TestEnv.Settings opens the same private settings file the program reads, and Init has
        ' pointed it at a fresh XDG_CONFIG_HOME folder, so these values are the only saved state
        ' the login window can find.
        Dim s As AppSettings = TestEnv.Settings()
        s.SaveSetting("Server", "fleet-db\FLOTA")
        s.SaveSetting("BazaDeDate", "autoMinderTest")
        s.SaveSetting("Utilizator", "dispecer")
        s.SaveSetting("SalveazaParola", "1")
        ' The saved password goes through RC4 under the program's key; the test expects the window
        ' to turn it back into "secret" because SalveazaParola is "1".
        s.SaveSetting("Parola", RC4.Encrypt("secret", "ENCRYPTION_KEY_PLACEHOLDER"))
        Ui.Run(Sub()
                   Program.frmLogin.Show()
                   Assert.Equal("fleet-db\FLOTA", Program.frmLogin.ComboBox4.Text)
                   Assert.Equal("autoMinderTest", Program.frmLogin.ComboBox3.Text)
                   Assert.Equal("dispecer", Program.frmLogin.TextBox1.Text)
                   Assert.Equal("secret", Program.frmLogin.TextBox2.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub AdminIsAdmittedWhileThereAreNoUsersAndTheSettingsAreSaved()
        Using db As New SqlServerStandIn()
            Ui.Run(Sub()
                       Program.frmLogin.Show()
                       ' CheckBox1 is ticked before the login so that the server, database, user
                       ' and password are written to the settings, which are read back after Run
                       ' returns.
                       Program.frmLogin.CheckBox1.Checked = True
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Assert.True(Program.frmStatus.Visible)
                       Assert.Equal("Utilizator: admin", Program.frmStatus.ToolStripStatusLabel4.Text)
                   End Sub)
            Dim s As AppSettings = TestEnv.Settings()
            Assert.Equal(db.Server, s.GetSetting("Server"))
            ' LogIn always types autoMinder5 into ComboBox3, so that is the database name expected
            ' in the saved settings.
            Assert.Equal("autoMinder5", s.GetSetting("BazaDeDate"))
            Assert.Equal("admin", s.GetSetting("Utilizator"))
            Assert.Equal("admin", RC4.Decrypt(s.GetSetting("Parola"), "ENCRYPTION_KEY_PLACEHOLDER"))
            Assert.Contains(db.Server, autoMinder.Agent.My.MySettings.Default.autoMinderConnectionString)
            ' Ui records the text of every message box it closes; an empty list means the whole
            ' login passed without any dialog.
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub LoginRefusesEachMistakeWithItsMessage()
        Using db As New SqlServerStandIn()
            Fleet.User(db, 1, "ion", "parola1", "Administrator", False)
            Fleet.User(db, 2, "ana", "parola2", "Operator", False)
            ' Each case clears the recorded messages first, so Single() proves exactly one message
            ' box was shown for that mistake, and the status window is then checked to have stayed
            ' hidden.
            Dim refused = Sub(server As String, user As String, password As String, message As String)
                              Ui.Messages.Clear()
                              Ui.Run(Sub() TestEnv.LogIn(server, user, password))
                              Assert.Equal(message, Ui.Messages.Single())
                              Ui.Run(Sub() Assert.False(Program.frmStatus.Visible))
                          End Sub
            refused(db.Server, "", "parola1", "Introduceţi utilizatorul!")
            refused(db.Server, "ion", "", "Introduceţi parola!")
            refused("", "ion", "parola1", "Introduceţi serverul pe care se află baza de date!")
            ' Nothing is expected to listen on port 1 of localhost, so the connection fails before
            ' any user check.
            refused("localhost,1", "ion", "parola1", "Conectarea la server a eşuat!")
            refused(db.Server, "nimeni", "parola1", "Utilizatorul nu există în baza de date!")
            refused(db.Server, "ion", "gresita", "Parola este incorectă!")
            ' A user that exists and gives the right password is still refused when its type is
            ' not Administrator.
            refused(db.Server, "ana", "parola2", "Doar utilizatorii de tip 'Administrator' pot accesa această aplicație!")
            ' With two users in the table, admin/admin is no longer admitted and is reported like
            ' any unknown user.
            refused(db.Server, "admin", "admin", "Utilizatorul nu există în baza de date!")
        End Using
    End Sub

    ''' <summary>Signs this machine's user in to the Kerberos realm that stands in for Windows sign-in, with the stand-in's service key.</summary>
    Private Shared Sub SignIn(db As SqlServerStandIn)
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(TestEnv.RepoRoot, "stubs", "kerberos", "realm.sh") & """ " & db.Port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using realm As Process = Process.Start(start)
            realm.StandardOutput.ReadToEnd()
            realm.WaitForExit()
            Assert.Equal(0, realm.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub DatabasesOfTheServerAreListedWithWindowsSignIn()
        Using db As New SqlServerStandIn("--create Arhiva=""" & Path.Combine(TestEnv.RepoRoot, "db", "autoMinder5.sql") & """")
            SignIn(db)
            Ui.Run(Sub()
                       Program.frmLogin.Show()
                       ' Tab index 1 holds the server box and the buttons that list databases and
                       ' search for servers.
                       Program.frmLogin.TabControl1.SelectedIndex = 1
                       Program.frmLogin.ComboBox4.Text = db.Server
                       Program.frmLogin.Button15.PerformClick()
                       ' ComboBox3 is expected to be bound to rows with a "name" column, in the
                       ' order Arhiva then autoMinder5.
                       Assert.Equal({"Arhiva", "autoMinder5"}, Program.frmLogin.ComboBox3.Items.Cast(Of DataRowView).Select(Function(r) r("name").ToString()))
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutASignInTheDatabaseListShowsTheError()
        Using db As New SqlServerStandIn()
            SignIn(db)
            ' KRB5CCNAME pointing at a file in a new empty folder leaves no ticket cache, even
            ' though SignIn itself succeeded.
            Environment.SetEnvironmentVariable("KRB5CCNAME", "FILE:" & Path.Combine(TestEnv.NewFolder(), "no-ticket"))
            Try
                Ui.Run(Sub()
                           Program.frmLogin.Show()
                           Program.frmLogin.TabControl1.SelectedIndex = 1
                           Program.frmLogin.ComboBox4.Text = db.Server
                           Program.frmLogin.Button15.PerformClick()
                           Assert.Equal(0, Program.frmLogin.ComboBox3.Items.Count)
                       End Sub)
            Finally
                ' Clearing the variable in Finally keeps the empty cache from reaching later tests
                ' in the same process.
                Environment.SetEnvironmentVariable("KRB5CCNAME", Nothing)
            End Try
            ' The answerer timer closed the error box and kept its text, so the message is checked
            ' here, after Run has returned.
            Assert.StartsWith("Cannot authenticate using Kerberos.", Ui.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub SearchFindsTheServerInstancesOfThisMachine()
        Using db As New SqlServerStandIn("--instance AMTEST")
            Ui.Run(Sub()
                       Program.frmLogin.Show()
                       Program.frmLogin.TabControl1.SelectedIndex = 1
                       Program.frmLogin.Button4.PerformClick()
                       Assert.Contains(Environment.MachineName & "\AMTEST", Program.frmLogin.ComboBox4.Items.Cast(Of String))
                   End Sub)
        End Using
    End Sub
End Class
