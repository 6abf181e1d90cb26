Imports autoMinder.Agent

<Collection("UI")>
Public Class LoginTests

    Public Sub New()
        TestEnv.Init()
    End Sub

    <Fact>
    Public Sub LoginWindowShowsTheSavedSettings()
        Dim s As AppSettings = TestEnv.Settings()
        s.SaveSetting("Server", "fleet-db\FLOTA")
        s.SaveSetting("BazaDeDate", "autoMinderTest")
        s.SaveSetting("Utilizator", "dispecer")
        s.SaveSetting("SalveazaParola", "1")
        s.SaveSetting("Parola", RC4.Encrypt("secret", "ENCRYPTION_KEY_PLACEHOLDER"))
        Ui.Run(Sub()
                   Program.frmLogin.Show()
                   Assert.Equal("fleet-db\FLOTA", Program.frmLogin.ComboBox4.Text)
                   Assert.Equal("autoMinderTest", Program.frmLogin.ComboBox3.Text)
                   Assert.Equal("dispecer", Program.frmLogin.TextBox1.Text)
                   Assert.Equal("secret", Program.frmLogin.TextBox2.Text)
                   Program.frmLogin.Close()
               End Sub)
    End Sub
End Class
