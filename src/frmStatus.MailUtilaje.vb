Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Windows.Forms

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one grid row per machine node in tvUtilaje. The columns are: checkbox (False), serial
    ''' number, alert count, and bulleted alert text. The single-recipient sender reads columns 1
    ''' and 3.
    ''' </summary>
    Private Sub IntocmesteListaNotificariUtilaje()
        General.LogIt("Start 'IntocmesteListaNotificariUtilaje'")
        Dim nCounter As Integer = 0
        Dim ConnString As String = My.Settings.autoMinderConnectionString
        Dim SQLConn As SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLdr As SqlDataReader
        Dim sAlerte As String
        Me.Cursor = Cursors.WaitCursor
        General.LogIt("Start întocmire mesaje notificare utilaje")

        For nTreeNode As Integer = 0 To tvUtilaje.Nodes.Count - 1
            ' A new connection is opened and the whole Utilaje table is scanned for each tree
            ' node.
            SQLConn = New SqlConnection(ConnString)
            Try
                SQLConn.Open()
                SQLcmd = SQLConn.CreateCommand
                SQLcmd.CommandText = "SELECT Seria, Marca, Model FROM Utilaje"
                SQLdr = SQLcmd.ExecuteReader()
                While SQLdr.Read
                    ' The node text must equal "Marca Model (Seria)" exactly. Otherwise the
                    ' machine gets no row and adds nothing to nCounter.
                    If tvUtilaje.Nodes(nTreeNode).Text = SQLdr.Item("Marca").ToString & " " & SQLdr.Item("Model").ToString & " (" & SQLdr.Item("Seria").ToString & ")" Then
                        sAlerte = ""
                        For Each TN As TreeNode In tvUtilaje.Nodes(nTreeNode).Nodes
                            ' Each child node becomes one bulleted line. The first line has no
                            ' leading line break.
                            sAlerte = IIf(sAlerte = "", "• " & TN.Text, sAlerte & vbCrLf & "• " & TN.Text)
                        Next
                        dgvNotificariUtilaje.Rows.Add(False, SQLdr.Item("Seria").ToString, tvUtilaje.Nodes(nTreeNode).Nodes.Count, sAlerte)
                        nCounter += tvUtilaje.Nodes(nTreeNode).Nodes.Count
                        ' Only the first matching row is used for each node.
                        Exit While
                    End If
                End While
                SQLdr.Close()
            Catch ex As Exception
                Me.Cursor = Cursors.Arrow
                ' An error is logged for that node only, and the loop continues with the next one.
                General.LogIt("Eroare (IntocmesteListaNotificariUtilaje): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
            Finally
                SQLConn.Close()
                SQLConn.Dispose()
                SQLcmd.Dispose()
            End Try
        Next
        ToolStripStatusLabel2.Text = nCounter & " alerte"
        General.LogIt("--------------------------------------------")
        ' The log line uses the singular form for exactly one alert and the plural for every other
        ' count, including 0.
        General.LogIt(IIf(nCounter = 1, "1 alertă de expediat", nCounter.ToString & " alerte de expediat"))
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Sends a single plain-text message with every grid row to one fixed recipient. Any missing
    ''' required setting is logged and ends the process through End.
    ''' </summary>
    Private Sub SilentSend_RunAsAService_Utilaje_OneEmail()

        'Verifică datele ...

        If General.sFROM_Name = "" Then
            General.LogIt("EROARE: Introduceţi numele expeditorului în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: FROM_Name")
        End If

        If General.sFROM_Email = "" Then
            General.LogIt("EROARE: Introduceţi adresa de e-mail a expeditorului în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: FROM_Email")
        End If

        If General.sOnlyOne_Name = "" Then
            General.LogIt("EROARE: Introduceţi numele destinatarului unic în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: OnlyOne_Name")
        End If

        If General.sOnlyOne_Email = "" Then
            General.LogIt("EROARE: Introduceţi adresa de e-mail a destinatarului unic în opțiunile aplicației!")
            End
        Else
            General.LogIt("OK: OnlyOne_Email")
        End If

        If General.sSMTPHost = "" Then
            General.LogIt("EROARE: Nu a fost setată adresa serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        End If

        ' The host check logs nothing on success, unlike the other checks.
        If General.sSMTPPort = "" Then
            General.LogIt("EROARE: Nu a fost setat portul serverului SMTP! Verificaţi setările aplicaţiei (butonul 'Opțiuni')!")
            End
        Else
            General.LogIt("OK: SMTP Port")
        End If

        'End of Verificări Date

        Dim mySMTPClient As New Net.Mail.SmtpClient(General.sSMTPHost, CInt(General.sSMTPPort))

        mySMTPClient.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network

        'Config SMTP Server:
        If General.bAuthSMTP = True Then
            mySMTPClient.UseDefaultCredentials = False
            mySMTPClient.Credentials = New Net.NetworkCredential(General.sSMTPUser, General.sSMTPPass)
        End If

        'Config SSL
        If General.bSMTPServerSSLAuthenitification = True Then
            mySMTPClient.EnableSsl = True
        End If

        'Send Your Email Using Smtp:
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim sEmailMessage As String = _
            "Stimate Domnule/ Stimată Doamnă, " & vbCrLf & vbCrLf & _
            "Următoarele notificări din autoMinder necesită atenția dumneavoastră:"

            ' Every grid row is appended as a block: "Utilaj:" with the serial, then "Notificări:"
            ' with the bulleted alerts. With no rows, the body has only the greeting and closing.
            For nRow As Integer = 0 To dgvNotificariUtilaje.Rows.Count - 1
                sEmailMessage += vbCrLf & vbCrLf & "Utilaj: " & dgvNotificariUtilaje.Rows(nRow).Cells(1).Value.ToString & vbCrLf & _
                 "Notificări: " & vbCrLf & dgvNotificariUtilaje.Rows(nRow).Cells(3).Value.ToString
            Next

            sEmailMessage += vbCrLf & vbCrLf & "Vă mulțumesc, " & vbCrLf & General.sFROM_Name

            'Create Your New Mail Message
            Dim MyMessage As New Net.Mail.MailMessage
            'Set Your Email From
            MyMessage.From = New System.Net.Mail.MailAddress(General.sFROM_Email, General.sFROM_Name)

            'Set CC
            If General.sCC_Email <> "" Then
                ' The CC is optional and is added only when its address is set.
                Dim MyEmailAddressCC As New Net.Mail.MailAddress(General.sCC_Email, General.sCC_Name)
                'Add Your CC Email To 
                MyMessage.CC.Add(MyEmailAddressCC)
                General.LogIt("OK: CC Email and Name")
            End If

            'Set Your Email To (One Email)
            'Mesajul este trimis numai către "sOnlyOne_Email"
            Dim MyEmailAddress2 As New Net.Mail.MailAddress(General.sOnlyOne_Email, General.sOnlyOne_Name)
            'Add Your Email To 
            MyMessage.To.Add(MyEmailAddress2)

            'Sender Info
            MyMessage.Subject = "În atenţia Domnului/Doamnei " & General.sOnlyOne_Name & ", alerte autoMinder - utilaje"

            'Add version
            Dim version As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

            sEmailMessage += vbCrLf & vbCrLf & "Acest mesaj a fost expediat folosind autoMinder Agent v" & version.Major & "." & version.Minor & "." & version.Build & "." & version.Revision
            sEmailMessage += vbCrLf & "www.product-site.example"

            MyMessage.Body = sEmailMessage
            MyMessage.IsBodyHtml = False

            ' A failed send jumps to the Catch, so the message is not disposed there. Both paths
            ' then end the process.
            mySMTPClient.Send(MyMessage)
            MyMessage.Dispose()

            Me.Cursor = Cursors.Arrow

            General.LogIt("--------------------------------------------")
            General.LogIt("Mesajul a  fost expediat cu succes!")
            General.LogIt("--------------------------------------------")
            General.LogIt("Expedierea a fost finalizată!")
            General.LogIt("--------------------------------------------")
            End
        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            General.LogIt("--------------------------------------------")
            General.LogIt("Eroare la expediere:")
            General.LogIt(ex.Message)
            General.LogIt("--------------------------------------------")
            End
        End Try

    End Sub

End Class
