Imports System.Data.SqlClient
Imports System.Threading

Public Class frmLogin
    ''' <summary>
    ''' Field holding the named mutex taken in frmLogin_Load for as long as this form lives, so a
    ''' second launch of the agent finds it taken and exits.
    ''' </summary>
    Dim objMutex As Mutex

    ''' <summary>
    ''' Closes the login form; FormClosing then disposes it.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub frmLogin_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Runs before frmLogin_Shown and sets up both start modes. Any command-line argument sets the
    ''' shared bParamStart flag, and every later step branches on it. In parameter mode all settings
    ''' come from the first argument and nothing is shown to the user. In interactive mode the
    ''' fields are filled from the private settings file. Either way, a second running instance ends
    ''' the process before anything else happens.
    ''' </summary>
    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If My.Application.CommandLineArgs.Count > 0 Then bParamStart = True : LogIt("Start parametrizat")

        ' WaitOne with a zero timeout only tests the mutex and returns at once. False means
        ' another process holds "autoMinder.Agent", so this one releases its handle and terminates
        ' with End. It logs the reason in parameter mode and shows a message box otherwise.
        objMutex = New System.Threading.Mutex(False, "autoMinder.Agent")
        If objMutex.WaitOne(0, False) = False Then
            objMutex.Close()
            objMutex = Nothing
            If bParamStart Then LogIt("O altă instanță a aplicației rulează deja!") : End
            MessageBox.Show("O altă instanță a aplicației rulează deja!") : End
        End If

        Dim myVersion As Version = Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Label3.Text = "v" & myVersion.Major & "." & myVersion.Minor & "." & myVersion.Build & "." & myVersion.Revision

        If bParamStart = False Then
            NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            NotifyIcon1.BalloonTipText = "Vă rog așteptați! În curs de inițializare..."
            NotifyIcon1.ShowBalloonTip(500)
        Else
            LogIt("Început inițializare...")
        End If

        ' Settings object over the private file; it is only read in interactive mode, since
        ' parameter mode jumps to Skip first.
        Dim MySettings As New AppSettings(AppSettings.Config.PrivateFile)

        If bParamStart = True Then
            ' The first argument must hold at least 19 pipe-separated fields in fixed order
            ' (indices 0 to 18); fewer fields raise an index error here. Fields 12, 13 and 16 go
            ' through CBool, so they must be "True"/"False" or numeric text such as "1" or "0".
            ' The fields fill shared variables that frmLogin_Shown and later forms read.
            Dim strArgs() As String = Split(My.Application.CommandLineArgs(0), "|")
            sTipNotificari = strArgs(0)
            sModTrimitereNotificari = strArgs(1)
            sServer = strArgs(2)
            sDatabase = strArgs(3)
            sUsername = strArgs(4)
            sPassword = strArgs(5)
            sFROM_Name = strArgs(6)
            sFROM_Email = strArgs(7)
            sCC_Name = strArgs(8)
            sCC_Email = strArgs(9)
            sSMTPHost = strArgs(10)
            sSMTPPort = strArgs(11)
            bAuthSMTP = CBool(strArgs(12))
            bSMTPServerSSLAuthenitification = CBool(strArgs(13))
            sSMTPUser = strArgs(14)
            sSMTPPass = strArgs(15)
            bOnlyOne = CBool(strArgs(16))
            sOnlyOne_Name = strArgs(17)
            sOnlyOne_Email = strArgs(18)

            ' Both passwords are logged as asterisks while every other parameter is written as
            ' received.
            LogIt("Parametri:")
            LogIt("• Tip notificari: " & sTipNotificari)
            LogIt("• Mod trimitere notificari: " & sModTrimitereNotificari)
            LogIt("• Server: " & sServer)
            LogIt("• Database: " & sDatabase)
            LogIt("• Username: " & sUsername)
            LogIt("• Password: ********")
            LogIt("• FROM Name: " & sFROM_Name)
            LogIt("• FROM E-mail: " & sFROM_Email)
            LogIt("• CC Name: " & sCC_Name)
            LogIt("• CC E-mail: " & sCC_Email)
            LogIt("• SMTP Host: " & sSMTPHost)
            LogIt("• SMTP Port: " & sSMTPPort)
            LogIt("• Autentificare SMTP: " & bAuthSMTP.ToString)
            LogIt("• SMTP Server SSL Authenitification: " & bSMTPServerSSLAuthenitification)
            LogIt("• SMTP User: " & sSMTPUser)
            LogIt("• SMTP Password: ********")
            LogIt("• Trimite doar la o adresa de e-mail: " & bOnlyOne.ToString)
            LogIt("• Trimite doar la o adresa de e-mail - Name: " & sOnlyOne_Name)
            LogIt("• Trimite doar la o adresa de e-mail - E-mail: " & sOnlyOne_Email)

            ' Skips filling the form controls, which parameter mode never shows.
            GoTo Skip
        End If

        ' Empty settings fall back to defaults: the local SQLEXPRESS instance and the autoMinder5
        ' database.
        If MySettings.GetSetting("Server") = "" Then
            ComboBox4.Text = ".\SQLEXPRESS"
        Else
            ComboBox4.Text = MySettings.GetSetting("Server")
        End If

        If MySettings.GetSetting("BazaDeDate") = "" Then
            ComboBox3.Text = "autoMinder5"
        Else
            ComboBox3.Text = MySettings.GetSetting("BazaDeDate")
        End If

        ' SalveazaParola is stored as "0" or "1" by Button1_Click, so CBool turns "1" into True; a
        ' missing value leaves the box unchecked.
        If MySettings.GetSetting("SalveazaParola") = "" Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = CBool(MySettings.GetSetting("SalveazaParola"))
        End If

        TextBox1.Text = MySettings.GetSetting("Utilizator")

        ' A stored password is decrypted into the box only while "save password" is checked.
        ' Button1_Click writes Parola only when the box is checked, so an older stored value stays
        ' in the file but is ignored here.
        If CheckBox1.Checked = True Then
            If MySettings.GetSetting("Parola") <> "" Then
                TextBox2.Text = RC4.Decrypt(MySettings.GetSetting("Parola"), "ENCRYPTION_KEY_PLACEHOLDER")
            End If
        End If
Skip:
    End Sub

    ''' <summary>
    ''' Interactive login. Checks for empty fields in on-screen order (user and password on tab 0,
    ''' server and database on tab 1) and then tests the connection. Next it checks the credentials
    ''' against the Utilizatori table, saves the choices and opens frmStatus. Each failure restores
    ''' the cursor, selects the right tab, focuses and flashes the field, and leaves the form open
    ''' for another attempt.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Cursor = Cursors.WaitCursor

        If TextBox1.Text = "" Then
            TabControl1.SelectTab(0)
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi utilizatorul!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox1.Focus()
            FlashTextBox(TextBox1)
            Exit Sub
        End If

        If TextBox2.Text = "" Then
            TabControl1.SelectTab(0)
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi parola!", MsgBoxStyle.Exclamation, "autoMinder")
            TextBox2.Focus()
            FlashTextBox(TextBox2)
            Exit Sub
        End If

        If ComboBox4.Text = "" Then
            TabControl1.SelectTab(1)
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi serverul pe care se află baza de date!", MsgBoxStyle.Exclamation, "autoMinder")
            ComboBox4.Focus()
            FlashComboBox(ComboBox4)
            Exit Sub
        End If

        If ComboBox3.Text = "" Then
            TabControl1.SelectTab(1)
            Me.Cursor = Cursors.Arrow
            MsgBox("Introduceţi denumirea bazei de date!", MsgBoxStyle.Exclamation, "autoMinder")
            ComboBox3.Focus()
            FlashComboBox(ComboBox3)
            Exit Sub
        End If

        Dim sConnectionString As String = ""
        Dim MySettings As New AppSettings(AppSettings.Config.PrivateFile)

        ' The connection always uses the fixed agent_user account; the typed user name and
        ' password are checked against table rows, not used as SQL Server credentials.
        sConnectionString = "Data Source=" & ComboBox4.Text & ";Initial Catalog=" & ComboBox3.Text & ";User Id=agent_user;Password=DB_PASSWORD_PLACEHOLDER;MultipleActiveResultSets=True"

        ' The string is stored in application settings before the test below, so it is saved even
        ' when the connection then fails. Later queries run by GetNumarInregistrari and
        ' GetSelectValue_String are expected to go through this setting.
        My.Settings.UserMyconnectionstring = sConnectionString
        My.Settings.Save()

        Dim oConnection As SqlConnection
        oConnection = New SqlConnection(sConnectionString)
        ' Opening the connection only proves the server and database can be reached; Finally
        ' closes it on success and on failure alike.
        Try
            oConnection.Open()
        Catch ex As SqlException
            Me.Cursor = Cursors.Arrow
            MsgBox("Conectarea la server a eşuat!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        Finally
            oConnection.Close()
            oConnection.Dispose()
        End Try

        ' Doubling single quotes keeps the name a valid SQL string literal; for example, O'Neil
        ' becomes O''Neil.
        Dim sUtilizator As String = Replace(TextBox1.Text, "'", "''")

        ' A non-zero result for the table with no condition takes the normal path of checks
        ' against stored rows. Zero means no users exist yet, and the Else branch accepts only the
        ' built-in admin/admin pair.
        If GetNumarInregistrari("Utilizatori", "") <> 0 Then
            If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "'") = 0 Then
                TabControl1.SelectTab(0)
                Me.Cursor = Cursors.Arrow
                MsgBox("Utilizatorul nu există în baza de date!", MsgBoxStyle.Exclamation, "autoMinder")
                TextBox1.Focus()
                FlashTextBox(TextBox1)
                Exit Sub
            End If

            ' The typed password is encrypted with the same key used to store it and compared as
            ' text with the Parola column, so the encryption must give the same output for the
            ' same input.
            If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "' AND Parola='" & RC4.Encrypt(TextBox2.Text, "ENCRYPTION_KEY_PLACEHOLDER") & "'") = 0 Then
                TabControl1.SelectTab(0)
                Me.Cursor = Cursors.Arrow
                MsgBox("Parola este incorectă!", MsgBoxStyle.Exclamation, "autoMinder")
                TextBox2.Focus()
                FlashTextBox(TextBox2)
                Exit Sub
            End If

            ' And evaluates both sides, so the type query runs even for "admin". The user is
            ' rejected only when the name is not "admin" and the stored type is not
            ' "Administrator", so "admin" gets in whatever its type.
            If TextBox1.Text <> "admin" And GetSelectValue_String("SELECT TipUtilizator FROM Utilizatori WHERE Utilizator='" & sUtilizator & "'") <> "Administrator" Then
                TabControl1.SelectTab(0)
                Me.Cursor = Cursors.Arrow
                MsgBox("Doar utilizatorii de tip 'Administrator' pot accesa această aplicație!", MsgBoxStyle.Exclamation, "autoMinder")
                TextBox1.Focus()
                FlashTextBox(TextBox1)
                Exit Sub
            End If

            ' A user flagged to change the password gets the modal change dialog, and the login
            ' stops there; Login must be pressed again afterwards.
            If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "' AND SchimbaParola=1") <> 0 Then
                Me.Cursor = Cursors.Arrow
                MsgBox("Parola trebuie schimbată!", MsgBoxStyle.Exclamation, "autoMinder")
                frmParola.ShowDialog()
                Exit Sub
            End If
        Else
            If TextBox1.Text <> "admin" Then
                TabControl1.SelectTab(0)
                Me.Cursor = Cursors.Arrow
                MsgBox("Utilizatorul nu există în baza de date!", MsgBoxStyle.Exclamation, "autoMinder")
                TextBox1.Focus()
                FlashTextBox(TextBox1)
                Exit Sub
            End If

            If TextBox2.Text <> "admin" Then
                TabControl1.SelectTab(0)
                Me.Cursor = Cursors.Arrow
                MsgBox("Utilizatorul nu există în baza de date!", MsgBoxStyle.Exclamation, "autoMinder")
                TextBox1.Focus()
                FlashTextBox(TextBox1)
                Exit Sub
            End If
        End If

        ' CheckState becomes its number, giving "1" for checked and "0" for unchecked, which
        ' frmLogin_Load reads back with CBool.
        MySettings.SaveSetting("SalveazaParola", CStr(CInt(CheckBox1.CheckState)))

        MySettings.SaveSetting("Server", ComboBox4.Text)
        MySettings.SaveSetting("BazaDeDate", ComboBox3.Text)
        MySettings.SaveSetting("Utilizator", TextBox1.Text)

        If CheckBox1.Checked = True Then
            MySettings.SaveSetting("Parola", RC4.Encrypt(TextBox2.Text, "ENCRYPTION_KEY_PLACEHOLDER"))
        End If

        ' The full connection string, including the agent_user password, is kept encrypted in the
        ' private settings file.
        MySettings.SaveSetting("StringConnectare", RC4.Encrypt(sConnectionString, "ENCRYPTION_KEY_PLACEHOLDER"))

        Me.Cursor = Cursors.Arrow
        ' frmStatus is shown while this form stays open.
        frmStatus.Show()
    End Sub

    ''' <summary>
    ''' Lists locally installed SQL Server instances from the InstalledInstances registry value.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Me.Cursor = Cursors.WaitCursor

        ComboBox4.Items.Clear()

        Dim sPath As String = "SOFTWARE\Microsoft\Microsoft SQL Server"

        ' An 8-byte IntPtr means a 64-bit process, so the path is switched to the Wow6432Node
        ' branch.
        If IntPtr.Size = 8 Then 'if we are running in 64bit mode
            sPath = "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server"
        End If

        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sPath)
        Dim instances() As String = Nothing
        ' A missing key or a value that is not a string array leaves instances as Nothing, and the
        ' list stays empty.
        If reg IsNot Nothing Then instances = TryCast(reg.GetValue("InstalledInstances"), String()) : reg.Close()

        If instances IsNot Nothing AndAlso instances.GetUpperBound(0) >= 0 Then
            For Each instance As String In instances
                ' The default instance is reached by the machine name alone; named instances need
                ' "machine\instance", e.g. SQLEXPRESS on PC1 gives "PC1\SQLEXPRESS".
                If instance = "MSSQLSERVER" Then
                    ComboBox4.Items.Add(Environment.MachineName)
                Else
                    ComboBox4.Items.Add(Environment.MachineName & "\" & instance)
                End If
            Next
        End If

        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Fills the database list for the server in ComboBox4; ComboBox4_SelectedIndexChanged runs the
    ''' same code when a server is picked from the list.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        Dim MyConnectionString As String
        Dim oCN As SqlConnection = Nothing
        ' Uses the Windows account (integrated security) and no initial catalog, unlike the
        ' agent_user connection used for login.
        MyConnectionString = "Data Source=" & ComboBox4.Text & ";Initial Catalog=;Integrated Security=True"

        Try
            Me.Cursor = Cursors.WaitCursor
            oCN = New SqlConnection(MyConnectionString)
            oCN.Open()

            ' dbid above 4 leaves out the system databases master, tempdb, model and msdb.
            Dim sSQL As String = "SELECT name FROM master..sysdatabases WHERE dbid>4"
            Dim oCmd As New SqlCommand(sSQL, oCN)

            Dim oDA As New SqlDataAdapter(oCmd)
            Dim oDT As New DataTable
            Dim oDV As DataView

            oDA.Fill(oDT)
            ' The view sorts names alphabetically before binding, and binding replaces whatever
            ' was typed in ComboBox3.
            oDV = New DataView(oDT, "", "name ASC", DataViewRowState.OriginalRows)

            With ComboBox3
                .DataSource = oDV
                .DisplayMember = "name"
            End With

            Me.Cursor = Cursors.Arrow

        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            MessageBox.Show(ex.Message)
        Finally
            If oCN IsNot Nothing Then oCN.Close()
        End Try
    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        Dim MyConnectionString As String
        Dim oCN As SqlConnection = Nothing
        MyConnectionString = "Data Source=" & ComboBox4.Text & ";Initial Catalog=;Integrated Security=True"

        Try
            Me.Cursor = Cursors.WaitCursor
            oCN = New SqlConnection(MyConnectionString)
            oCN.Open()

            Dim sSQL As String = "SELECT name FROM master..sysdatabases WHERE dbid>4"
            Dim oCmd As New SqlCommand(sSQL, oCN)

            Dim oDA As New SqlDataAdapter(oCmd)
            Dim oDT As New DataTable
            Dim oDV As DataView

            oDA.Fill(oDT)
            oDV = New DataView(oDT, "", "name ASC", DataViewRowState.OriginalRows)

            With ComboBox3
                .DataSource = oDV
                .DisplayMember = "name"
            End With

            Me.Cursor = Cursors.Arrow

        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            MessageBox.Show(ex.Message)
        Finally
            If oCN IsNot Nothing Then oCN.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs after frmLogin_Load, when the parameters are already parsed. In parameter mode it does
    ''' the same checks as Button1_Click, using the parsed values. Each failure is logged and ends
    ''' the whole process with End instead of showing a dialog. Success opens frmStatus with no user
    ''' action. In interactive mode it only puts the cursor in the user name box.
    ''' </summary>
    Private Sub frmLogin_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If bParamStart = True Then
            Dim sConnectionString As String = ""

            sConnectionString = "Data Source=" & sServer & ";Initial Catalog=" & sDatabase & ";User Id=agent_user;Password=DB_PASSWORD_PLACEHOLDER;MultipleActiveResultSets=True"
            ' Only the server and database are logged; the full string, which carries the
            ' agent_user password, is not.
            LogIt("Connection string: Data Source=" & sServer & ";Initial Catalog=" & sDatabase)

            My.Settings.UserMyconnectionstring = sConnectionString
            My.Settings.Save()

            Dim oConnection As SqlConnection
            oConnection = New SqlConnection(sConnectionString)
            ' A failed test ends the process straight away; the Finally block's close and dispose
            ' of the connection may not get to run.
            Try
                oConnection.Open()
                LogIt("Test conectare la server reușit!")
            Catch ex As SqlException
                LogIt("Test conectare la server eșuat!")
                Me.Cursor = Cursors.Arrow
                End
            Finally
                oConnection.Close()
                oConnection.Dispose()
            End Try

            Dim sUtilizator As String = Replace(sUsername, "'", "''")

            If GetNumarInregistrari("Utilizatori", "") <> 0 Then
                If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "'") = 0 Then
                    LogIt("Utilizatorul nu există în baza de date!")
                    Me.Cursor = Cursors.Arrow
                    End
                Else
                    LogIt("OK: Utilizatorul există în baza de date!")
                End If

                If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "' AND Parola='" & RC4.Encrypt(sPassword, "ENCRYPTION_KEY_PLACEHOLDER") & "'") = 0 Then
                    LogIt("Parola este incorectă!")
                    Me.Cursor = Cursors.Arrow
                    End
                Else
                    LogIt("OK: Parola este corectă!")
                End If

                If sUsername <> "admin" And GetSelectValue_String("SELECT TipUtilizator FROM Utilizatori WHERE Utilizator='" & sUtilizator & "'") <> "Administrator" Then
                    LogIt("Doar utilizatorii de tip 'Administrator' pot accesa această aplicație!")
                    Me.Cursor = Cursors.Arrow
                    End
                End If

                ' A pending password change cannot be done unattended, so the run ends and the log
                ' tells the user to start the program without parameters.
                If GetNumarInregistrari("Utilizatori", "Utilizator='" & sUtilizator & "' AND SchimbaParola=1") <> 0 Then
                    LogIt("Parola trebuie schimbată!" & vbNewLine & "Folosiți versiunea neparametrizată!")
                    Me.Cursor = Cursors.Arrow
                    End
                End If
            Else
                ' With no users in the table, only the admin/admin pair is accepted, as in
                ' Button1_Click.
                If sUsername <> "admin" Then
                    LogIt("Utilizatorul nu există în baza de date!")
                    Me.Cursor = Cursors.Arrow
                    End
                Else
                    LogIt("OK: Utilizatorul există în baza de date!")
                End If

                If sPassword <> "admin" Then
                    LogIt("Utilizatorul nu există în baza de date!")
                    Me.Cursor = Cursors.Arrow
                    End
                Else
                    LogIt("OK: Parola este corectă!")
                End If
            End If

            Me.Cursor = Cursors.Arrow
            ' All checks passed; frmStatus opens without further input.
            frmStatus.Show()
        Else
            TextBox1.Focus()
        End If
    End Sub
End Class
