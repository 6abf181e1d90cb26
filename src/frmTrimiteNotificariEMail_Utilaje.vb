Imports System.Data.SqlClient
Imports System.Net.Mail
Imports autoMinder.Agent.General


Public Class frmTrimiteNotificariEMail_Utilaje

    ''' <summary>
    ''' Closes the form without sending anything; the send button closes it only after a successful
    ''' send.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub dgvNotificariUtilaje_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvNotificariUtilaje.CellContentClick
        ' Any error in this handler is skipped, including a click on the header row, where
        ' RowIndex is -1 and the row lookup would throw.
        On Error Resume Next
        ' Only the first column holds the check box that marks a machine for the message; clicks
        ' on the other cells do nothing.
        If e.ColumnIndex <> 0 Then Exit Sub
        ' Flips the check state by hand, so one click always toggles it. An empty cell does not
        ' equal True, so it becomes checked.
        If dgvNotificariUtilaje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = True Then
            dgvNotificariUtilaje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = False
        Else
            dgvNotificariUtilaje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Holds the step now being run, so the error message in the Catch block can say where
        ' sending failed.
        Dim Pas As String = ""

        ' The sender's name and address are checked before anything else, so that nothing is built
        ' while the form is incomplete.
        If cbExpeditor_Nume.Text = "" Then
            MsgBox("Introduceţi numele expeditorului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbExpeditor_Nume.Focus()
            FlashComboBox(cbExpeditor_Nume)
            Exit Sub
        End If
        If cbExpeditor_Email.Text = "" Then
            MsgBox("Introduceţi adresa de e-mail a expeditorului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbExpeditor_Email.Focus()
            FlashComboBox(cbExpeditor_Email)
            Exit Sub
        End If

        ' verifică dacă există cel puțin o notificare bifată
        Dim NrAlerteBifate As Integer = 0
        ' Stops at the first checked row, so NrAlerteBifate ends as 0 or 1. It only records
        ' whether any row is checked, not how many.
        For i As Integer = 0 To dgvNotificariUtilaje.Rows.Count - 1
            If CBool(dgvNotificariUtilaje.Rows.Item(i).Cells(0).Value) = True Then
                NrAlerteBifate += 1
                Exit For
            End If
        Next i
        If NrAlerteBifate = 0 Then
            MsgBox("Bifați cel puțin un utilaj!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        End If

        ' SMTP settings come from the application's private settings file, the same store the Load
        ' handler reads for the prefilled sender and CC.
        Dim AppConfig As New AppSettings(AppSettings.Config.PrivateFile)

        Dim AdresaServerSMTP As String = AppConfig.GetSetting("AdresaServerSMTP")
        ' A missing server address or port stops the send before any SmtpClient is created, so no
        ' cleanup is needed on these exits.
        If AdresaServerSMTP = "" Then
            MsgBox("Nu a fost setată adresa serverului SMTP!" & vbCrLf & "Verificaţi setările aplicaţiei (butonul 'Opțiuni')!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        End If
        Dim PortServerSMTP As String = AppConfig.GetSetting("PortServerSMTP")
        If PortServerSMTP = "" Then
            MsgBox("Nu a fost setat portul serverului SMTP!" & vbCrLf & "Verificaţi setările aplicaţiei (butonul 'Opțiuni')!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        End If

        Pas = "Definire server SMTP (adresa, port)"
        ' The port is kept as text in the settings and converted here; for example, "587" gives
        ' port 587.
        Dim sm As New SmtpClient(AdresaServerSMTP, CInt(PortServerSMTP))
        sm.DeliveryMethod = SmtpDeliveryMethod.Network

        ' verifică dacă e necesară autentificarea
        Dim AuthSMTP As Boolean = CBool(AppConfig.GetSetting("AuthSMTP"))
        Dim AutentificareSSL As Boolean = CBool(AppConfig.GetSetting("AutentificareSSL"))
        Dim UtilizatorServerSMTP As String = AppConfig.GetSetting("UtilizatorServerSMTP")
        ' The stored SMTP password is encrypted and is decrypted here before use. It is read even
        ' when authentication is off, but then it is never used.
        Dim ParolaServerSMTP As String = RC4.Decrypt(AppConfig.GetSetting("ParolaServerSMTP"), "<RC4_KEY_PLACEHOLDER>")

        ' Explicit credentials are attached only when the authentication setting is on; otherwise
        ' the client keeps its default credential behaviour.
        If AuthSMTP Then
            Pas = "Setare credențiale"
            sm.UseDefaultCredentials = False
            sm.Credentials = New System.Net.NetworkCredential(UtilizatorServerSMTP, ParolaServerSMTP)
        End If
        ' SSL is set separately from authentication, so either one can be on without the other.
        If AutentificareSSL Then
            Pas = "Setare credențiale - folosește SSL"
            sm.EnableSsl = True
        End If

        ' The recipient is checked only after the client exists, so each early exit here must
        ' dispose the client itself; the Finally block below does not cover these exits.
        If cbDestinatar_Nume.Text = "" Then
            MsgBox("Introduceţi numele destinatarului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbDestinatar_Nume.Focus()
            FlashComboBox(cbDestinatar_Nume)
            sm.Dispose()
            Exit Sub
        End If
        If cbDestinatar_Email.Text = "" Then
            MsgBox("Introduceţi adresa de e-mail a destinatarului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbDestinatar_Email.Focus()
            FlashComboBox(cbDestinatar_Email)
            sm.Dispose()
            Exit Sub
        End If

        Dim m As MailMessage = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The body is built as plain text (IsBodyHtml is set to False below). Each checked row
            ' adds a block such as "Utilaj seria: 123", then "Notificări:", then the bulleted list
            ' stored in column 3.
            Dim Mesaj As String = "Stimate Domnule/ Stimată Doamnă, " & vbCrLf & vbCrLf & "Următoarele notificări din autoMinder necesită atenția dumneavoastră:"
            For i As Integer = 0 To dgvNotificariUtilaje.Rows.Count - 1
                If CBool(dgvNotificariUtilaje.Rows.Item(i).Cells(0).Value) = True Then
                    ' Column 1 holds the serial number and column 3 holds the bulleted alert text
                    ' that the Load handler put in the row.
                    Mesaj += vbCrLf & vbCrLf & "Utilaj seria: " & dgvNotificariUtilaje.Rows.Item(i).Cells(1).Value.ToString & vbCrLf & "Notificări: " & vbCrLf & dgvNotificariUtilaje.Rows.Item(i).Cells(3).Value.ToString
                End If
            Next
            Mesaj += vbCrLf & vbCrLf & "Vă mulțumesc, " & vbCrLf & cbExpeditor_Nume.Text

            ' Pas is updated before each header is set, so an exception from an invalid address or
            ' from the server names the stage that failed.
            Pas = "Definire obiect e-mail nou"
            m = New MailMessage

            Pas = "Definire antet e-mail - FROM"
            m.From = New MailAddress(cbExpeditor_Email.Text, cbExpeditor_Nume.Text)

            ' CC is added only when a CC address is entered; the CC name may stay empty, and then
            ' the address is used without a display name.
            If cbCC_Email.Text <> "" Then
                Pas = "Definire antet e-mail - CC"
                Dim CcMail As New MailAddress(cbCC_Email.Text, cbCC_Nume.Text)
                m.CC.Add(CcMail)
            End If

            Dim ToMail As New MailAddress(cbDestinatar_Email.Text, cbDestinatar_Nume.Text)
            Pas = "Definire antet e-mail - TO"
            m.To.Add(ToMail)
            Pas = "Definire antet e-mail - SUBIECT"
            m.Subject = "În atenţia Domnului/Doamnei " & cbDestinatar_Nume.Text & ", alerte autoMinder - utilaje"


            ' The version shown in the signature is read from the running assembly at send time,
            ' so the message always names the build that sent it.
            Dim AppInfo As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
            Mesaj += vbCrLf & vbCrLf & "Acest mesaj a fost expediat folosind autoMinder Agent v" & AppInfo.Major & "." & AppInfo.Minor & "." & AppInfo.Build & "." & AppInfo.Revision
            Mesaj += vbCrLf & "www.notificari.example"
            Pas = "Definire antet e-mail - BODY"
            m.Body = Mesaj
            Pas = "Definire antet e-mail - IsBodyHtml"
            m.IsBodyHtml = False

            Pas = "Trimitere e-mail (send)"
            ' Send blocks until the server accepts or rejects the message; the wait cursor set
            ' above stays on until then.
            sm.Send(m)

            Me.Cursor = Cursors.Arrow
            MsgBox("Mesajul a fost expediat cu succes!", MsgBoxStyle.Information, "autoMinder")
            ' The form closes only after a successful send; after a failure it stays open, so the
            ' user can correct the fields and try again.
            Me.Close()
        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            ' Shows the exception text together with the last step recorded in Pas. For example, a
            ' failure while setting the CC header reports "Definire antet e-mail - CC".
            MsgBox("Eroare la expediere:" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Pas: " & Pas, MsgBoxStyle.Exclamation, "autoMinder")
        Finally
            ' m stays Nothing if the failure happens before the message object is created, so it
            ' is disposed only when it exists.
            If m IsNot Nothing Then m.Dispose()
            sm.Dispose()
        End Try
    End Sub

    Private Sub frmTrimiteNotificariEMail_Utilaje_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyBase.Dispose()
    End Sub

    Private Sub frmTrimiteNotificariEMail_Utilaje_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' -------------- INCARCA COMBO-URILE SI SETARILE ---------------------
        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbExpeditor_Nume, cbExpeditor_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbExpeditor_Email, cbExpeditor_Nume)
        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbDestinatar_Nume, cbDestinatar_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbDestinatar_Email, cbDestinatar_Nume)
        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbCC_Nume, cbCC_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbCC_Email, cbCC_Nume)

        Dim AppConfig As New AppSettings(AppSettings.Config.PrivateFile)

        ' The sender and CC fields are prefilled from the saved settings. The recipient is never
        ' prefilled and must be chosen each time.
        If AppConfig.GetSetting("ExpeditorNume") = "" Then
            cbExpeditor_Nume.Text = ""
        Else
            cbExpeditor_Nume.Text = AppConfig.GetSetting("ExpeditorNume")
        End If
        If AppConfig.GetSetting("ExpeditorEmail") = "" Then
            cbExpeditor_Email.Text = ""
        Else
            cbExpeditor_Email.Text = AppConfig.GetSetting("ExpeditorEmail")
        End If

        If AppConfig.GetSetting("CCNume") = "" Then
            cbCC_Nume.Text = ""
        Else
            cbCC_Nume.Text = AppConfig.GetSetting("CCNume")
        End If
        If AppConfig.GetSetting("CCEmail") = "" Then
            cbCC_Email.Text = ""
        Else
            cbCC_Email.Text = AppConfig.GetSetting("CCEmail")
        End If

        ' The status bar repeats the SMTP server, port, SSL state and user as they are stored, so
        ' the user can check the settings before sending.
        ToolStripStatusLabel5.Text = "Adresă SMTP: " & AppConfig.GetSetting("AdresaServerSMTP") & " (" & AppConfig.GetSetting("PortServerSMTP") & ")"
        ' The SSL label is shown only when the stored value is exactly the text "True".
        If AppConfig.GetSetting("AutentificareSSL") = "True" Then
            ToolStripStatusLabel6.Visible = True
        Else
            ToolStripStatusLabel6.Visible = False
        End If
        ToolStripStatusLabel3.Text = "Utilizator SMTP: " & AppConfig.GetSetting("UtilizatorServerSMTP")

        '--------------------------------- CITESTE NOTIFICARI ------------------------------------
        Dim NrAlerte As Integer = 0 ' variabila va contine nr. total de notificari 

        Dim connection As SqlConnection
        Dim ConnectionString As String = My.Settings.autoMinderConnectionString
        Dim command As New SqlCommand
        Dim reader As SqlDataReader

        Me.Cursor = Cursors.WaitCursor

        ' Walks the top-level nodes of the machine tree on the status form. Each node is one
        ' machine and its child nodes are its alerts, so that tree must already be filled when
        ' this form loads.
        For i As Integer = 0 To My.Forms.frmStatus.tvUtilaje.Nodes.Count - 1 ' pentru fiecare utilaj

            ' A new connection is opened for each tree node, and the whole Utilaje table is read
            ' again each time to find the row for that node.
            connection = New SqlConnection(ConnectionString)
            Try         ' citeste tabela 'Utilaje'
                connection.Open()
                command = connection.CreateCommand
                command.CommandText = "SELECT Seria, Marca, Model FROM Utilaje"
                reader = command.ExecuteReader
                While reader.Read
                    ' A node matches when its text has the form "Marca Model (Seria)". For
                    ' example, Marca "A", Model "B" and Seria "12" match the node "A B (12)".
                    If My.Forms.frmStatus.tvUtilaje.Nodes.Item(i).Text = reader.Item("Marca").ToString & " " & reader.Item("Model").ToString & " (" & reader.Item("Seria").ToString & ")" Then
                        ' compune string-ul de notificări pentru acest utilaj
                        Dim Notificari As String = ""
                        For Each ChildNode As TreeNode In My.Forms.frmStatus.tvUtilaje.Nodes.Item(i).Nodes
                            ' Builds a bulleted list with one "• " line per alert node. The first
                            ' bullet has no leading line break.
                            Notificari = IIf(Notificari = "", "• " & ChildNode.Text, Notificari & vbCrLf & "• " & ChildNode.Text)
                        Next
                        ' Adds one grid row for the machine: unchecked, its serial, the number of
                        ' alerts and the bulleted text. The send button later reads columns 1 and
                        ' 3 of this row.
                        dgvNotificariUtilaje.Rows.Add(False, reader.Item("Seria").ToString, My.Forms.frmStatus.tvUtilaje.Nodes.Item(i).Nodes.Count, Notificari)
                        ' Only nodes that match a database row add to the total, so a node whose
                        ' text matches no row adds nothing.
                        NrAlerte += My.Forms.frmStatus.tvUtilaje.Nodes.Item(i).Nodes.Count ' aduna nr de alerte la total pentru utilaj
                        ' Leaves the reader loop at the first match; the reader is closed right
                        ' after, and the connection is closed in Finally.
                        Exit While
                    End If
                End While
                reader.Close()
            Catch ex As Exception
                ' A database error is logged and the loop moves on to the next node, so one
                ' failure leaves out only that machine's row.
                Me.Cursor = Cursors.Arrow
                LogIt("Eroare (IntocmesteListaNotificariUtilaje): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
            Finally
                connection.Close()
                connection.Dispose()
                command.Dispose()
            End Try

        Next i
        ' Shows the total number of alerts across all listed machines, not the number of machines.
        ToolStripStatusLabel2.Text = NrAlerte & " alerte"
        Me.Cursor = Cursors.Arrow

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' debifează toate notificarile
        For i As Integer = 0 To dgvNotificariUtilaje.Rows.Count - 1
            ' Unchecks every row; the send button then refuses to send until at least one row is
            ' checked again.
            dgvNotificariUtilaje.Rows.Item(i).Cells(0).Value = False
        Next i
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' bifeaza toate notificarile
        BifeazaTotiAngajatii()
    End Sub

    ''' <summary>
    ''' Checks every row in the grid, so a single click selects all machines for the message.
    ''' </summary>
    Private Sub BifeazaTotiAngajatii()
        For i As Integer = 0 To dgvNotificariUtilaje.Rows.Count - 1
            dgvNotificariUtilaje.Rows.Item(i).Cells(0).Value = True
        Next i
    End Sub

    Private Sub cbExpeditor_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbExpeditor_Nume.DrawItem
        ' Drawing of the items is left to the shared helper; the Email boxes use the matching
        ' helper with the two fields the other way round.
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub

    Private Sub cbExpeditor_Nume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExpeditor_Nume.SelectedIndexChanged
        ' -1 means nothing is selected, for example when text is typed in by hand, so the partner
        ' box is left as it is.
        If sender.SelectedIndex = -1 Then Exit Sub
        ' The items are DataRowView rows from the contacts source. Choosing a name copies its
        ' "Email" field into the address box; the address boxes copy "NumePrenume" back.
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbExpeditor_Email.Text = row.Item("Email").ToString
    End Sub

    Private Sub cbExpeditor_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbExpeditor_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub

    Private Sub cbExpeditor_Email_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExpeditor_Email.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbExpeditor_Nume.Text = row.Item("NumePrenume").ToString
    End Sub

    Private Sub cbDestinatar_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbDestinatar_Nume.DrawItem
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub

    Private Sub cbDestinatar_Nume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDestinatar_Nume.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbDestinatar_Email.Text = row.Item("Email").ToString
    End Sub

    Private Sub cbDestinatar_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbDestinatar_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub

    Private Sub cbDestinatar_Email_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDestinatar_Email.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbDestinatar_Nume.Text = row.Item("NumePrenume").ToString
    End Sub

    Private Sub cbCC_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbCC_Nume.DrawItem
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub

    Private Sub cbCC_Nume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCC_Nume.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbCC_Email.Text = row.Item("Email").ToString
    End Sub

    Private Sub cbCC_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbCC_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub

    Private Sub cbCC_Email_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCC_Email.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As DataRowView = sender.Items(sender.SelectedIndex)
        cbCC_Nume.Text = row.Item("NumePrenume").ToString
    End Sub
End Class
