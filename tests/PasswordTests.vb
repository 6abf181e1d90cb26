Imports autoMinder.Agent

<Collection("UI")>
Public Class PasswordTests
    Inherits ProgramTest

    <Fact>
    Public Sub APasswordThatMustChangeIsChangedAndTheNewOneLogsIn()
        Using db As New SqlServerStandIn()
            ' The last argument, True, marks the user as having to change the password, which is
            ' what brings up frmParola during the login.
            Fleet.User(db, 1, "ion", "vechi", "Administrator", True)
            ' Registered before the login: once the modal frmParola is visible, the answerer timer
            ' fills the new password twice and confirms, since LogIn would otherwise wait on the
            ' dialog.
            Ui.WhenOpen("frmParola", Sub(f)
                                         Dim p As frmParola = f
                                         p.TextBox3.Text = "noua"
                                         p.TextBox4.Text = "noua"
                                         p.Button1.PerformClick()
                                     End Sub)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "ion", "vechi")
                       ' After the change the status window stays hidden and the login window
                       ' holds the new password, so pressing OK below is a second, plain login.
                       Assert.False(Program.frmStatus.Visible)
                       Assert.Equal("noua", Program.frmLogin.TextBox2.Text)
                   End Sub)
            Assert.Equal({"Parola trebuie schimbată!", "Parola a fost schimbată cu succes!"}, Ui.Messages)
            ' The flag is expected to be cleared in the table, which is why the second login does
            ' not open frmParola again.
            Assert.Equal(False, db.Scalar("SELECT SchimbaParola FROM Utilizatori WHERE Utilizator = 'ion'"))
            Ui.Run(Sub()
                       Program.frmLogin.Button1.PerformClick()
                       Assert.True(Program.frmStatus.Visible)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PasswordWindowRefusesEachMistakeWithItsMessage()
        Using db As New SqlServerStandIn()
            Fleet.User(db, 1, "ion", "vechi", "Administrator", True)
            TestEnv.UseDatabase(db)
            Dim refused = Sub(user As String, oldPassword As String, newPassword As String, confirmation As String, message As String)
                              Ui.Messages.Clear()
                              Ui.Run(Sub()
                                         Program.frmParola.Show()
                                         Program.frmParola.TextBox1.Text = user
                                         Program.frmParola.TextBox2.Text = oldPassword
                                         Program.frmParola.TextBox3.Text = newPassword
                                         Program.frmParola.TextBox4.Text = confirmation
                                         Program.frmParola.Button1.PerformClick()
                                     End Sub)
                              Assert.Equal(message, Ui.Messages.Single())
                          End Sub
            refused("nimeni", "vechi", "noua", "noua", "Utilizatorul nu există în baza de date!")
            refused("ion", "gresita", "noua", "noua", "Parola veche este incorectă!")
            refused("ion", "vechi", "vechi", "vechi", "Noua parolă trebuie să fie diferită de cea veche!")
            refused("ion", "vechi", "noua", "alta", "Parola introdusă pentru confirmare nu corespunde cu cea introdusă!")
            ' After all four refusals the stored password is still the encrypted old one, so no
            ' refused case wrote to the table.
            Assert.Equal(RC4.Encrypt("vechi", "ENCRYPTION_KEY_PLACEHOLDER"), db.Scalar("SELECT Parola FROM Utilizatori"))
        End Using
    End Sub
End Class
