''' <summary>
''' Edits the settings that the status window, the e-mail forms and the check-ups read, in the
''' private settings file. Check boxes are saved as "True"/"False"; the SMTP password is saved
''' encrypted, under the key the e-mail forms decrypt it with.
''' </summary>
Public Class frmOptiuni

    ''' <summary>
    ''' The form disposes itself as it closes, so each time it is shown again a new instance is
    ''' needed.
    ''' </summary>
    Private Sub frmOptiuni_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Closes without saving, because only Button1 writes the fields back.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each setting key feeds one fixed control, and Button1_Click writes the same keys from the
    ''' same controls, so renaming a key means changing both methods.
    ''' </summary>
    Private Sub frmOptiuni_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MySettings As New AppSettings(AppSettings.Config.PrivateFile)

        TextBox1.Text = MySettings.GetSetting("ExpeditorNume")
        TextBox2.Text = MySettings.GetSetting("ExpeditorEmail")
        TextBox3.Text = MySettings.GetSetting("CCNume")
        TextBox4.Text = MySettings.GetSetting("CCEmail")
        TextBox5.Text = MySettings.GetSetting("AdresaServerSMTP")
        TextBox6.Text = MySettings.GetSetting("PortServerSMTP")
        TextBox7.Text = MySettings.GetSetting("UtilizatorServerSMTP")
        ' An empty stored password is not decrypted, so the box stays empty.
        If MySettings.GetSetting("ParolaServerSMTP") <> "" Then
            TextBox8.Text = RC4.Decrypt(MySettings.GetSetting("ParolaServerSMTP"), "<RC4_KEY>")
        End If

        ' Only the exact text "True" checks a box, and any other stored value leaves it unchecked.
        CheckBox1.Checked = (MySettings.GetSetting("AuthSMTP") = "True")
        CheckBox2.Checked = (MySettings.GetSetting("AutentificareSSL") = "True")
        CheckBox3.Checked = (MySettings.GetSetting("DoarAutoActive") = "True")
        CheckBox4.Checked = (MySettings.GetSetting("FolosesteLOG") = "True")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim MySettings As New AppSettings(AppSettings.Config.PrivateFile)

        MySettings.SaveSetting("ExpeditorNume", TextBox1.Text)
        MySettings.SaveSetting("ExpeditorEmail", TextBox2.Text)
        MySettings.SaveSetting("CCNume", TextBox3.Text)
        MySettings.SaveSetting("CCEmail", TextBox4.Text)
        MySettings.SaveSetting("AdresaServerSMTP", TextBox5.Text)
        MySettings.SaveSetting("PortServerSMTP", TextBox6.Text)
        MySettings.SaveSetting("UtilizatorServerSMTP", TextBox7.Text)
        ' The key must match the one used in the Load step, or a saved password cannot be read
        ' back.
        MySettings.SaveSetting("ParolaServerSMTP", RC4.Encrypt(TextBox8.Text, "<RC4_KEY>"))

        ' CStr on a Boolean gives "True" or "False", which are the texts the Load step compares
        ' against.
        MySettings.SaveSetting("AuthSMTP", CStr(CheckBox1.Checked))
        MySettings.SaveSetting("AutentificareSSL", CStr(CheckBox2.Checked))
        MySettings.SaveSetting("DoarAutoActive", CStr(CheckBox3.Checked))
        MySettings.SaveSetting("FolosesteLOG", CStr(CheckBox4.Checked))

        Me.Close()
    End Sub
End Class
