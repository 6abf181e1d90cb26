Imports autoMinder.Agent

<Collection("UI")>
Public Class EmailTests
    Inherits ProgramTest

    ''' <summary>Saves what the Opțiuni dialog saves, pointing the agent at the test's SMTP server.</summary>
    Private Shared Sub UseMailServer(smtp As SmtpServer)
        ' The settings are written straight to the application's settings store rather than
        ' through the dialog. Authentication and SSL are saved as off, and the port comes from the
        ' given server. No SMTP user name is saved here, so a test that needs one in the status
        ' bar saves it separately.
        Dim s As AppSettings = TestEnv.Settings()
        s.SaveSetting("ExpeditorNume", "Dispecer")
        s.SaveSetting("ExpeditorEmail", "dispecer@example.com")
        s.SaveSetting("AdresaServerSMTP", "localhost")
        s.SaveSetting("PortServerSMTP", smtp.Port.ToString())
        s.SaveSetting("AuthSMTP", "False")
        s.SaveSetting("AutentificareSSL", "False")
        s.SaveSetting("ParolaServerSMTP", RC4.Encrypt("", "<RC4_KEY>"))
    End Sub

    <Fact>
    Public Sub OptionsAreSavedAndShownWhenTheDialogReopens()
        Using db As New SqlServerStandIn()
            Dim shown As New List(Of String)
            ' This handler runs when the Options dialog first opens. It fills every field, ticks
            ' only boxes 1 and 3, and saves with Button1.
            Ui.WhenOpen("frmOptiuni", Sub(f)
                                          Dim o As frmOptiuni = f
                                          o.TextBox1.Text = "Dispecer"
                                          o.TextBox2.Text = "dispecer@example.com"
                                          o.TextBox3.Text = "Sef parc"
                                          o.TextBox4.Text = "sef@example.com"
                                          o.TextBox5.Text = "localhost"
                                          o.TextBox6.Text = "2525"
                                          o.TextBox7.Text = "agent"
                                          o.TextBox8.Text = "s3cret"
                                          o.CheckBox1.Checked = True
                                          o.CheckBox3.Checked = True
                                          o.Button1.PerformClick()
                                      End Sub)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       ' Button7 on the status window is what opens the Options dialog in both
                       ' runs.
                       Program.frmStatus.Button7.PerformClick()
                   End Sub)
            ' This handler is registered only after the first run has finished, and it serves the
            ' second opening of the dialog. It reads back what the dialog now shows.
            Ui.WhenOpen("frmOptiuni", Sub(f)
                                          Dim o As frmOptiuni = f
                                          ' Eight text values followed by four check states as
                                          ' "True"/"False" give twelve entries, in the same order
                                          ' as the expected array below.
                                          shown.AddRange({o.TextBox1.Text, o.TextBox2.Text, o.TextBox3.Text, o.TextBox4.Text, o.TextBox5.Text, o.TextBox6.Text, o.TextBox7.Text, o.TextBox8.Text,
                                                          o.CheckBox1.Checked.ToString(), o.CheckBox2.Checked.ToString(), o.CheckBox3.Checked.ToString(), o.CheckBox4.Checked.ToString()})
                                          ' Button2 is pressed here instead of the Button1 used to
                                          ' save above.
                                          o.Button2.PerformClick()
                                      End Sub)
            Ui.Run(Sub() Program.frmStatus.Button7.PerformClick())
            Assert.Equal({"Dispecer", "dispecer@example.com", "Sef parc", "sef@example.com", "localhost", "2525", "agent", "s3cret", "True", "False", "True", "False"}, shown)
            Dim s As AppSettings = TestEnv.Settings()
            ' DoarAutoActive has no field of its own in the dialog. Its expected "True" can only
            ' come from one of the two boxes ticked before saving.
            Assert.Equal("True", s.GetSetting("DoarAutoActive"))
            ' The password typed into TextBox8 is stored encrypted under ParolaServerSMTP, so it
            ' is decrypted before being compared with "s3cret".
            Assert.Equal("s3cret", RC4.Decrypt(s.GetSetting("ParolaServerSMTP"), "<RC4_KEY_PLACEHOLDER>"))
        End Using
    End Sub

    <Fact>
    Public Sub BothWindowsOpenBeforeOptionsAreSavedAndAskForTheSmtpServer()
        Using db As New SqlServerStandIn()
            Fleet.Insert(db)
            ' One handler serves both notification windows. It fills in the sender, presses
            ' Button4 and then Button1 to send, and closes the window so the run can go on.
            Dim send As Action(Of Form) = Sub(f)
                                              f.Controls.Find("cbExpeditor_Nume", True)(0).Text = "Dispecer"
                                              f.Controls.Find("cbExpeditor_Email", True)(0).Text = "dispecer@example.com"
                                              For Each button As String In {"Button4", "Button1"}
                                                  CType(f.Controls.Find(button, True)(0), Button).PerformClick()
                                              Next
                                              f.Close()
                                          End Sub
            Ui.WhenOpen("frmTrimiteNotificariEMail_Autovehicule", send)
            Ui.WhenOpen("frmTrimiteNotificariEMail_Utilaje", send)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       ' With TabControl1 at index 1, the same Button4 opens the machinery window
                       ' instead of the vehicle one, as the last test also relies on.
                       Program.frmStatus.Button4.PerformClick()
                       Program.frmStatus.TabControl1.SelectedIndex = 1
                       Program.frmStatus.Button4.PerformClick()
                   End Sub)
            Dim noServer As String = "Nu a fost setată adresa serverului SMTP!" & vbCrLf & "Verificaţi setările aplicaţiei (butonul 'Opțiuni')!"
            ' No mail server was saved in this test, so each window reports the missing SMTP
            ' address once. That gives exactly two identical messages.
            Assert.Equal({noServer, noServer}, Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub VehicleAlertsAreMailedToEachCheckedDriver()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            ' A third vehicle is added whose driver's address has no '@'. It yields a row that is
            ' listed but cannot be delivered.
            Fleet.VehicleWithMistypedDriverAddress(db)
            UseMailServer(smtp)
            ' The user name is saved on top of UseMailServer so that the status bar has a user to
            ' show.
            TestEnv.Settings().SaveSetting("UtilizatorServerSMTP", "agent")
            Dim rows As New List(Of String)
            Dim statusBar As String = ""
            Ui.WhenOpen("frmTrimiteNotificariEMail_Autovehicule",
                        Sub(f)
                            Dim m As frmTrimiteNotificariEMail_Autovehicule = f
                            For Each r As DataGridViewRow In m.dgvListaNotificari.Rows
                                ' Each row becomes its first five cells joined by '|': ticked
                                ' flag, plate, driver, driver email and alert count. For example,
                                ' Ion's vehicle has two RCA alerts, one expired and one expiring,
                                ' which gives "…|2".
                                rows.Add(String.Join("|", r.Cells.Cast(Of DataGridViewCell).Take(5).Select(Function(c) c.Value.ToString())))
                            Next
                            ' The status-bar labels and the sender combo are joined with single
                            ' spaces so they can be compared as one string.
                            statusBar = m.ToolStripStatusLabel5.Text & " " & m.ToolStripStatusLabel3.Text & " " & m.cbExpeditor_Nume.Text
                            m.Button4.PerformClick()
                            m.Button1.PerformClick()
                            ' A send that stopped part way leaves the window open.
                            If Not m.IsDisposed Then m.Close()
                        End Sub)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Program.frmStatus.Button4.PerformClick()
                   End Sub)
            ' Every row starts unticked. Ana has no email, so her row shows "-". The inactive Ford
            ' is still listed with its one registration alert.
            Assert.Equal({"False|B-01-AAA|Ion Popescu|ion@example.com|2", "False|B-02-BBB|Ana Ionescu|-|1", "False|B-03-CCC|Dan Pop|dan.example.com|1"}, rows)
            Assert.Equal("Adresă SMTP: localhost (" & smtp.Port & ") Utilizator SMTP: agent Dispecer", statusBar)
            ' The second-to-last message must report a send error raised while the batch was still
            ' going. Only the final summary comes after it.
            Assert.StartsWith("Eroare la expediere:", Ui.Messages(Ui.Messages.Count - 2))
            Assert.Equal("Au fost expediate cu succes, 1 mesaj(e)!" & vbNewLine & "Nu au fost expediate 2 mesaj(e)!", Ui.Messages.Last())
            ' Of three ticked drivers, only Ion's mail reaches the server. It carries both of his
            ' vehicle's RCA policy numbers.
            Dim message As String = Mail.Text(smtp.Messages().Single())
            Assert.Matches("(?m)^To: .*<ion@example.com>", message)
            Assert.Contains("numărul RCA-1", message)
            Assert.Contains("numărul RCA-2", message)
        End Using
    End Sub

    <Fact>
    Public Sub OneChosenRecipientGetsEveryCheckedVehicleAndMistakesAreRefused()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            UseMailServer(smtp)
            Dim contacts As New List(Of String)
            Ui.WhenOpen("frmTrimiteNotificariEMail_Autovehicule",
                        Sub(f)
                            Dim m As frmTrimiteNotificariEMail_Autovehicule = f
                            ' The first send is refused because no driver is ticked. Button4 and
                            ' then Button5 leave nothing ticked again, so after switching to a
                            ' single chosen recipient, the next send is refused for having no
                            ' vehicle.
                            m.Button1.PerformClick()
                            m.Button4.PerformClick()
                            m.Button5.PerformClick()
                            m.chkTrimiteNotificariDestinatar.Checked = True
                            m.Button1.PerformClick()
                            m.Button4.PerformClick()
                            ' With everything ticked, clearing the sender name produces the third
                            ' refusal before any mail is sent.
                            m.cbExpeditor_Nume.Text = ""
                            m.Button1.PerformClick()
                            m.cbExpeditor_Nume.Text = "Dispecer"
                            For Each item As DataRowView In m.cbDestinatar_Nume.Items
                                ' Ana's Email prints as empty, which leaves the trailing space in
                                ' "Ana Ionescu ".
                                contacts.Add(item("NumePrenume").ToString() & " " & item("Email").ToString())
                            Next
                            ' Index 1 is Ion, and choosing him fills the recipient email box with
                            ' his address. That address is the last entry checked in contacts.
                            m.cbDestinatar_Nume.SelectedIndex = 1
                            contacts.Add(m.cbDestinatar_Email.Text)
                            m.Button1.PerformClick()
                        End Sub)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Program.frmStatus.Button4.PerformClick()
                   End Sub)
            Assert.Equal({"Bifați cel puțin un șofer!", "Bifați cel puțin un autovehicul!", "Introduceţi numele expeditorului!", "Mesajul a fost expediat cu succes!"}, Ui.Messages)
            Assert.Equal({"Ana Ionescu ", "Ion Popescu ion@example.com", "ion@example.com"}, contacts)
            ' The one mail goes to the chosen recipient and lists every ticked vehicle, not just
            ' his. Ana's vehicle is shown with "-" for her missing address.
            Dim message As String = Mail.Text(smtp.Messages().Single())
            Assert.Matches("(?m)^To: .*<ion@example.com>", message)
            Assert.Contains("Autovehicul: B-01-AAA, șofer curent: Ion Popescu", message)
            Assert.Contains("Autovehicul: B-02-BBB, șofer curent: Ana Ionescu, adresă de e-mail șofer: -", message)
        End Using
    End Sub

    <Fact>
    Public Sub MachineryAlertsAreMailedToTheRecipient()
        Using db As New SqlServerStandIn(), smtp As New SmtpServer()
            Fleet.Insert(db)
            UseMailServer(smtp)
            Ui.WhenOpen("frmTrimiteNotificariEMail_Utilaje",
                        Sub(f)
                            Dim m As frmTrimiteNotificariEMail_Utilaje = f
                            m.Button4.PerformClick()
                            ' The recipient is typed in directly rather than picked from the list,
                            ' and that is enough for the send to succeed.
                            m.cbDestinatar_Nume.Text = "Sef parc"
                            m.cbDestinatar_Email.Text = "sef@example.com"
                            m.Button1.PerformClick()
                        End Sub)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Program.frmStatus.TabControl1.SelectedIndex = 1
                       Program.frmStatus.Button4.PerformClick()
                   End Sub)
            Assert.Equal({"Mesajul a fost expediat cu succes!"}, Ui.Messages)
            Dim message As String = Mail.Text(smtp.Messages().Single())
            Assert.Matches("(?m)^To: .*<sef@example.com>", message)
            ' The machinery mail names the machine by serial and lists the expired CASCO policy as
            ' a bulleted line.
            Assert.Contains("Utilaj seria: CAT-320", message)
            Assert.Contains("• Polița de asigurări 'CASCO utilaj'", message)
        End Using
    End Sub
End Class
