''' <summary>
''' Shows the vehicles that have alerts, lets the user tick rows, and sends the alert text by SMTP
''' e-mail. Load fills the sender, recipient and CC name/e-mail combo pairs from the contacts and
''' from saved settings. It then adds one grid row for each top-level node of
''' frmStatus.tvAutovehicule that matches a MainTable record, with that node's child texts as the
''' alert list. Both Load and Button1_Click depend on the grid column order: 0 tick, 1 registration
''' number, 2 current driver, 3 driver e-mail or "-", 4 alert count, 5 alert text. Button1_Click
''' builds one SmtpClient from the settings. If chkTrimiteNotificariDestinatar is checked it sends
''' one combined message to the recipient; otherwise it sends one message to each ticked driver.
''' </summary>
Public Class frmTrimiteNotificariEMail_Autovehicule

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub dgvListaNotificari_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvListaNotificari.CellContentClick
        ' If any error happens during the toggle, the handler stops and the click is ignored. One
        ' example is a header click, where RowIndex is -1 and Rows(-1) throws.
        On Error Resume Next
        If e.ColumnIndex = 0 Then
            ' The handler flips the tick cell in code. An unset cell (Nothing) compares as False,
            ' so the first click sets it to True.
            If dgvListaNotificari.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = True Then
                dgvListaNotificari.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = False
            Else
                dgvListaNotificari.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pas always holds the name of the step in progress. Every Catch block shows it, so a failure
    ''' message names the step where sending stopped.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Pas As String = ""

        ' Sender checks run before any settings are read or any client exists, so these early
        ' exits have nothing to dispose.
        If cbExpeditor_Nume.Text = "" Then
            MsgBox("Introduceţi numele expeditorului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbExpeditor_Nume.Focus()
            General.FlashComboBox(cbExpeditor_Nume)
            Exit Sub
        End If
        If cbExpeditor_Email.Text = "" Then
            MsgBox("Introduceţi adresa de e-mail a expeditorului!", MsgBoxStyle.Exclamation, "autoMinder")
            cbExpeditor_Email.Focus()
            General.FlashComboBox(cbExpeditor_Email)
            Exit Sub
        End If

        Dim NrInregistrariBifate As Integer = 0
        ' The loop stops at the first ticked row, so the count ends as 0 or 1 and only tells
        ' whether anything is ticked.
        For i = 0 To dgvListaNotificari.Rows.Count - 1
            If dgvListaNotificari.Rows(i).Cells(0).Value = True Then
                NrInregistrariBifate = NrInregistrariBifate + 1
                Exit For
            End If
        Next

        If NrInregistrariBifate = 0 Then
            ' The wording follows the mode: the single-recipient mode picks vehicles and the
            ' per-driver mode picks drivers. The status text set in
            ' chkTrimiteNotificariDestinatar_CheckedChanged uses the same wording.
            If chkTrimiteNotificariDestinatar.Checked Then
                MsgBox("Bifați cel puțin un autovehicul!", MsgBoxStyle.Exclamation, "autoMinder")
            Else
                MsgBox("Bifați cel puțin un șofer!", MsgBoxStyle.Exclamation, "autoMinder")
            End If
            Exit Sub
        End If

        ' *** Serverul SMTP si conexiunea

        Dim sets As New AppSettings(AppSettings.Config.PrivateFile)
        Dim SmtpServer As String

        ' An empty setting means it was never configured. The user is sent to the options dialog
        ' before any connection object is built.
        SmtpServer = sets.GetSetting("AdresaServerSMTP")
        If SmtpServer = "" Then
            MsgBox("Nu a fost setată adresa serverului SMTP!" & vbNewLine & "Verificaţi setările aplicaţiei (butonul 'Opțiuni')!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        End If

        Dim SmtpPort As String
        SmtpPort = sets.GetSetting("PortServerSMTP")
        If SmtpPort = "" Then
            MsgBox("Nu a fost setat portul serverului SMTP!" & vbNewLine & "Verificaţi setările aplicaţiei (butonul 'Opțiuni')!", MsgBoxStyle.Exclamation, "autoMinder")
            Exit Sub
        End If

        Pas = "Definire server SMTP (adresa, port)"
        ' The client is created once here and shared by both branches below. Each exit path from
        ' this point on disposes it.
        Dim client As New System.Net.Mail.SmtpClient(SmtpServer, CInt(SmtpPort))
        client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

        Dim AutentificareSMTP, SSL As Boolean
        ' The stored setting text is converted to Boolean implicitly. Load compares the SSL
        ' setting against the literal text "True" to decide whether to show the SSL label.
        AutentificareSMTP = sets.GetSetting("AuthSMTP")
        SSL = sets.GetSetting("AutentificareSSL")


        Dim UserSMTP, PassSMTP As String
        UserSMTP = sets.GetSetting("UtilizatorServerSMTP")
        ' The password is stored encrypted in the settings and is decrypted here with the RC4
        ' helper before it is used.
        PassSMTP = RC4.Decrypt(sets.GetSetting("ParolaServerSMTP"), "<RC4_KEY>")

        ' Credentials are attached only when authentication is turned on. Otherwise the client is
        ' left with its default credential settings.
        If AutentificareSMTP = True Then
            Pas = "Setare credențiale"
            client.UseDefaultCredentials = False
            client.Credentials = New System.Net.NetworkCredential(UserSMTP, PassSMTP)
        End If

        If SSL = True Then
            Pas = "Setare credențiale - folosește SSL"
            client.EnableSsl = True
        End If

        ' *** /End - Serverul SMTP si conexiunea

        Dim message As System.Net.Mail.MailMessage = Nothing

        ' Checked means one combined message to the recipient typed in the group box. Unchecked
        ' means one message per ticked row, sent to that row's driver address.
        If chkTrimiteNotificariDestinatar.Checked Then
            If cbDestinatar_Nume.Text = "" Then
                MsgBox("Introduceţi numele destinatarului!", MsgBoxStyle.Exclamation, "autoMinder")
                cbDestinatar_Nume.Focus()
                General.FlashComboBox(cbDestinatar_Nume)
                ' The client already exists at this point, so each validation exit disposes it
                ' before leaving.
                client.Dispose()
                Exit Sub
            End If

            If cbDestinatar_Email.Text = "" Then
                MsgBox("Introduceţi adresa de e-mail a destinatarului!", MsgBoxStyle.Exclamation, "autoMinder")
                cbDestinatar_Email.Focus()
                General.FlashComboBox(cbDestinatar_Email)
                client.Dispose()
                Exit Sub
            End If

            Try
                Me.Cursor = Cursors.WaitCursor

                ' *** Continut e-mail
                Dim BodyText As String

                ' The body is built before the message object, so a malformed row value cannot
                ' leave a half-filled message.
                BodyText = "Stimate Domnule/ Stimată Doamnă, " & vbNewLine & vbNewLine & _
                           "Următoarele notificări din autoMinder necesită atenția dumneavoastră:"

                For i = 0 To dgvListaNotificari.Rows.Count - 1
                    If dgvListaNotificari.Rows(i).Cells(0).Value = True Then
                        ' Each ticked row adds a blank line, a vehicle/driver/address line, the
                        ' "Notificări:" line, then the bullet lines from column 5. For a row with
                        ' two alerts, that is two "• ..." lines. A "-" address appears literally
                        ' here, because this mode does not skip it.
                        BodyText = BodyText & vbNewLine & vbNewLine & _
                                    "Autovehicul: " & dgvListaNotificari.Rows(i).Cells(1).Value.ToString & _
                                    ", șofer curent: " & dgvListaNotificari.Rows(i).Cells(2).Value.ToString & _
                                    ", adresă de e-mail șofer: " & dgvListaNotificari.Rows(i).Cells(3).Value.ToString & vbNewLine & _
                                    "Notificări: " & vbNewLine & _
                                    dgvListaNotificari.Rows(i).Cells(5).Value.ToString
                    End If
                Next

                ' The signature uses the sender name exactly as typed in the combo.
                BodyText = BodyText & _
                            vbNewLine & vbNewLine & _
                            "Vă mulțumesc, " & vbNewLine & _
                            cbExpeditor_Nume.Text

                ' *** /End - Continut e-mail
                Pas = "Definire obiect e-mail nou"

                ' The message is assigned to the outer variable so the Finally block can dispose
                ' it if any later step throws.
                message = New System.Net.Mail.MailMessage


                ' ***  From/ In atentia
                Pas = "Definire antet e-mail - FROM"
                ' MailAddress throws on a malformed address. The exception message and Pas then
                ' tell the user that the sender was the problem.
                message.From = New System.Net.Mail.MailAddress(cbExpeditor_Email.Text, cbExpeditor_Nume.Text)

                ' *** Cc:
                If Not cbCC_Email.Text = "" Then
                    ' CC is added only when an e-mail is present. The CC name may be empty and is
                    ' then used as an empty display name.
                    Pas = "Definire antet e-mail - CC"
                    Dim ccAddress As New System.Net.Mail.MailAddress(cbCC_Email.Text, cbCC_Nume.Text)
                    message.CC.Add(ccAddress)
                End If
                ' *** /End - Cc:

                ' *** To:
                Dim ToAddress As New System.Net.Mail.MailAddress(cbDestinatar_Email.Text, cbDestinatar_Nume.Text)
                Pas = "Definire antet e-mail - TO"
                message.To.Add(ToAddress)

                ' *** Subject
                Pas = "Definire antet e-mail - SUBIECT"
                ' The subject uses the recipient name from the group box, not any driver name from
                ' the grid.
                message.Subject = "În atenţia Domnului/Doamnei " & cbDestinatar_Nume.Text & ", alerte autoMinder"

                ' *** Body
                Dim Versiune As Version
                Versiune = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

                BodyText = BodyText & vbNewLine & vbNewLine & _
                           "Acest mesaj a fost expediat folosind autoMinder Agent v" & Versiune.Major & "." & Versiune.Minor & "." & Versiune.Build & "." & Versiune.Revision

                BodyText = BodyText & vbNewLine & _
                           "www.fleet-alerts.example"

                Pas = "Definire antet e-mail - BODY"
                message.Body = BodyText

                Pas = "Definire antet e-mail - IsBodyHtml"
                message.IsBodyHtml = False

                Pas = "Trimitere e-mail (send)"
                ' Send is synchronous, so the UI waits here. The wait cursor set above is the only
                ' feedback the user gets.
                client.Send(message)

                Me.Cursor = Cursors.Arrow

                MsgBox("Mesajul a fost expediat cu succes!", MsgBoxStyle.Information, "autoMinder")

                ' The form closes only after a successful send. After an error it stays open with
                ' every field intact, so the user can correct and retry.
                Me.Close()

            Catch ex As Exception
                Me.Cursor = Cursors.Arrow
                MsgBox("Eroare la expediere:" + vbNewLine + ex.Message + vbNewLine + vbNewLine + "Pas: " + Pas, MsgBoxStyle.Exclamation, "autoMinder")
            Finally
                ' The Finally block runs for both success and failure. The message exists only if
                ' the Try block got past its creation.
                If message IsNot Nothing Then message.Dispose()
                client.Dispose()
            End Try
        Else
            ' reusit counts sent messages. neReusit counts rows skipped for a "-" address and rows
            ' whose message failed.
            Dim reusit As Integer = 0, neReusit As Integer = 0
            Try
                Me.Cursor = Cursors.WaitCursor

                ' One message per checked row. A row whose message fails shows its error and the
                ' loop goes on with the next row.
                For i = 0 To dgvListaNotificari.Rows.Count - 1
                    ' Rows that are not ticked are skipped entirely and do not count toward either
                    ' total.
                    If dgvListaNotificari.Rows(i).Cells(0).Value = True Then


                        Pas = "Definire obiect e-mail nou"
                        ' A new message is made for each row, reusing the outer variable. It is
                        ' disposed at the end of the same iteration.
                        message = New System.Net.Mail.MailMessage


                        ' ***  From/ In atentia
                        Pas = "Definire antet e-mail - FROM"
                        ' The From and CC steps sit outside the per-row Try. If they throw, the
                        ' whole loop stops and control goes to the outer Catch.
                        message.From = New System.Net.Mail.MailAddress(cbExpeditor_Email.Text, cbExpeditor_Nume.Text)

                        ' *** Cc:
                        If Not cbCC_Email.Text = "" Then
                            Pas = "Definire antet e-mail - CC"
                            Dim ccAddress As New System.Net.Mail.MailAddress(cbCC_Email.Text, cbCC_Nume.Text)
                            message.CC.Add(ccAddress)
                        End If

                        ' "-" is the value the Load handler writes when no address was found for
                        ' the driver. Only that value is skipped here. Any other text goes to
                        ' MailAddress, and a malformed one fails this row only.
                        If Not dgvListaNotificari.Rows(i).Cells(3).Value.ToString = "-" Then
                            Try
                                ' *** To:
                                Dim ToAddress As New System.Net.Mail.MailAddress(dgvListaNotificari.Rows(i).Cells(3).Value.ToString, dgvListaNotificari.Rows(i).Cells(2).Value.ToString)
                                Pas = "Definire antet e-mail - TO"
                                message.To.Add(ToAddress)

                                ' *** Subject
                                Pas = "Definire antet e-mail - SUBIECT"
                                ' The subject names both the driver and the registration number,
                                ' so each driver's message can be told apart.
                                message.Subject = "În atenţia Domnului/Doamnei " & dgvListaNotificari.Rows(i).Cells(2).Value.ToString & ", alerte autoMinder - " & dgvListaNotificari.Rows(i).Cells(1).Value.ToString

                                ' *** Continut e-mail
                                Dim BodyMail As String
                                ' Unlike the combined message, this body lists only this row's
                                ' alert lines from column 5.
                                BodyMail = "Stimate Domnule/ Stimată Doamnă, " & vbNewLine & vbNewLine & _
                                "Următoarele notificări pentru autovehiculul " & dgvListaNotificari.Rows(i).Cells(1).Value.ToString & ", necesită atenția dumneavoastră:" & vbNewLine & _
                                dgvListaNotificari.Rows(i).Cells(5).Value.ToString & vbNewLine & _
                                "" & vbNewLine & _
                                "Vă mulțumesc, " & vbNewLine & _
                                cbExpeditor_Nume.Text

                                Dim Versiune As Version
                                Versiune = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

                                BodyMail = BodyMail & vbNewLine & vbNewLine & _
                                            "Acest mesaj a fost expediat folosind autoMinder Agent v" & Versiune.Major & "." & Versiune.Minor & "." & Versiune.Build & "." & Versiune.Revision

                                BodyMail = BodyMail & vbNewLine & _
                                            "www.fleet-alerts.example"
                                ' *** /End - Continut e-mail

                                Pas = "Definire antet e-mail - BODY"
                                message.Body = BodyMail

                                Pas = "Definire antet e-mail - IsBodyHtml"
                                message.IsBodyHtml = False

                                Pas = "Trimitere e-mail (send)"
                                ' The same client sends every row, so the connection settings are
                                ' read only once per click.
                                client.Send(message)

                                ' This counter goes up only after Send returns without throwing.
                                reusit = reusit + 1
                            Catch exRand As Exception
                                ' Each failing row shows its own modal box before the loop moves
                                ' on. With many bad rows, the user must dismiss one box per row.
                                MsgBox("Eroare la expediere:" + vbNewLine + exRand.Message + vbNewLine + vbNewLine + "Pas: " + Pas, MsgBoxStyle.Exclamation, "autoMinder")
                                neReusit = neReusit + 1
                            End Try
                        Else
                            ' The skip is reported twice: as a balloon on frmStatus's tray icon
                            ' and as a modal message box.
                            frmStatus.NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
                            frmStatus.NotifyIcon1.BalloonTipText = "Adresa de e-mail (" & dgvListaNotificari.Rows(i).Cells(3).Value.ToString & ") a șoferului '" & dgvListaNotificari.Rows(i).Cells(2).Value.ToString & "', nu este validă!"
                            frmStatus.NotifyIcon1.ShowBalloonTip(500)
                            MsgBox("Adresa de e-mail (" & dgvListaNotificari.Rows(i).Cells(3).Value.ToString & ") a șoferului '" & dgvListaNotificari.Rows(i).Cells(2).Value.ToString & "', nu este validă!" & vbNewLine & "Mesajul nu a fost transmis!", MsgBoxStyle.Exclamation, "Atenție!")

                            neReusit = neReusit + 1
                        End If


                        Pas = "Distrugere obiect e-mail"
                        ' The message is disposed every iteration, whether it was sent, failed or
                        ' skipped.
                        message.Dispose()

                    End If
                Next
                Me.Cursor = Cursors.Arrow

                frmStatus.NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
                ' For example, with five ticked rows where three send, one has "-" and one fails,
                ' the text reads 3 sent and 2 not sent.
                frmStatus.NotifyIcon1.BalloonTipText = "Au fost expediate cu succes, " & reusit & " mesaj(e)!" & vbNewLine & "Nu au fost expediate " & neReusit & " mesaj(e)!"
                frmStatus.NotifyIcon1.ShowBalloonTip(500)

                MsgBox("Au fost expediate cu succes, " & reusit & " mesaj(e)!" & vbNewLine & "Nu au fost expediate " & neReusit & " mesaj(e)!", MsgBoxStyle.Information, "autoMinder")

                ' The form closes even when some rows failed, because each failure was already
                ' reported for its own row.
                Me.Close()

            Catch ex As Exception
                Me.Cursor = Cursors.Arrow
                ' This Catch is reached only for errors outside the per-row Try, such as a bad
                ' sender or CC address. The summary counts are not shown in that case.
                MsgBox("Eroare la expediere:" + vbNewLine + ex.Message + vbNewLine + vbNewLine + "Pas: " + Pas, MsgBoxStyle.Exclamation, "autoMinder")
            Finally
                If message IsNot Nothing Then message.Dispose()
                client.Dispose()
            End Try
        End If

    End Sub
    Private Sub frmTrimiteNotificariEMail_Autovehicule_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyBase.Dispose()
    End Sub

    Private Sub frmTrimiteNotificariEMail_Autovehicule_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each name/e-mail pair is filled from the contacts. Picking in either combo fills its
        ' partner through the SelectedIndexChanged handlers below.
        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbExpeditor_Nume, cbExpeditor_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbExpeditor_Email, cbExpeditor_Nume)

        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbDestinatar_Nume, cbDestinatar_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbDestinatar_Email, cbDestinatar_Nume)

        ComboBoxFunctions.PopuleazaComboBoxCuContacte(cbCC_Nume, cbCC_Email)
        ComboBoxFunctions.PopuleazaComboBoxCuEmail(cbCC_Email, cbCC_Nume)

        ' Sender and CC defaults are restored from the saved settings. Recipient fields are never
        ' restored and start empty.
        Dim sets As New AppSettings(AppSettings.Config.PrivateFile)

        If sets.GetSetting("ExpeditorNume") = "" Then
            cbExpeditor_Nume.Text = ""
        Else
            cbExpeditor_Nume.Text = sets.GetSetting("ExpeditorNume")
        End If

        If sets.GetSetting("ExpeditorEmail") = "" Then
            cbExpeditor_Email.Text = ""
        Else
            cbExpeditor_Email.Text = sets.GetSetting("ExpeditorEmail")
        End If

        If sets.GetSetting("CCNume") = "" Then
            cbCC_Nume.Text = ""
        Else
            cbCC_Nume.Text = sets.GetSetting("CCNume")
        End If
        If sets.GetSetting("CCEmail") = "" Then
            cbCC_Email.Text = ""
        Else
            cbCC_Email.Text = sets.GetSetting("CCEmail")
        End If

        ' The status bar shows the SMTP address and port as stored, even when they are empty.
        ToolStripStatusLabel5.Text = "Adresă SMTP: " & sets.GetSetting("AdresaServerSMTP") & " (" & sets.GetSetting("PortServerSMTP") & ")"

        ' The SSL label is shown only when the stored text is exactly "True".
        If sets.GetSetting("AutentificareSSL") = "True" Then
            ToolStripStatusLabel6.Visible = True
        Else
            ToolStripStatusLabel6.Visible = False
        End If

        ToolStripStatusLabel3.Text = "Utilizator SMTP: " & sets.GetSetting("UtilizatorServerSMTP")

        ' *** Populeaza DataGridView
        Dim NumarTotalAlerte As Integer = 0
        Dim ConnectionString As String = My.Settings.autoMinderConnectionString
        Dim cnADO As System.Data.SqlClient.SqlConnection
        Dim dtrADO As System.Data.SqlClient.SqlDataReader
        Dim cmdADO As New SqlClient.SqlCommand
        Dim INSQLtreeText As String
        Dim dEmail As String

        Me.Cursor = Cursors.WaitCursor

        ' Each top-level tree node gets its own connection and a fresh full read of MainTable,
        ' which stops at the first matching record.
        For i = 0 To frmStatus.tvAutovehicule.Nodes.Count - 1
            cnADO = New SqlClient.SqlConnection(ConnectionString)

            Try
                cnADO.Open()
                cmdADO = cnADO.CreateCommand

                cmdADO.CommandText = "SELECT NumarInmatriculare, Marca, Model, UtilizatorCurent FROM MainTable"
                dtrADO = cmdADO.ExecuteReader

                While dtrADO.Read() = True

                    ' A record matches only if the node text equals "Marca Model
                    ' (NumarInmatriculare)". For example, make "M", model "X" and number "N1" need
                    ' the node text "M X (N1)". A node that matches no record adds no grid row.
                    If frmStatus.tvAutovehicule.Nodes(i).Text = dtrADO("Marca").ToString & " " & dtrADO("Model").ToString & " (" & dtrADO("NumarInmatriculare").ToString & ")" Then
                        ' inregistrarea curenta (i) este si tvAutovehicule.node(i)
                        ' 1) Determina valorile sub-nodurilor
                        INSQLtreeText = ""
                        ' Child node texts are joined as bullet lines. Children "a" and "b" give
                        ' "• a", a line break, then "• b", and this text becomes column 5.
                        For Each oNode As TreeNode In frmStatus.tvAutovehicule.Nodes(i).Nodes
                            If INSQLtreeText = "" Then
                                INSQLtreeText = "• " & oNode.Text
                            Else
                                INSQLtreeText = INSQLtreeText & vbNewLine & "• " & oNode.Text
                            End If
                        Next

                        ' 2) Determina adresa de e-mail
                        dEmail = SQL.GetDetaliiAngajatByNume("Email", dtrADO("UtilizatorCurent").ToString)

                        ' *** Adauga randul
                        dgvListaNotificari.Rows.Add(New Object() {False, _
                                                                  dtrADO("NumarInmatriculare").ToString, _
                                                                  dtrADO("UtilizatorCurent").ToString, _
                                                                  IIf(dEmail <> "", dEmail, "-"), _
                                                                  frmStatus.tvAutovehicule.Nodes(i).Nodes.Count, _
                                                                  INSQLtreeText})

                        ' The total counts child nodes only for vehicles that matched a record. It
                        ' is shown in the status bar once every node has been processed.
                        NumarTotalAlerte = NumarTotalAlerte + frmStatus.tvAutovehicule.Nodes(i).Nodes.Count

                        ' Leaving at the first match keeps a vehicle from being added twice when
                        ' later records produce the same text.
                        Exit While

                    End If

                End While

                ' The reader is closed only on the normal path. On an exception, the Finally block
                ' below closes the connection instead.
                dtrADO.Close()

            Catch ex As Exception
                ' A failure for one node shows an error and the loop continues with the next node,
                ' so the grid can end up partly filled.
                Me.Cursor = Cursors.Arrow
                MsgBox("Eroare (IntocmesteListaNotificari): " + vbNewLine + "Sursă: " & ex.Source + vbNewLine + _
                       "Mesaj: " + ex.Message, MsgBoxStyle.Exclamation, "autoMinder")
            Finally
                ' The connection and command are released for every node, whether or not the
                ' lookup succeeded.
                cnADO.Close()
                cnADO.Dispose()
                cmdADO.Dispose()
            End Try
        Next

        ' The count is shown after the loop, so it covers every node that matched.
        ToolStripStatusLabel2.Text = NumarTotalAlerte & " alerte"
        ' *** /End - Populeaza DataGridView

        Me.Cursor = Cursors.Arrow

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Clears every tick without changing which rows are in the grid.
        For i = 0 To dgvListaNotificari.Rows.Count - 1
            dgvListaNotificari.Rows(i).Cells(0).Value = False
        Next

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        BifeazaTotiAngajatii()
    End Sub

    Private Sub BifeazaTotiAngajatii()
        ' Ticks every row, including rows whose driver address is "-". In per-driver mode those
        ' rows are still skipped and counted as not sent.
        For i = 0 To dgvListaNotificari.Rows.Count - 1
            dgvListaNotificari.Rows(i).Cells(0).Value = True
        Next
    End Sub

    Private Sub cbExpeditor_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbExpeditor_Nume.DrawItem
        ' Drawing is delegated, so the sender, recipient and CC name combos all render their items
        ' the same way.
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub

    Private Sub cbExpeditor_Nume_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbExpeditor_Nume.SelectedIndexChanged
        ' SelectedIndex is -1 when the text was typed or cleared rather than picked. In that case
        ' the partner combo is left unchanged.
        If sender.SelectedIndex = -1 Then Exit Sub
        ' Items are DataRowView objects, so the combo is bound to rows that have Email and
        ' NumePrenume columns.
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbExpeditor_Email.Text = row.Item("Email").ToString()
    End Sub

    Private Sub cbExpeditor_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbExpeditor_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub

    Private Sub cbExpeditor_Email_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbExpeditor_Email.SelectedIndexChanged
        ' This is the reverse of the name handler: picking an e-mail fills the sender name from
        ' the same row.
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbExpeditor_Nume.Text = row.Item("NumePrenume").ToString()
    End Sub

#Region "Destinatar"
    Private Sub cbDestinatar_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbDestinatar_Nume.DrawItem
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub
    Private Sub cbDestinatar_Nume_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDestinatar_Nume.SelectedIndexChanged
        ' The recipient pair uses the same sync pattern as the sender pair. It only matters when
        ' the group box is enabled.
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbDestinatar_Email.Text = row.Item("Email").ToString()
    End Sub

    Private Sub cbDestinatar_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbDestinatar_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub
    Private Sub cbDestinatar_Email_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDestinatar_Email.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbDestinatar_Nume.Text = row.Item("NumePrenume").ToString()
    End Sub
#End Region

#Region "CC"
    Private Sub cbCC_Nume_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbCC_Nume.DrawItem
        ComboBoxFunctions.cbDrawItemNumeEmail(sender, e)
    End Sub
    Private Sub cbCC_Nume_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCC_Nume.SelectedIndexChanged
        ' The CC pair uses the same sync pattern. An empty CC e-mail makes Button1_Click skip the
        ' CC header entirely.
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbCC_Email.Text = row.Item("Email").ToString()
    End Sub

    Private Sub cbCC_Email_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbCC_Email.DrawItem
        ComboBoxFunctions.cbDrawItemEmailNume(sender, e)
    End Sub
    Private Sub cbCC_Email_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCC_Email.SelectedIndexChanged
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim row As System.Data.DataRowView = sender.Items(sender.SelectedIndex)
        cbCC_Nume.Text = row.Item("NumePrenume").ToString()
    End Sub
#End Region


    Private Sub chkTrimiteNotificariDestinatar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTrimiteNotificariDestinatar.CheckedChanged
        ' The recipient group box is enabled only in single-recipient mode, because per-driver
        ' mode takes each address from the grid.
        If chkTrimiteNotificariDestinatar.Checked Then
            GroupBox3.Enabled = True
            ToolStripStatusLabel1.Text = "Bifați autovehiculele ale cărora notificări doriți să le trimiteți prin e-mail."
        Else
            GroupBox3.Enabled = False
            ToolStripStatusLabel1.Text = "Bifați șoferii cărora doriți să le trimiteți notificările prin e-mail."
        End If
        ' The recipient fields are cleared on every toggle, so a name or address left from the
        ' other mode is never sent.
        cbDestinatar_Nume.Text = ""
        cbDestinatar_Email.Text = ""
    End Sub

End Class
