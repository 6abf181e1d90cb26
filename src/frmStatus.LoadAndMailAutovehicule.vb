Option Explicit On

Imports System.Net.Mail
Imports System.Reflection
Imports Microsoft.Win32

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Advances the progress bar by one step and estimates the remaining time as the average
    ''' seconds per completed step times the steps still left. For example, 10 of 50 steps done in
    ''' 20 s gives 2 s per step times 40 steps, so 80 s, shown as "01:20".
    ''' </summary>
    Private Sub GetSecundeRamase(ByVal starttime As DateTime)
        pbNotificari.Value += 1
        ' Lets the form repaint the progress bar before the estimate is computed.
        Application.DoEvents()
        Dim ts As TimeSpan = Date.Now() - starttime
        ' The Double result is rounded when it is assigned to an Integer. The step is counted
        ' before the division, so the divisor is at least 1 when the bar starts at 0.
        Dim secondsleft As Integer = (ts.TotalSeconds / pbNotificari.Value) * (pbNotificari.Maximum - pbNotificari.Value)
        Dim tsEstimated As TimeSpan = TimeSpan.FromSeconds(secondsleft)
        ' Whole minutes come from Int(TotalMinutes), so they can go above 59. Seconds is only the
        ' 0–59 part, and both are padded to two digits.
        lblSecundeRamase.Text = Int(tsEstimated.TotalMinutes).ToString().PadLeft(2, "0") + ":" + tsEstimated.Seconds.ToString().PadLeft(2, "0")
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing this form also closes the login form and then disposes this one, so closing the
    ''' status window ends the visible session.
    ''' </summary>
    Private Sub frmStatus_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        frmLogin.Close()
        MyBase.Dispose()
    End Sub

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The login form is only hidden here. It is closed later, from FormClosing.
        frmLogin.Hide()

        ' bParamStart set to False means an interactive start. There the user gets a balloon tip;
        ' a command-line start only writes to the log.
        If bParamStart = False Then
            '---------------------------------------
            'folosim notiții balon si ca utilizatorul să poată vedea ceva
            '---------------------------------------
            NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            NotifyIcon1.BalloonTipText = "Vă rog așteptați! Inițializare..."
            NotifyIcon1.ShowBalloonTip(500)
            '---------------------------------------
        Else
            General.LogIt("OK: Fereastră status încărcată.")
        End If

        Application.DoEvents()
        '---------------------------------------
        'egal raportat la la setările utilizatorului!  
        'incarc setarile unei anumite sesiuni
        '---------------------------------------
        Dim usrPreferences As New AppSettings(AppSettings.Config.PrivateFile)

        ' The wait cursor stays on only while settings are read and the status bar is filled. It
        ' goes back to the arrow before the checks run.
        Me.Cursor = Cursors.WaitCursor

        '---------------------------------------
        ' dacă cultura locală nu e romana (ro-RO), atunci o schimb in mod fortat pentru ca listview-ul sä afiseze datele corect...ast face cultura romaneasca!
        '---------------------------------------
        If Not System.Threading.Thread.CurrentThread.CurrentCulture.DisplayName = "Romanian (Romania)" Then
            Dim usCulture As New System.Globalization.CultureInfo("ro-RO", False)
            usCulture.NumberFormat.NumberDecimalSeparator = ","
            usCulture.NumberFormat.NumberGroupSeparator = "."
            usCulture.NumberFormat.CurrencyDecimalSeparator = ","
            usCulture.NumberFormat.CurrencyGroupSeparator = "."
            System.Threading.Thread.CurrentThread.CurrentCulture = usCulture
        End If
        '---------------------------------------

        If bParamStart = False Then   'daca lansarea nu s-a facut pe parametri atunci apare statusfom, altfel totul e silentios!
            '---------------------------------------
            'incarc string-ul de conectare, de pe disc, cu setarile userului
            '---------------------------------------
            If usrPreferences.GetSetting("Server") = "" Then
                ' An empty Server setting only changes what the label shows. It does not change
                ' the connection string.
                ToolStripStatusLabel6.Text = "Server: .\SQLEXPRESS"
            Else
                ToolStripStatusLabel6.Text = "Server: " & usrPreferences.GetSetting("Server")
            End If

            ' The same rule applies to the database name: the default text appears only on the
            ' label.
            If usrPreferences.GetSetting("BazaDeDate") = "" Then
                ToolStripStatusLabel8.Text = "Baza de date: autoMinder5"
            Else
                ToolStripStatusLabel8.Text = "Baza de date: " & usrPreferences.GetSetting("BazaDeDate")
            End If

            '---------------------------------------
            sUtilizatorCurent = usrPreferences.GetSetting("Utilizator")
            ToolStripStatusLabel4.Text = "Utilizator: " & sUtilizatorCurent
            '---------------------------------------
            Dim ConnString As String = RC4.Decrypt(usrPreferences.GetSetting("StringConnectare"), "ENCRYPTION_KEY_PLACEHOLDER")
            If Not ConnString = "" Then
                My.Settings.UserMyconnectionstring = ConnString
                My.Settings.Save()
            End If
            '---------------------------------------
            sTipUtilizator = "Administrator"
            ToolStripStatusLabel11.Text = "Tip utilizator: " & sTipUtilizator
            '---------------------------------------
            StatusStrip1.Items.Add(New ToolStripControlHost(chkDoarAngajatiActivi))
            chkDoarAngajatiActivi.Checked = False
            chkDoarAngajatiActivi.Text = "Afișează alertele doar pentru angajații activi"
            '---------------------------------------
            'check up daca se foloseste log-ul
            If usrPreferences.GetSetting("FolosesteLOG") = "" Then
                bFolosesteLOG = False
            Else
                bFolosesteLOG = usrPreferences.GetSetting("FolosesteLOG")
            End If
        End If

        '---------------------------------------
        Me.Cursor = Cursors.Arrow
        '---------------------------------------

        '---------------------------------------
        'daca bParamStart e trecut pe TRUE, atunci rulez fara fereastra
        'si execut doar verificarea ceruta in linia de comanda
        '---------------------------------------
        If bParamStart = True Then
            ' In command-line mode only the one category named by sTipNotificari is checked. An
            ' unrecognised value runs no check at all.
            Select Case sTipNotificari
                Case "auto"
                    LogIt("Start întocmire listă alerte autovehicule")
                    '---------------------------------------
                    'activam/afisam treeview-ul pentru autovehicule
                    '---------------------------------------
                    DoCheckUp_Autovehicule()

                    '---------------------------------------

                Case "utilaje"
                    LogIt("Start întocmire listă alerte utilaje")
                    DoCheckUp_Utilaje()
                Case "angajati"
                    LogIt("Start întocmire listă alerte angajati")
                    DoCheckUp_Angajati()
                Case "licente"
                    LogIt("Start întocmire listă alerte licențe")
                    DoCheckUp_Licente()
                Case "contracte"
                    LogIt("Start întocmire listă alerte contracte")
                    DoCheckUp_Contracte()
                Case "remorci"
                    LogIt("Start întocmire listă alerte remorci")
                    DoCheckUp_Remorci()
            End Select
        Else
            '---------------------------------------
            'afisam TOTUL in mod normal
            'activam/afisam treeview-ul pentru autovehicule
            '---------------------------------------
            DoCheckUp_Autovehicule()

            '---------------------------------------
            'activam/afisam treeview-ul pentru utilaje
            '---------------------------------------
            DoCheckUp_Utilaje()

            '---------------------------------------
            'activam/afisam treeview-ul pentru alerte angajati
            '---------------------------------------
            DoCheckUp_Angajati()

            '---------------------------------------
            'activam/afisam treeview-ul pentru alerte licente
            '---------------------------------------
            DoCheckUp_Licente()

            '---------------------------------------
            'activam/afisam treeview-ul pentru alerte contracte
            '---------------------------------------
            DoCheckUp_Contracte()

            '---------------------------------------
            'activam/afisam treeview-ul pentru alerte remorci
            '---------------------------------------
            DoCheckUp_Remorci()
        End If   'execut taskurile comandate din linia de comanda

        ' The log summary reports only the category that was requested. The counters are the
        ' values left by the DoCheckUp routine that just ran.
        If bParamStart = True Then
            'scriu in log un rezumat al notificarilor
            LogIt("--------------------------------------------")
            LogIt("Verificare notificări finalizată!")
            LogIt("--------------------------------------------")
            LogIt("Au fost găsite următoarele notificări:")
            Select Case sTipNotificari
                Case "auto"
                    LogIt("• Autovehicule: " & nAuto_AlerteExpirate & " alerte depășite / " & nAuto_AlerteInPerioadaNotificare & " în perioada de notificare")
                Case "utilaje"
                    LogIt("• Utilaje: " & nUtilaje_AlerteExpirate & " alerte depășite / " & nUtilaje_AlerteInPerioadaNotificare & " în perioada de notificare")
                Case "angajati"
                    LogIt("• Angajați: " & nAngajati_AlerteExpirate & " alerte depășite / " & nAngajati_AlerteInPerioadaNotificare & " în perioada de notificare")
                Case "licente"
                    LogIt("• Licențe: " & nLicente_AlerteExpirate & " alerte depășite / " & nLicente_AlerteInPerioadaNotificare & " în perioada de notificare")
                Case "contracte"
                    LogIt("• Contracte: " & nContracte_AlerteExpirate & " alerte depășite / " & nContracte_AlerteInPerioadaNotificare & " în perioada de notificare")
                Case "remorci"
                    LogIt("• Remorci: " & nRemorci_AlerteExpirate & " alerte depășite / " & nRemorci_AlerteInPerioadaNotificare & " în perioada de notificare")
            End Select
            LogIt("--------------------------------------------")
            LogIt("Listă notificări finalizată")
            LogIt("--------------------------------------------")

        Else
            '---------------------------------------
            'scriu un balon
            '---------------------------------------
            NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            ' The balloon lists the expired and in-period counts for all six categories, which
            ' have all been filled by the interactive run above.
            NotifyIcon1.BalloonTipText = "Verificare finalizată! Au fost găsite următoarele:" & vbCrLf & "Alerte depășite / în perioada de notificare:" & vbCrLf & "• Autovehicule: " & nAuto_AlerteExpirate & " / " & nAuto_AlerteInPerioadaNotificare & vbCrLf & "• Utilaje: " & nUtilaje_AlerteExpirate & " / " & nUtilaje_AlerteInPerioadaNotificare & vbCrLf & "• Angajați: " & nAngajati_AlerteExpirate & " / " & nAngajati_AlerteInPerioadaNotificare & vbCrLf & "• Licențe: " & nLicente_AlerteExpirate & " / " & nLicente_AlerteInPerioadaNotificare & vbCrLf & "• Contracte: " & nContracte_AlerteExpirate & " / " & nContracte_AlerteInPerioadaNotificare & vbCrLf & "• Remorci: " & nRemorci_AlerteExpirate & " / " & nRemorci_AlerteInPerioadaNotificare
            NotifyIcon1.ShowBalloonTip(500)
        End If

        '---------------------------------------
        'daca se lanseaza pe parametrii, si s-a ales trimiterea pe e-mail atunci
        '---------------------------------------
        If bParamStart = True Then
            ' Only the "email" delivery mode is handled. Any other mode is logged and the form is
            ' closed.
            If sModTrimitereNotificari = "email" Then
                Select Case sTipNotificari
                    Case "auto"
                        ' An empty tree means no alerts were found, so nothing is prepared or
                        ' sent.
                        If tvAutovehicule.Nodes.Count = 0 Then
                            LogIt("Lista cu notificări autovehicule este goală!")
                        Else
                            ' This must run before sending, because the senders read the
                            ' recipients and alert texts from dgvNotificariAutovehicule, which
                            ' this call fills.
                            GetNotificationsReady_Autovehicule()

                            If bOnlyOne Then
                                LogIt("Start SilentSend - către un singur destinatar - " & "autovehicule")
                                SilentSend_RunAsAService_Autovehicule_OneEmail()
                                LogIt("Stop SilentSend - către un singur destinatar - " & "autovehicule")
                            Else
                                LogIt("Start SilentSend - " & "autovehicule")
                                SilentSend_RunAsAService_Autovehicule()
                                LogIt("Stop SilentSend - " & "autovehicule")
                            End If
                        End If
                    Case "utilaje"
                        If tvUtilaje.Nodes.Count = 0 Then
                            LogIt("Lista cu notificări utilaje este goală!")
                        Else
                            ' This fills dgvNotificariUtilaje, which the single-recipient sender
                            ' then reads.
                            IntocmesteListaNotificariUtilaje()

                            If bOnlyOne Then
                                LogIt("Start SilentSend - către un singur destinatar - " & "utilaje")
                                SilentSend_RunAsAService_Utilaje_OneEmail()
                                LogIt("Stop SilentSend - către un singur destinatar - " & "utilaje")
                            Else
                                ' For machines only single-recipient delivery exists. Without
                                ' bOnlyOne the run logs an error and terminates the process.
                                LogIt("Eroare: Nu a fost introdusă adresa de e-mail a destinatarului")
                                End
                            End If
                        End If

                    ' These categories have no email delivery, so in email mode they finish
                    ' without sending anything.
                    Case "angajati"
                    Case "licente"
                    Case "contracte"
                    Case "remorci"
                End Select
            Else
                LogIt("Acest mod de trimitere notificări nu a fost implementat încă!")
                ' Close raises FormClosing, which also closes the login form.
                Me.Close()
            End If   'expediez automat mesajele catre destinatari (parametrii)
        End If
    End Sub

    ''' <summary>
    ''' Builds one grid row per vehicle node in tvAutovehicule. The columns are: checkbox (False),
    ''' registration, current user, email or "-", alert count, and the bulleted alert text. The
    ''' sender depends on these column positions.
    ''' </summary>
    Private Sub GetNotificationsReady_Autovehicule()
        'determin numarul de alerte pt notificare, destinatar si text mesaj
        LogIt("GetNotificationsReady_Autovehicule")

        ' nCounter adds up the alerts of matched vehicles only. A node whose text matches no table
        ' row adds nothing.
        Dim nCounter As Integer = 0
        Dim smy As String
        Dim dbConnectionmy As SqlClient.SqlConnection
        Dim sqlcmdmy As New SqlClient.SqlCommand
        Dim sqlreadermy As SqlClient.SqlDataReader

        smy = My.Settings.autoMinderConnectionString

        Me.Cursor = Cursors.WaitCursor

        LogIt("Start întocmire mesaje notificare autovehicule")

        '---------------------------------------
        Dim i As Integer
        Dim nrmsg, mail As String
        '---------------------------------------


        For i = 0 To tvAutovehicule.Nodes.Count - 1
            ' A new connection is opened for each tree node, and the whole MainTable is scanned
            ' again to find that node's row.
            dbConnectionmy = New SqlClient.SqlConnection(smy)

            Try
                'deschid conexiunea
                dbConnectionmy.Open()
                '---------------------------------------
                'daca am un shofer care sa aiba alerte depasite sa il caut in tabela
                sqlcmdmy = dbConnectionmy.CreateCommand
                ' All vehicles are read because matching is done in code against the node text,
                ' not in the query.
                sqlcmdmy.CommandText = "SELECT NumarInmatriculare, Marca, Model, UtilizatorCurent FROM MainTable"
                sqlreadermy = sqlcmdmy.ExecuteReader

                Do While sqlreadermy.Read
                    '---------------------------------------
                    If tvAutovehicule.Nodes(i).Text = sqlreadermy.Item("Marca").ToString & " " & sqlreadermy.Item("Model").ToString & " " & "(" & sqlreadermy.Item("NumarInmatriculare").ToString & ")" Then
                        '---------------------------------------
                        nrmsg = ""
                        For Each MyNode As System.Windows.Forms.TreeNode In tvAutovehicule.Nodes(i).Nodes
                            ' The child node texts are joined with bullets, one per line. For
                            ' children "ITP" and "RCA" this gives "• ITP", a line break, then "•
                            ' RCA".
                            nrmsg = IIf(nrmsg = "", "• " & MyNode.Text, nrmsg & vbCrLf & "• " & MyNode.Text)
                        Next

                        ' The email is looked up by the vehicle's current user name. An empty
                        ' result is stored as "-", which the sender treats as no address and
                        ' counts as not sent.
                        mail = SQL.GetDetaliiAngajatByNume("Email", sqlreadermy.Item("UtilizatorCurent").ToString)
                        dgvNotificariAutovehicule.Rows.Add(False, sqlreadermy.Item("NumarInmatriculare").ToString, sqlreadermy.Item("UtilizatorCurent").ToString, _
                                                           IIf(mail <> "", mail, "-"), _
                                                           tvAutovehicule.Nodes(i).Nodes.Count, nrmsg)

                        nCounter += tvAutovehicule.Nodes(i).Nodes.Count
                        ' Only the first matching row is used for each node.
                        Exit Do  'nu mai am nevoie sa stau in bucla ca este doar un angajat din acelasi tip
                    End If

                Loop

                '---------------------------------------

                sqlreadermy.Close()
            Catch ex As Exception
                Me.Cursor = Cursors.Arrow
                ' An error affects only the current node. It is logged, and the loop goes on with
                ' the next node.
                LogIt("Eroare (IntocmesteListaSoferi): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
            Finally
                'inchid conexiunea
                dbConnectionmy.Close()
                ' The connection and command are released on every pass, whether or not the query
                ' failed.
                dbConnectionmy.Dispose()
                sqlcmdmy.Dispose()
            End Try
        Next

        'indiferntent ca sunt notificari sau nu, afisez un sumar 
        ToolStripStatusLabel2.Text = nCounter & " alerte"
        LogIt("--------------------------------------------")

        ' The log line uses the singular form for exactly one alert and the plural for every other
        ' count, including 0.
        LogIt(IIf(nCounter = 1, "1 alertă de expediat", nCounter.ToString & " alerte de expediat"))

        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Sends one separate plain-text message per grid row, each to that row's user. Any missing
    ''' sender or SMTP setting is logged and ends the process through End.
    ''' </summary>
    Private Sub SilentSend_RunAsAService_Autovehicule()
        'ATENTIE: un e-mail sa ajunga numai la un singur destinatar

        If sFROM_Name = "" Then
            LogIt("EROARE: Introduceţi numele expeditorului în opțiunile aplicației!")
            End
        End If

        If sFROM_Email = "" Then
            LogIt("EROARE: Introduceţi adresa de e-mail a expeditorului în opțiunile aplicației!")
            End
        End If

        If sSMTPHost = "" Then
            LogIt("EROARE: Nu a fost setată adresa serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        End If

        If sSMTPPort = "" Then
            LogIt("EROARE: Nu a fost setat portul serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        End If
        ' The port setting is a string passed where an Integer is expected, so it is converted
        ' implicitly. Non-numeric text throws here, before the Try.
        Dim mailClient As New System.Net.Mail.SmtpClient(sSMTPHost, sSMTPPort)
        mailClient.DeliveryMethod = SmtpDeliveryMethod.Network

        ' Explicit credentials are set only when SMTP authentication is on. Otherwise the client
        ' keeps its default credential settings.
        If bAuthSMTP Then
            mailClient.UseDefaultCredentials = False
            mailClient.Credentials = New System.Net.NetworkCredential(sSMTPUser, sSMTPPass)
        End If

        '---------------------------------------
        'verific si SSL
        If bSMTPServerSSLAuthenitification Then
            mailClient.EnableSsl = True
        End If

        '---------------------------------------
        Dim nEmailuriExpediateCatreDestinatar, nEmailuriNEexpediate As Integer
        nEmailuriExpediateCatreDestinatar = 0
        nEmailuriNEexpediate = 0

        Try   'safety net
            Me.Cursor = Cursors.WaitCursor

            '--------------------------------------------------------
            Dim i As Integer

            ' Each message is built fresh for its row. The optional CC is added to every message,
            ' so the CC address receives one copy per vehicle.
            For i = 0 To dgvNotificariAutovehicule.Rows.Count - 1
                '---------------------------------------
                Dim eMail As New System.Net.Mail.MailMessage

                eMail.From = New MailAddress(sFROM_Email, sFROM_Name)

                'cu CC
                If Not sCC_Email = "" Then
                    Dim mailAddress_cc As New System.Net.Mail.MailAddress(sCC_Email, sCC_Name)
                    eMail.CC.Add(mailAddress_cc)
                End If
                '---------------------------------------

                If dgvNotificariAutovehicule.Rows(i).Cells(3).Value.ToString <> "-" Then
                    ' This inner Try keeps one bad address or failed send from stopping the
                    ' remaining rows. That row is counted as not sent.
                    Try
                        Dim mailAddress2 As New System.Net.Mail.MailAddress(dgvNotificariAutovehicule.Rows(i).Cells(3).Value.ToString, dgvNotificariAutovehicule.Rows(i).Cells(2).Value.ToString)
                        eMail.To.Add(mailAddress2)

                        eMail.Subject = "În atenţia Domnului/Doamnei " & dgvNotificariAutovehicule.Rows(i).Cells(2).Value.ToString & ", alerte autoMinder - " & dgvNotificariAutovehicule.Rows(i).Cells(1).Value.ToString

                        Dim sMesajNotificare As String = "Stimate Domnule/ Stimată Doamnă, " & vbCrLf & vbCrLf & "Următoarele alerte pentru autovehiculul " & dgvNotificariAutovehicule.Rows(i).Cells(1).Value.ToString & ", necesită atenția dumneavoastră:" & vbCrLf & dgvNotificariAutovehicule.Rows(i).Cells(5).Value.ToString & vbCrLf & vbCrLf & "Vă mulțumesc, " & vbCrLf & sFROM_Name
                        ' The version string reports all four parts of the running assembly's
                        ' version.
                        Dim myRevisionNumber As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version()
                        sMesajNotificare = sMesajNotificare & vbCrLf & vbCrLf & "Acest mesaj a fost expediat folosind autoMinder Agent v" & myRevisionNumber.Major & "." & myRevisionNumber.Minor & "." & myRevisionNumber.Build & "." & myRevisionNumber.Revision
                        sMesajNotificare = sMesajNotificare & vbCrLf & "www.alerte-flota.example"


                        eMail.Body = sMesajNotificare
                        eMail.IsBodyHtml = False

                        mailClient.Send(eMail)
                        nEmailuriExpediateCatreDestinatar += 1
                    Catch exEmail As Exception
                        LogIt("Eroare la expediere către '" & dgvNotificariAutovehicule.Rows(i).Cells(2).Value.ToString & "': " & exEmail.Message)
                        nEmailuriNEexpediate += 1
                    End Try
                Else
                    LogIt("Adresa de e-mail (" & dgvNotificariAutovehicule.Rows(i).Cells(3).Value.ToString & ") a șoferului '" & dgvNotificariAutovehicule.Rows(i).Cells(2).Value.ToString & "', nu este validă! Mesajul nu a fost transmis!")
                    nEmailuriNEexpediate += 1
                End If
                ' Every message is disposed after its row, whether it was sent, failed or skipped.
                eMail.Dispose()
            Next

            Me.Cursor = Cursors.Arrow

            LogIt("--------------------------------------------")
            ' Singular or plural wording is chosen by count. Zero uses the plural form.
            If nEmailuriExpediateCatreDestinatar = 1 Then
                LogIt("A fost expediat cu succes, 1 mesaj!")
            Else
                LogIt("Au fost expediate cu succes, " & nEmailuriExpediateCatreDestinatar & " mesaje!")
            End If

            If nEmailuriNEexpediate = 1 Then
                LogIt("Nu a fost expediat 1 mesaj!")
            Else
                LogIt("Nu au fost expediate " & nEmailuriNEexpediate & " mesaje!")
            End If
            LogIt("--------------------------------------------")
            LogIt("Expedierea a fost finalizată!")
            LogIt("--------------------------------------------")

            End

        Catch ex As Exception
            ' The outer catch covers failures outside the per-row Try, such as an empty cell
            ' value. It logs the error and terminates the process.
            Me.Cursor = Cursors.Arrow

            LogIt("--------------------------------------------")
            LogIt("Eroare la expediere:")
            LogIt(ex.Message)
            LogIt("--------------------------------------------")
            End
        End Try

        '---------------------------------------
    End Sub

#Region "Code de ajutor eliminat la optimizare"
    ''' <summary>
    ''' Toggling this checkbox reruns only the vehicle and machine checks.
    ''' </summary>
    Private Sub chkDoarAlerteDepasite_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoarAlerteDepasite.CheckedChanged
        DoCheckUp_Autovehicule()
        DoCheckUp_Utilaje()
    End Sub


#End Region
End Class
