Imports System.Diagnostics

''' <summary>
''' The unattended run, started as a scheduler starts it: the program with its one argument, ended
''' by the program itself (End); what it did is read from log.txt beside it and from the mailbox.
''' </summary>
<Collection("UI")>
Public Class UnattendedTests
    Inherits ProgramTest

    ''' <summary>Runs autoMinderAgent.exe with "tip|mod|server|db|user|pass|..." and returns log.txt.</summary>
    Private Shared Function RunAgent(ParamArray fields As String()) As String
        ' The agent writes log.txt beside its executable, in the tests' bin folder; the old log is
        ' deleted first so the text returned comes from this run only.
        Dim folder As String = TestEnv.BinFolder
        Dim log As String = Path.Combine(folder, "log.txt")
        File.Delete(log)
        ' All fields are joined with "|" into one quoted argument, the single argument that starts
        ' the program unattended.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(folder, "autoMinderAgent.exe") & """ """ & String.Join("|", fields) & """") With {.UseShellExecute = False}
        ' A fresh config folder keeps the child process from reading settings saved by earlier
        ' tests.
        start.EnvironmentVariables("XDG_CONFIG_HOME") = TestEnv.NewFolder()
        Using agent As Process = Process.Start(start)
            ' An agent still running after two minutes is killed, and the log then shows how far
            ' it got.
            If Not agent.WaitForExit(120000) Then agent.Kill()
        End Using
        Return File.ReadAllText(log)
    End Function

    Private Shared Function Fields(db As SqlServerStandIn, smtp As SmtpServer, tip As String, mode As String, Optional password As String = "admin", Optional onlyOne As String = "False||") As String()
        Return (tip & "|" & mode & "|" & db.Server & "|autoMinder5|admin|" & password & "|Dispecer|dispecer@example.com|||localhost|" & smtp.Port & "|False|False|||" & onlyOne).Split("|"c)
    End Function

    <Fact>
    Public Sub UnattendedVehicleRunMailsEachDriver()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            Fleet.VehicleWithMistypedDriverAddress(db)
            ' A tax with no payment date set: its section fails for the Dacia.
            db.Exec("INSERT INTO Impozite VALUES (1, 1, 'Primaria', NULL, 10, 0)")
            Dim log As String = RunAgent(Fields(db, smtp, "auto", "email"))
            Assert.Contains("OK: Parola este corectă!", log)
            Assert.Contains("Eroare 'IMPOZIT': " & vbCrLf & vbCrLf & "Dacia Logan (B-01-AAA)", log)
            Assert.Contains("• Autovehicule: 2 alerte depășite / 2 în perioada de notificare", log)
            Assert.Contains("Adresa de e-mail (-) a șoferului 'Ana Ionescu', nu este validă! Mesajul nu a fost transmis!", log)
            ' Three messages were due: one reached the mailbox, while Ana Ionescu's address "-"
            ' and the failure for Dan Pop make the two not sent.
            Assert.Contains("Eroare la expediere către 'Dan Pop'", log)
            Assert.Contains("A fost expediat cu succes, 1 mesaj!", log)
            Assert.Contains("Nu au fost expediate 2 mesaje!", log)
            ' Single() checks that exactly one message reached the mailbox, the one addressed to
            ' the driver with a valid address.
            Dim message As String = Mail.Text(smtp.Messages().Single())
            Assert.Matches("(?m)^To: .*<ion@example.com>", message)
            Assert.Contains("• Polița de asigurări 'RCA' - numărul RCA-1", message)
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedMachineryRunMailsTheAlertsToOneRecipient()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            ' With the flag True, all machinery alerts go in one message to the one address given.
            Dim log As String = RunAgent(Fields(db, smtp, "utilaje", "email", onlyOne:="True|Sef parc|sef@example.com"))
            Assert.Contains("• Utilaje: 1 alerte depășite / 1 în perioada de notificare", log)
            Assert.Contains("Mesajul a  fost expediat cu succes!", log)
            Dim message As String = Mail.Text(smtp.Messages().Single())
            Assert.Matches("(?m)^To: .*<sef@example.com>", message)
            Assert.Contains("Utilaj: CAT-320" & vbCrLf & "Notificări: " & vbCrLf & "• Polița de asigurări 'CASCO utilaj'", message)
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedRunOfAnotherCategoryLogsItsSummary()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            Dim log As String = RunAgent(Fields(db, smtp, "licente", "lista"))
            Assert.Contains("• Licențe: 0 alerte depășite / 1 în perioada de notificare", log)
            Assert.Contains("Acest mod de trimitere notificări nu a fost implementat încă!", log)
        End Using
    End Sub

    <Fact>
    Public Sub UnattendedRunLogsAMissingSmtpHostAndAWrongPassword()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            Dim noHost As String() = Fields(db, smtp, "auto", "email")
            ' With index 10, the SMTP host, blanked, the run is expected to log the error about
            ' the missing server address.
            noHost(10) = ""
            Assert.Contains("EROARE: Nu a fost setată adresa serverului SMTP!", RunAgent(noHost))
            ' Once a real admin user exists, the password given is checked against it, so
            ' "gresita" is refused before any alert list is built and nothing is mailed.
            Fleet.User(db, 1, "admin", "admin", "Administrator", False)
            Dim log As String = RunAgent(Fields(db, smtp, "auto", "email", password:="gresita"))
            Assert.Contains("Parola este incorectă!", log)
            Assert.DoesNotContain("Start întocmire listă alerte", log)
            Assert.Empty(smtp.Messages())
        End Using
    End Sub
End Class
