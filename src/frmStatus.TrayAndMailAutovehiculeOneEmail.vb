' Keeps the status form in the system tray and drives its alert actions. Minimizing hides the
' form, and the tray icon or tray menu restores it. Menu items and buttons run the check-ups and
' open the option and emailer dialogs. A silent routine checks the mail settings, turns every row
' of the vehicle notification grid into one plain-text email to a single recipient, and sends it
' over SMTP. It writes every outcome to the log and then ends the process.
Imports VB = Microsoft.VisualBasic
Imports System

Imports System.IO.Ports


Imports System.Data.SqlClient
Imports System.Math

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the employee check-up again each time the checkbox is toggled, so the list follows the
    ''' new filter at once.
    ''' </summary>
    Private Sub chkDoarAngajatiActivi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoarAngajatiActivi.CheckedChanged
        Me.DoCheckUp_Angajati()
    End Sub

    ''' <summary>
    ''' Show must come before setting Normal, because minimizing hides the form in frmStatus_Resize.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Hiding on minimize leaves only the tray icon; the double-click handler and the tray menu
    ''' bring the form back.
    ''' </summary>
    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then Me.Hide()
    End Sub

    ''' <summary>
    ''' Does nothing when the form is not minimized, for example when it is already open in a normal
    ''' or maximized state.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Show()
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the vehicle and equipment check-ups before the form is shown, so the alerts on
    ''' display are current.
    ''' </summary>
    Private Sub StatusAlerteAutoMinderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusAlerteAutoMinderToolStripMenuItem.Click
        'Do the check-ups
        Me.DoCheckUp_Autovehicule()
        Me.DoCheckUp_Utilaje()

        If Me.WindowState = FormWindowState.Minimized Then
            Me.Show()
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    Private Sub IeșireToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IeșireToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        frmOptiuni.ShowDialog()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'Show NOTIFICATION EMAILER for Autovehicule or Utilaje, depending which tab is active
        Select Case Me.TabControl1.SelectedIndex
            ' Tab index 0 maps to vehicles and 1 to equipment; a click on any other tab has no
            ' effect.
            Case 0
                ' An empty tree means there are no alerts to send, so the emailer dialog is not
                ' opened.
                If Me.tvAutovehicule.Nodes.Count = 0 Then
                    MsgBox("Lista cu notificări pentru autovehicule este goală!", MsgBoxStyle.Exclamation, "autoMinder")
                    Exit Select
                Else
                    frmTrimiteNotificariEMail_Autovehicule.ShowDialog()
                    Exit Select
                End If

            Case 1
                If Me.tvUtilaje.Nodes.Count = 0 Then
                    MsgBox("Lista cu notificări pentru utilaje este goală!", MsgBoxStyle.Exclamation, "autoMinder")
                    Exit Select
                Else
                    frmTrimiteNotificariEMail_Utilaje.ShowDialog()
                    Exit Select
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Runs without any dialogs: each outcome goes to General.LogIt and ends with End, which stops
    ''' the whole process, so no code after a call to this method runs.
    ''' </summary>
    Private Sub SilentSend_RunAsAService_Autovehicule_OneEmail()

        'Check for basic settings:
        If sFROM_Name = "" Then
            ' End stops at the first missing setting, so the settings after it are neither checked
            ' nor logged.
            General.LogIt("EROARE: Introduceţi numele expeditorului în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: FROM_Name")
        End If
        If sFROM_Email = "" Then
            General.LogIt("EROARE: Introduceţi adresa de e-mail a expeditorului în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: FROM_Email")
        End If
        If sOnlyOne_Name = "" Then
            General.LogIt("EROARE: Introduceţi numele destinatarului unic în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: OnlyOne_Name")
        End If
        If sOnlyOne_Email = "" Then
            General.LogIt("EROARE: Introduceţi adresa de e-mail a destinatarului unic în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: OnlyOne_Email")
        End If
        ' Unlike the other checks, a set host writes no OK line to the log.
        If sSMTPHost = "" Then
            General.LogIt("EROARE: Nu a fost setată adresa serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        End If
        If sSMTPPort = "" Then
            General.LogIt("EROARE: Nu a fost setat portul serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        Else
            General.LogIt("OK: SMTP Port")
        End If

        'DEFINE & CONFIGURE THE SMTP CLIENT
        Dim mailClient As New System.Net.Mail.SmtpClient(General.sSMTPHost, CInt(General.sSMTPPort))
        mailClient.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network

        ' Credentials are set only when authentication is enabled; otherwise the client keeps its
        ' default credentials.
        If General.bAuthSMTP = True Then
            mailClient.UseDefaultCredentials = False
            mailClient.Credentials = New System.Net.NetworkCredential(General.sSMTPUser, General.sSMTPPass)
        End If

        If General.bSMTPServerSSLAuthenitification = True Then
            mailClient.EnableSsl = True
        End If

        'Compose the e-mail message
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The body is built as plain text, with vbNewLine pairs leaving a blank line between
            ' sections.
            Dim strNotificariAutovehicul As String = "Stimate Domnule/ Stimată Doamnă, " & vbNewLine & vbNewLine & "Următoarele notificări din autoMinder necesită atenția dumneavoastră:"

            Dim intCounter As Integer
            ' Adds one block per grid row: cells 1, 2 and 3 give the vehicle, driver and driver
            ' email, and cell 5 gives the notification text. Two rows give the greeting, two
            ' blocks and then the closing.
            For intCounter = 0 To Me.dgvNotificariAutovehicule.Rows.Count - 1
                strNotificariAutovehicul &= vbNewLine & vbNewLine & _
                                            "Autovehicul: " & Me.dgvNotificariAutovehicule.Rows(intCounter).Cells(1).Value.ToString & ", șofer curent: " & Me.dgvNotificariAutovehicule.Rows(intCounter).Cells(2).Value.ToString & ", adresă de e-mail șofer: " & Me.dgvNotificariAutovehicule.Rows(intCounter).Cells(3).Value.ToString & vbNewLine & _
                                            "Notificări: " & vbNewLine & Me.dgvNotificariAutovehicule.Rows(intCounter).Cells(5).Value.ToString
            Next

            strNotificariAutovehicul &= vbNewLine & vbNewLine & "Vă mulțumesc, " & vbNewLine & _
                                       sFROM_Name

            Dim mail As New System.Net.Mail.MailMessage
            mail.From = New System.Net.Mail.MailAddress(General.sFROM_Email, General.sFROM_Name)

            'Add the CC
            If General.sCC_Email <> "" Then
                ' A CC recipient is added only when a CC address is configured.
                Dim adrCC As New Net.Mail.MailAddress(General.sCC_Email, General.sCC_Name)
                mail.CC.Add(adrCC)
                General.LogIt("OK: CC Email and Name")

            End If

            Dim adrTo As New Net.Mail.MailAddress(General.sOnlyOne_Email, General.sOnlyOne_Name)
            mail.To.Add(adrTo)
            ' The subject includes the single recipient's name.
            mail.Subject = "În atenţia Domnului/Doamnei " & sOnlyOne_Name & ", " & "alerte autoMinder - autovehicule"

            '27.01.2010
            'Alter the signature
            Dim appVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            strNotificariAutovehicul &= vbNewLine & vbNewLine & "Acest mesaj a fost expediat folosind autoMinder Agent v" & appVersion.Major & "." & appVersion.Minor & "." & appVersion.Build & "." & appVersion.Revision

            strNotificariAutovehicul &= vbNewLine & "www.fleet-alerts.example"
            ' The body is assigned only after all the signature text has been appended.
            mail.Body = strNotificariAutovehicul
            mail.IsBodyHtml = False

            '-------------------------------------------------------------------------------------------------
            'SEND THE MAIL ##1
            '-------------------------------------------------------------------------------------------------
            mailClient.Send(mail)
            mail.Dispose()

            ' The cursor is restored before logging, because End follows right after.
            Me.Cursor = Cursors.Arrow

            General.LogIt("--------------------------------------------")
            General.LogIt("Mesajul a  fost expediat cu succes!")
            General.LogIt("--------------------------------------------")
            General.LogIt("Expedierea a fost finalizată!")
            General.LogIt("--------------------------------------------")
            End

        Catch ex As Exception
            ' Any exception from composing or sending lands here. The message is logged and the
            ' process ends in the same way as after a successful send.
            Me.Cursor = Cursors.Arrow
            General.LogIt("--------------------------------------------")
            General.LogIt("Eroare la expediere:")
            General.LogIt(ex.Message)
            General.LogIt("--------------------------------------------")

            End

        End Try

    End Sub

End Class
