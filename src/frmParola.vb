Imports System.Data.SqlClient

''' <summary>
''' Password-change dialog that validates its input against the Utilizatori table and stores the new
''' password in its RC4-encrypted form.
''' </summary>
Public Class frmParola

    Private Sub frmParola_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyBase.Dispose()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Prefills the user name and current password from the login form's text boxes, so they need
    ''' not be typed again here.
    ''' </summary>
    Private Sub frmParola_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = frmLogin.TextBox1.Text        'utilizator
        TextBox2.Text = frmLogin.TextBox2.Text        'parola veche

    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure, which restores the arrow
    ''' cursor, shows a message, then focuses and flashes the offending box. The later checks rely
    ''' on the earlier ones having passed, for example that the user exists before the old password
    ''' is checked.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Cursor = Cursors.WaitCursor

        If TextBox1.Text = "" Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi utilizatorul!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox1.Focus()
            FlashTextBox(TextBox1)
            Exit Sub
        End If

        ' Single quotes are doubled because the name is spliced into a literal filter, so O'Neil
        ' becomes O''Neil; a count of 0 means no such user.
        If GetNumarInregistrari("Utilizatori", "Utilizator='" & Replace(TextBox1.Text, "'", "''") & "'") = 0 Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Utilizatorul nu există în baza de date!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox1.Focus()
            FlashTextBox(TextBox1)
            Exit Sub
        End If

        If TextBox2.Text = "" Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi parola veche!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox2.Focus()
            FlashTextBox(TextBox2)
            Exit Sub
        End If

        ' Stored passwords are compared in encrypted form, so the typed old password is encrypted
        ' with the same key before matching. The ciphertext is quote-escaped as well, since it can
        ' contain any character.
        If GetNumarInregistrari("Utilizatori", "Utilizator='" & Replace(TextBox1.Text, "'", "''") & "' AND Parola='" & Replace(autoMinder.Agent.RC4.Encrypt(TextBox2.Text, "ENCRYPTION_KEY_PLACEHOLDER"), "'", "''") & "'") = 0 Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Parola veche este incorectă!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox2.Focus()
            FlashTextBox(TextBox2)
            Exit Sub
        End If

        If TextBox3.Text = "" Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi noua parolă!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox3.Focus()
            FlashTextBox(TextBox3)
            Exit Sub
        End If

        ' The new password is compared with the old one before the confirmation box is checked, so
        ' this message comes first.
        If TextBox3.Text = TextBox2.Text Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Noua parolă trebuie să fie diferită de cea veche!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox3.Focus()
            FlashTextBox(TextBox3)
            Exit Sub
        End If

        If TextBox4.Text = "" Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Confirmaţi noua parolă!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox4.Focus()
            FlashTextBox(TextBox4)
            Exit Sub
        End If

        If TextBox3.Text <> TextBox4.Text Then
            Me.Cursor = Cursors.Arrow
            MsgBox("Parola introdusă pentru confirmare nu corespunde cu cea introdusă!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox4.Focus()
            FlashTextBox(TextBox4)
            Exit Sub
        End If

        ' Both passwords are passed encrypted. SchimbaParola shows its own error message, so a
        ' False result simply ends the click here.
        If Not SchimbaParola(TextBox1.Text, RC4.Encrypt(TextBox2.Text, "ENCRYPTION_KEY_PLACEHOLDER"), RC4.Encrypt(TextBox3.Text, "ENCRYPTION_KEY_PLACEHOLDER")) Then Exit Sub

        MsgBox("Parola a fost schimbată cu succes!", MsgBoxStyle.Information, "autoMinder")

        ' Copies the new plain-text password back into the login form so the next login attempt
        ' uses it.
        frmLogin.TextBox2.Text = TextBox3.Text

        Me.Close()

    End Sub

    ''' <summary>
    ''' Updates only the row whose user and encrypted old password both match, and sets the
    ''' SchimbaParola flag to False. Returns True once the UPDATE runs without an exception, and
    ''' False after showing the error message.
    ''' </summary>
    Private Function SchimbaParola(ByVal sUtilizatorLogin As String, ByVal sParolaVeche As String, ByVal sParolaNoua As String) As Boolean
        Dim sConnectionString As String = My.Settings.autoMinderConnectionString
        Dim connection As SqlConnection
        Dim command As New SqlCommand

        Me.Cursor = Cursors.WaitCursor

        connection = New SqlConnection(sConnectionString)
        Try
            connection.Open()
            command.Connection = connection
            command.CommandText = "UPDATE Utilizatori SET Parola=@Parola, SchimbaParola=@SchimbaParola WHERE Utilizator=@Utilizator AND Parola=@ParolaVeche"
            command.Parameters.Add("@Parola", SqlDbType.VarChar, 250, "Parola")
            command.Parameters("@Parola").Value = sParolaNoua
            command.Parameters.Add("@SchimbaParola", SqlDbType.Bit, 1, "SchimbaParola")
            command.Parameters("@SchimbaParola").Value = False
            ' If(x, "") replaces Nothing with an empty string, because AddWithValue given Nothing
            ' leaves the parameter without a value and the command fails.
            command.Parameters.AddWithValue("@Utilizator", If(sUtilizatorLogin, ""))
            command.Parameters.AddWithValue("@ParolaVeche", If(sParolaVeche, ""))
            command.ExecuteNonQuery()
            SchimbaParola = True

            Me.Cursor = Cursors.Arrow
        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            SchimbaParola = False
            MsgBox("Eroare (SchimbaParola): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, MsgBoxStyle.Exclamation, "autoMinder")
        Finally
            ' Runs on both success and failure, closing the connection and disposing it along with
            ' the command.
            connection.Close()
            connection.Dispose()
            command.Dispose()
        End Try
    End Function
End Class
