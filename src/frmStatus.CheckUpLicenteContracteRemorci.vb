' Checks three kinds of records against today's date: licences, contracts, and trailers with their
' registration, leasing, insurance and technical-inspection documents. Each kind fills its own
' tree view, with red child nodes for items already expired and orange ones for items inside their
' advance-notice window. Each routine runs the same steps: announce the scan, reset its two
' counters in General, size pbNotificari, read the rows, and build one parent node per record,
' kept only if it gained a child. When chkDoarAlerteDepasite is checked, notice alerts are
' suppressed so only expired items are listed. General.bParamStart decides whether progress and
' errors go to the log or to the tray balloon and message boxes.
Imports System.Data.SqlClient

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

#Region " Check-up"
    ''' <summary>
    ''' Rebuilds tvLicente from every row of Administrare_Licente and recounts
    ''' General.nLicente_AlerteExpirate and General.nLicente_AlerteInPerioadaNotificare.
    ''' </summary>
    Private Sub DoCheckUp_Licente()
        Me.Cursor = Cursors.WaitCursor
        ' When General.bParamStart is set, the scan reports only through General.LogIt and shows
        ' no balloon; the same flag chooses log over MsgBox in the Catch below.
        If General.bParamStart Then
            General.LogIt("--------------------------------------------")
            General.LogIt("Se verifică status notificări licente.")
            General.LogIt("--------------------------------------------")
        Else
            Me.NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            Me.NotifyIcon1.BalloonTipText = "Vă rog așteptați! Se verifică status notificări licențe..."
            Me.NotifyIcon1.ShowBalloonTip(500)
        End If

        ' Counters are zeroed so they reflect only this pass; each red or orange child added below
        ' raises one of them by one.
        General.nLicente_AlerteExpirate = 0
        General.nLicente_AlerteInPerioadaNotificare = 0

        ' The checkbox is hidden while scanning, but its CheckState is still read inside the loop,
        ' so the filter chosen before the call holds for the whole pass.
        Me.chkDoarAlerteDepasite.Visible = False
        ' The start time is passed unchanged to GetSecundeRamase on every row.
        Dim dtTimpPornireCatalogare As Date = Date.Now
        Me.lblSecundeRamase.Visible = True
        Me.pbNotificari.Visible = True

        ' The bar's maximum comes from a separate SQL.GetNumarInregistrari call on the same table
        ' with an empty second argument, made before the SELECT runs.
        Me.pbNotificari.Maximum = SQL.GetNumarInregistrari("Administrare_Licente", "")
        Me.pbNotificari.Value = 0

        'Preluarea informatiilor din baza de date
        Dim ConnectionString As String = My.Settings.autoMinderConnectionString
        Dim SQLConnection As SqlConnection
        Dim SQLCommand As New SqlCommand
        Dim SQLReader As SqlDataReader

        ' The tree is cleared before reading so a second scan does not stack nodes on the first;
        ' if the query fails, the tree stays empty.
        Me.tvLicente.Nodes.Clear()
        SQLConnection = New SqlConnection(ConnectionString)

        Try
            SQLConnection.Open()
            SQLCommand = SQLConnection.CreateCommand

            ' No WHERE clause, so every licence is read and filtering by Status and dates happens
            ' in the loop.
            SQLCommand.CommandText = "SELECT LicentaID, Denumire, Posesor, Serie, Numar, ValabilaDeLa, ValabilaPanaLa, NotificareInAvans, Status FROM Administrare_Licente"

            Dim vNodeLicentaID, vNodeDenumire, vNodePosesor, vNodeSerie, vNodeNumar, vNodeAbonamentDeLa, vNodeAbonamentPanaLa, vNodeNotificareInAvans, vNodeStatus As Object
            Dim dtDataLicenta As Date

            SQLReader = SQLCommand.ExecuteReader

            ' Any exception in a row jumps to the Catch and ends the loop, leaving the parents
            ' already added in the tree. Examples are a NULL Status or ValabilaPanaLa failing its
            ' Boolean or Date conversion, or a non-numeric NotificareInAvans failing CInt.
            While SQLReader.Read

                vNodeLicentaID = SQLReader.Item("LicentaID")
                vNodeDenumire = SQLReader.Item("Denumire")
                vNodePosesor = SQLReader.Item("Posesor")
                vNodeSerie = SQLReader.Item("Serie")
                vNodeNumar = SQLReader.Item("Numar")
                vNodeAbonamentDeLa = SQLReader.Item("ValabilaDeLa")
                vNodeAbonamentPanaLa = SQLReader.Item("ValabilaPanaLa")
                vNodeNotificareInAvans = SQLReader.Item("NotificareInAvans")
                vNodeStatus = SQLReader.Item("Status")

                ' The parent is labelled with the holder's name and attached to the tree only if
                ' one of the branches below gives it a child.
                Dim nodDataAbonament As New TreeNode(vNodePosesor.ToString, 5, 5)

                ' A true Status skips the licence entirely, so it raises no alert whatever its
                ' dates are.
                If Not CBool(vNodeStatus) Then
                    'Verifica daca se afla in perioada de notificare
                    dtDataLicenta = vNodeAbonamentPanaLa
                    ' The expiry test comes first and does not depend on the checkbox, so expired
                    ' licences are listed in both filter modes.
                    If General.compareDates(dtDataLicenta, Date.Today) = DateCompareType.Passed Then
                        'Licenta expirata
                        nodDataAbonament.Nodes.Add("licenta_depasita" & vNodeLicentaID.ToString, "Licența '" & vNodeDenumire.ToString & "', seria '" & vNodeSerie & "', numărul " & vNodeNumar & ", emisă la data " & Format(vNodeAbonamentDeLa, "dd.MM.yyyy") & ", cu posesorul '" & vNodePosesor.ToString & "', a expirat pe data de " & Format(vNodeAbonamentPanaLa, "dd.MM.yyyy") & "!", 8, 8)
                        ' The key "licenta_depasita" plus the ID is used to look the new child up
                        ' again to colour it.
                        nodDataAbonament.Nodes("licenta_depasita" & vNodeLicentaID.ToString).ForeColor = Color.Red
                        General.nLicente_AlerteExpirate = General.nLicente_AlerteExpirate + 1
                    Else
                        ' Notice alerts are produced only when the checkbox is unchecked.
                        If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                            ' A NotificareInAvans of 0 turns the advance notice off for this
                            ' licence.
                            If vNodeNotificareInAvans.ToString <> "0" Then
                                ' The offset is -1 * N - 1, so N = 10 gives AddDays(-11): the
                                ' alert fires once compareDates reports expiry minus 11 days as
                                ' Passed relative to today.
                                If General.compareDates(dtDataLicenta.AddDays(-1 * CInt(vNodeNotificareInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                    Dim dtDiferenta As TimeSpan
                                    ' Days counts whole days from today to expiry, so an expiry 8
                                    ' days ahead shows 8; any time part on the stored date is
                                    ' truncated.
                                    dtDiferenta = dtDataLicenta.Subtract(Date.Today)
                                    nodDataAbonament.Nodes.Add("licenta_notificare" & vNodeLicentaID.ToString, "Licenţa '" & vNodeDenumire.ToString & "', seria '" & vNodeSerie & "', numărul " & vNodeNumar & ", emisă la data " & Format(vNodeAbonamentDeLa, "dd.MM.yyyy") & ", cu posesorul '" & vNodePosesor.ToString & "', va expira pe data de " & Format(vNodeAbonamentPanaLa, "dd.MM.yyyy") & "! Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 8, 8)
                                    nodDataAbonament.Nodes("licenta_notificare" & vNodeLicentaID.ToString).ForeColor = Color.DarkOrange
                                    General.nLicente_AlerteInPerioadaNotificare = General.nLicente_AlerteInPerioadaNotificare + 1
                                End If
                            End If
                        End If
                    End If
                End If

                ' Records with no alert never appear, so an empty tree means nothing to report.
                If nodDataAbonament.Nodes.Count <> 0 Then
                    Me.tvLicente.Nodes.Add(nodDataAbonament)
                End If

                GetSecundeRamase(dtTimpPornireCatalogare)    ' Temporizator
            End While
            ' The reader is closed here only on success; on failure, closing the connection in the
            ' Finally still releases it.
            SQLReader.Close()

        Catch exc As Exception
            If General.bParamStart Then
                General.LogIt("Eroare 'DoCheckUp_Licente': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message)
            Else
                MsgBox("Eroare 'DoCheckUp_Licente': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message, MsgBoxStyle.Exclamation, "autoMinder")
            End If
        Finally
            ' Close and Dispose run on both success and failure, so no connection outlives the
            ' call.
            SQLConnection.Close()
            SQLConnection.Dispose()
        End Try

        ' These UI resets sit outside the Try, so the checkbox and cursor are restored even after
        ' an error.
        Me.pbNotificari.Visible = False
        Me.chkDoarAlerteDepasite.Visible = True
        Me.lblSecundeRamase.Visible = False

        Me.tvLicente.ExpandAll()
        ' The first parent is selected only when at least one exists, because Nodes(0) on an empty
        ' collection would throw.
        If Me.tvLicente.Nodes.Count <> 0 Then Me.tvLicente.SelectedNode = Me.tvLicente.Nodes(0)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Rebuilds tvContracte from Administrare_Contracte and recounts
    ''' General.nContracte_AlerteExpirate and General.nContracte_AlerteInPerioadaNotificare, using
    ''' the same steps as the licence scan.
    ''' </summary>
    Private Sub DoCheckUp_Contracte()
        Me.Cursor = Cursors.WaitCursor
        If General.bParamStart Then
            General.LogIt("--------------------------------------------")
            General.LogIt("Se verifică status notificări contracte.")
            General.LogIt("--------------------------------------------")
        Else
            Me.NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            Me.NotifyIcon1.BalloonTipText = "Vă rog așteptați! Se verifică status notificări contracte..."
            Me.NotifyIcon1.ShowBalloonTip(500)
        End If

        ' Reset per pass; raised once for each red or orange child added below.
        General.nContracte_AlerteExpirate = 0
        General.nContracte_AlerteInPerioadaNotificare = 0

        Me.chkDoarAlerteDepasite.Visible = False
        Dim dtTimpPornireCatalogare As Date = Date.Now
        Me.lblSecundeRamase.Visible = True
        Me.pbNotificari.Visible = True

        ' The bar's maximum is taken from a separate count on Administrare_Contracte before the
        ' SELECT runs.
        Me.pbNotificari.Maximum = SQL.GetNumarInregistrari("Administrare_Contracte", "")
        Me.pbNotificari.Value = 0

        'Preluarea informatiilor din baza de date
        Dim ConnectionString As String = My.Settings.autoMinderConnectionString
        Dim SQLConnection As SqlConnection
        Dim SQLCommand As New SqlCommand
        Dim SQLReader As SqlDataReader

        Me.tvContracte.Nodes.Clear()
        SQLConnection = New SqlConnection(ConnectionString)

        Try
            SQLConnection.Open()
            SQLCommand = SQLConnection.CreateCommand

            ' All contracts are read; a completed contract is filtered out by ContractDerulat in
            ' the loop.
            SQLCommand.CommandText = "SELECT ContracteID, NrContract, DataContract, Furnizor, DataExpirarii, NotificareAvans, ContractDerulat FROM Administrare_Contracte"

            Dim vNodeContracteID, vNodeNrContract, vNodeDataContract, vNodeFurnizor, vNodeDataExpirare, vNodeNotificareInAvans, vNodeContractDerulat As Object
            Dim dtDataContract As Date

            SQLReader = SQLCommand.ExecuteReader

            While SQLReader.Read

                vNodeContracteID = SQLReader.Item("ContracteID")
                vNodeNrContract = SQLReader.Item("NrContract")
                vNodeDataContract = SQLReader.Item("DataContract")
                vNodeFurnizor = SQLReader.Item("Furnizor")
                vNodeDataExpirare = SQLReader.Item("DataExpirarii")
                vNodeNotificareInAvans = SQLReader.Item("NotificareAvans")
                vNodeContractDerulat = SQLReader.Item("ContractDerulat")

                ' The parent label joins the contract number and date with a backslash, for
                ' example "Contract 12\05.03.2020" is the shape produced.
                Dim nodDataContract As New TreeNode("Contract " & vNodeNrContract.ToString & "\" & Format(vNodeDataContract, "dd.MM.yyyy"), 23, 23)

                ' A true ContractDerulat skips the contract, so a completed contract never raises
                ' an alert.
                If Not CBool(vNodeContractDerulat) Then
                    'Verifica daca se afla in perioada de notificare
                    dtDataContract = vNodeDataExpirare
                    ' A NULL DataExpirarii fails the assignment to Date above and ends the loop
                    ' through the Catch.
                    If General.compareDates(dtDataContract, Date.Today) = DateCompareType.Passed Then
                        'Contract expirat
                        nodDataContract.Nodes.Add("contract_depasit" & vNodeContracteID.ToString, "Contractul " & vNodeNrContract.ToString & "\" & Format(vNodeDataContract, "dd.MM.yyyy") & ", încheiat cu '" & vNodeFurnizor.ToString & "' a expirat pe data de " & Format(vNodeDataExpirare, "dd.MM.yyyy") & "!", 23, 23)
                        nodDataContract.Nodes("contract_depasit" & vNodeContracteID.ToString).ForeColor = Color.Red
                        General.nContracte_AlerteExpirate = General.nContracte_AlerteExpirate + 1
                    Else
                        If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                            ' This test is on an empty string, not "0": a NULL NotificareAvans
                            ' (whose ToString is empty) skips the notice. A value of 0 still runs
                            ' the check with AddDays(-1), one day before expiry.
                            If vNodeNotificareInAvans.ToString <> "" Then
                                ' With N = 5 the offset is -1 * 5 - 1 = -6, so the notice
                                ' threshold is the expiry date minus 6 days.
                                If General.compareDates(dtDataContract.AddDays(-1 * CInt(vNodeNotificareInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                    Dim dtDiferenta As TimeSpan
                                    dtDiferenta = dtDataContract.Subtract(Date.Today)
                                    nodDataContract.Nodes.Add("contract_notificare" & vNodeContracteID.ToString, "Contractul " & vNodeNrContract.ToString & "\" & Format(vNodeDataContract, "dd.MM.yyyy") & ", încheiat cu '" & vNodeFurnizor.ToString & "' va expira pe data de " & Format(vNodeDataExpirare, "dd.MM.yyyy") & ". Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 23, 23)
                                    nodDataContract.Nodes("contract_notificare" & vNodeContracteID.ToString).ForeColor = Color.DarkOrange
                                    General.nContracte_AlerteInPerioadaNotificare = General.nContracte_AlerteInPerioadaNotificare + 1
                                End If
                            End If
                        End If
                    End If
                End If

                ' Contracts without an alert are left out of the tree.
                If nodDataContract.Nodes.Count <> 0 Then
                    Me.tvContracte.Nodes.Add(nodDataContract)
                End If
                ' Called once per contract row with the start time captured before the loop.
                GetSecundeRamase(dtTimpPornireCatalogare)    ' Temporizator
            End While
            SQLReader.Close()

        Catch exc As Exception
            If General.bParamStart Then
                General.LogIt("Eroare 'DoCheckUp_Contracte': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message)
            Else
                MsgBox("Eroare 'DoCheckUp_Contracte': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message, MsgBoxStyle.Exclamation, "autoMinder")
            End If
        Finally
            SQLConnection.Close()
            SQLConnection.Dispose()
        End Try

        Me.pbNotificari.Visible = False
        Me.chkDoarAlerteDepasite.Visible = True
        Me.lblSecundeRamase.Visible = False

        ' All parents are expanded so each alert text is visible without clicking.
        Me.tvContracte.ExpandAll()
        If Me.tvContracte.Nodes.Count <> 0 Then Me.tvContracte.SelectedNode = Me.tvContracte.Nodes(0)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub


    ''' <summary>
    ''' Rebuilds tvRemorci with one parent per trailer. Up to four document checks per detail row
    ''' add children under it, and General.nRemorci_AlerteExpirate and
    ''' General.nRemorci_AlerteInPerioadaNotificare are recounted across all of them together.
    ''' </summary>
    Private Sub DoCheckUp_Remorci()
        Me.Cursor = Cursors.WaitCursor
        If General.bParamStart Then
            General.LogIt("--------------------------------------------")
            General.LogIt("Se verifică status notificări remorci.")
            General.LogIt("--------------------------------------------")
        Else
            Me.NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            Me.NotifyIcon1.BalloonTipText = "Vă rog așteptați! Se verifică status notificări remorci..."
            Me.NotifyIcon1.ShowBalloonTip(500)
        End If

        General.nRemorci_AlerteExpirate = 0
        General.nRemorci_AlerteInPerioadaNotificare = 0

        Me.chkDoarAlerteDepasite.Visible = False
        Dim dtTimpPornireCatalogare As Date = Date.Now
        Me.lblSecundeRamase.Visible = True
        Me.pbNotificari.Visible = True

        ' The bar's maximum is the count of Remorci rows, one per outer loop pass, not the number
        ' of document checks.
        Me.pbNotificari.Maximum = SQL.GetNumarInregistrari("Remorci", "")
        Me.pbNotificari.Value = 0

        'Preluarea informatiilor din baza de date
        Dim ConnectionString As String = My.Settings.autoMinderConnectionString
        Dim SQLConnection As SqlConnection
        Dim SQLCommand As New SqlCommand
        Dim SQLReader As SqlDataReader

        Me.tvRemorci.Nodes.Clear()
        SQLConnection = New SqlConnection(ConnectionString)

        Try
            ' CreateCommand only needs the connection object, so creating the command before Open
            ' works.
            SQLCommand = SQLConnection.CreateCommand

            SQLCommand.CommandText = "SELECT RemorcaID, NumarInmatriculare FROM Remorci"
            SQLConnection.Open()
            SQLReader = SQLCommand.ExecuteReader

            ' Each trailer's detail query runs inside this loop while the outer reader stays open.
            While SQLReader.Read
                Dim vNodeRemorcaID, vNodeNumarInmatriculare As Object

                vNodeRemorcaID = SQLReader.Item("RemorcaID")
                vNodeNumarInmatriculare = SQLReader.Item("NumarInmatriculare")

                ' This single date is reused by all four checks; each one assigns it before
                ' comparing, so no value carries over between them.
                Dim dtDataExpirare As Date
                ' The parent is labelled with the registration number and kept only if a detail
                ' check adds a child.
                Dim nodRemorca As New TreeNode("Remorca  '" & vNodeNumarInmatriculare.ToString & "'", 5, 5)

                'Stabilim info remorca
                Dim SQLConnection2 As SqlConnection
                Dim SQLCommand2 As New SqlCommand
                Dim SQLReader2 As SqlDataReader

                ' A separate connection is needed because the outer reader still holds
                ' SQLConnection. SqlClient refuses a second command on a connection with an open
                ' reader unless multiple active result sets are enabled.
                SQLConnection2 = New SqlConnection(ConnectionString)

                Try
                    SQLCommand2 = SQLConnection2.CreateCommand

                    SQLCommand2.CommandText = "SELECT CI_DataExpirariiChk, CL_Check, CI_DataInmatricularii, CI_DataExpirarii, CI_NotificareaInAvans, " & _
                      "CL_DataExpirarii, CL_DataContract, CL_NrContract, CL_NotificareaInAvans, " & _
                      "CT_Executant, CT_ValabilaDeLa, CT_ValabilaPanaLa, CT_NotificareaInAvans, " & _
                      "Asig_Asigurator, Asig_NrPolita, Asig_ValabilaDeLa, Asig_ValabilaPanaLa, Asig_NotificareaInAvans " & _
                      "FROM RemorciDetalii WHERE RemorcaID=@RemorcaID"
                    ' The trailer ID is bound as a parameter rather than concatenated into the SQL
                    ' text.
                    SQLCommand2.Parameters.AddWithValue("@RemorcaID", vNodeRemorcaID)
                    SQLConnection2.Open()
                    SQLReader2 = SQLCommand2.ExecuteReader

                    ' Every detail row found for the trailer is checked, and all resulting alerts
                    ' go under the same parent node.
                    While SQLReader2.Read
                        Dim vNodeCI_DataExpirariiChk, vNodeCL_Check As Object

                        ' The registration check runs only when CI_DataExpirariiChk is true, and
                        ' the leasing check only when CL_Check is true; insurance and technical
                        ' inspection are always checked.
                        vNodeCI_DataExpirariiChk = SQLReader2.Item("CI_DataExpirariiChk")
                        vNodeCL_Check = SQLReader2.Item("CL_Check")

                        'Certificatul de inmatriculare
                        If CBool(vNodeCI_DataExpirariiChk) Then
                            Dim vNodeCI_DataInmatricularii, vNodeCI_DataExpirarii, vNodeCI_NotificareaInAvans As Object

                            vNodeCI_DataInmatricularii = SQLReader2.Item("CI_DataInmatricularii")
                            vNodeCI_DataExpirarii = SQLReader2.Item("CI_DataExpirarii")
                            vNodeCI_NotificareaInAvans = SQLReader2.Item("CI_NotificareaInAvans")

                            'Verificam certificatul de inmatriculare
                            dtDataExpirare = vNodeCI_DataExpirarii
                            ' An expired registration certificate is reported in both filter
                            ' modes.
                            If General.compareDates(dtDataExpirare, Date.Today) = DateCompareType.Passed Then
                                nodRemorca.Nodes.Add("CI_depasit" & vNodeRemorcaID.ToString, "Certificatul de înmatriculare emis la data de " & Format(vNodeCI_DataInmatricularii, "dd.MM.yyyy") & ", a expirat pe " & Format(vNodeCI_DataExpirarii, "dd.MM.yyyy") & "!", 6, 6)
                                nodRemorca.Nodes("CI_depasit" & vNodeRemorcaID.ToString).ForeColor = Color.Red
                                General.nRemorci_AlerteExpirate = General.nRemorci_AlerteExpirate + 1
                            Else
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    ' A value of 0 disables the advance notice for the
                                    ' registration certificate.
                                    If vNodeCI_NotificareaInAvans.ToString <> "0" Then
                                        ' Same threshold rule as elsewhere: N = 30 gives
                                        ' AddDays(-31) before the certificate's expiry.
                                        If General.compareDates(dtDataExpirare.AddDays(-1 * CInt(vNodeCI_NotificareaInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                            Dim dtDiferenta As TimeSpan
                                            dtDiferenta = dtDataExpirare.Subtract(Date.Today)
                                            nodRemorca.Nodes.Add("CI_notificare" & vNodeRemorcaID.ToString, "Certificatul de înmatriculare emis la data de " & Format(vNodeCI_DataInmatricularii, "dd.MM.yyyy") & ", se află în perioada de notificare! Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 6, 6)
                                            nodRemorca.Nodes("CI_notificare" & vNodeRemorcaID.ToString).ForeColor = Color.DarkOrange
                                            General.nRemorci_AlerteInPerioadaNotificare = General.nRemorci_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'Contractul de leasing
                        If CBool(vNodeCL_Check) Then
                            ' Leasing fields are read only inside this branch, so their values
                            ' matter only when CL_Check is set.
                            Dim vNodeCL_DataExpirarii, vNodeCL_DataContract, vNodeCL_NrContract, vNodeCL_NotificareaInAvans As Object

                            vNodeCL_DataExpirarii = SQLReader2.Item("CL_DataExpirarii")
                            vNodeCL_DataContract = SQLReader2.Item("CL_DataContract")
                            vNodeCL_NrContract = SQLReader2.Item("CL_NrContract")
                            vNodeCL_NotificareaInAvans = SQLReader2.Item("CL_NotificareaInAvans")

                            'Verificam contractul de leasing
                            dtDataExpirare = vNodeCL_DataExpirarii
                            ' An expired leasing contract counts toward the same expired counter
                            ' as the other trailer documents.
                            If General.compareDates(dtDataExpirare, Date.Today) = DateCompareType.Passed Then
                                nodRemorca.Nodes.Add("CL_expirat" & vNodeRemorcaID.ToString, "Contracul de leasing nr. " & vNodeCL_NrContract.ToString & "\" & Format(vNodeCL_DataContract, "dd.MM.yyyy") & ", a expirat pe data de " & Format(vNodeCL_DataExpirarii, "dd.MM.yyyy") & "!", 8, 8)
                                nodRemorca.Nodes("CL_expirat" & vNodeRemorcaID.ToString).ForeColor = Color.Red
                                General.nRemorci_AlerteExpirate = General.nRemorci_AlerteExpirate + 1
                            Else
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    ' A leasing notice of 0 disables the advance warning for this
                                    ' contract.
                                    If vNodeCL_NotificareaInAvans.ToString <> "0" Then
                                        If General.compareDates(dtDataExpirare.AddDays(-1 * CInt(vNodeCL_NotificareaInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                            Dim dtDiferenta As TimeSpan
                                            dtDiferenta = dtDataExpirare.Subtract(Date.Today)
                                            nodRemorca.Nodes.Add("CL_notificare" & vNodeRemorcaID.ToString, "Contracul de leasing nr. " & vNodeCL_NrContract.ToString & "\" & Format(vNodeCL_DataContract, "dd.MM.yyyy") & ", se află în perioada de notificare! Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 8, 8)
                                            nodRemorca.Nodes("CL_notificare" & vNodeRemorcaID.ToString).ForeColor = Color.DarkOrange
                                            General.nRemorci_AlerteInPerioadaNotificare = General.nRemorci_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'asiguarea remorcii
                        Dim vNodeAsig_Asigurator, vNodeAsig_NrPolita, vNodeAsig_ValabilaDeLa, vNodeAsig_ValabilaPanaLa As Object
                        ' Insurance fields are read for every detail row, so a NULL
                        ' Asig_ValabilaPanaLa fails the Date assignment and ends this trailer's
                        ' detail read.
                        Dim vNodeAsig_NotificareInAvans As Object

                        vNodeAsig_Asigurator = SQLReader2.Item("Asig_Asigurator")
                        vNodeAsig_NrPolita = SQLReader2.Item("Asig_NrPolita")
                        vNodeAsig_ValabilaDeLa = SQLReader2.Item("Asig_ValabilaDeLa")
                        vNodeAsig_ValabilaPanaLa = SQLReader2.Item("Asig_ValabilaPanaLa")
                        vNodeAsig_NotificareInAvans = SQLReader2.Item("Asig_NotificareaInAvans")

                        'verificam asigurarea
                        dtDataExpirare = vNodeAsig_ValabilaPanaLa
                        ' The expired-policy check applies in both filter modes.
                        If General.compareDates(dtDataExpirare, Date.Today) = DateCompareType.Passed Then
                            'Polita a expirat
                            nodRemorca.Nodes.Add("Asig_expirat" & vNodeRemorcaID.ToString, "Poliţa de asigurare nr. " & vNodeAsig_NrPolita.ToString & ", încheiată la data de " & Format(vNodeAsig_ValabilaDeLa, "dd.MM.yyyy") & ", cu " & vNodeAsig_Asigurator.ToString & ", a expirat pe data de " & Format(vNodeAsig_ValabilaPanaLa, "dd.MM.yyyy") & "!", 8, 8)
                            nodRemorca.Nodes("Asig_expirat" & vNodeRemorcaID.ToString).ForeColor = Color.Red
                            General.nRemorci_AlerteExpirate = General.nRemorci_AlerteExpirate + 1
                        Else
                            If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                ' A value of 0 turns off the policy's advance notice.
                                If vNodeAsig_NotificareInAvans.ToString <> "0" Then
                                    ' N = 14 gives AddDays(-15), so the threshold is 15 days
                                    ' before the policy ends.
                                    If General.compareDates(dtDataExpirare.AddDays(-1 * CInt(vNodeAsig_NotificareInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                        Dim dtDiferenta As TimeSpan
                                        dtDiferenta = dtDataExpirare.Subtract(Date.Today)
                                        nodRemorca.Nodes.Add("Asig_notificare" & vNodeRemorcaID.ToString, "Poliţa de asigurare nr. " & vNodeAsig_NrPolita.ToString & ", încheiată la data de " & Format(vNodeAsig_ValabilaDeLa, "dd.MM.yyyy") & ", cu " & vNodeAsig_Asigurator.ToString & ", se află în perioada de notificare! Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 8, 8)
                                        nodRemorca.Nodes("Asig_notificare" & vNodeRemorcaID.ToString).ForeColor = Color.DarkOrange
                                        General.nRemorci_AlerteInPerioadaNotificare = General.nRemorci_AlerteInPerioadaNotificare + 1
                                    End If
                                End If
                            End If
                        End If

                        'Controale tehnice
                        Dim vNodeCT_Executant, vNodeCT_ValabilaDeLa, vNodeCT_ValabilaPanaLa, vNodeCT_NotificareInAvans As Object

                        ' Technical-inspection fields are also read unconditionally for every
                        ' detail row.
                        vNodeCT_Executant = SQLReader2.Item("CT_Executant")
                        vNodeCT_ValabilaDeLa = SQLReader2.Item("CT_ValabilaDeLa")
                        vNodeCT_ValabilaPanaLa = SQLReader2.Item("CT_ValabilaPanaLa")
                        vNodeCT_NotificareInAvans = SQLReader2.Item("CT_NotificareaInAvans")

                        'verificam controalele tehnice
                        dtDataExpirare = vNodeCT_ValabilaPanaLa
                        ' An expired inspection counts toward General.nRemorci_AlerteExpirate like
                        ' the other three kinds.
                        If General.compareDates(dtDataExpirare, Date.Today) = DateCompareType.Passed Then
                            'Controlul tehnic a expirat
                            nodRemorca.Nodes.Add("CT_expirat" & vNodeRemorcaID.ToString, "Controlul tehnic executat de către " & vNodeCT_Executant.ToString & ", valabil de la data de " & Format(vNodeCT_ValabilaDeLa, "dd.MM.yyyy") & ", a expirat pe data de " & Format(vNodeCT_ValabilaPanaLa, "dd.MM.yyyy") & "!", 8, 8)
                            nodRemorca.Nodes("CT_expirat" & vNodeRemorcaID.ToString).ForeColor = Color.Red
                            General.nRemorci_AlerteExpirate = General.nRemorci_AlerteExpirate + 1
                        Else
                            If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                ' A value of 0 disables the inspection's advance notice.
                                If vNodeCT_NotificareInAvans.ToString <> "0" Then
                                    ' The offset is -(N + 1) days from the inspection's end date,
                                    ' as in the other checks.
                                    If General.compareDates(dtDataExpirare.AddDays(-1 * CInt(vNodeCT_NotificareInAvans.ToString) - 1), Date.Today) = DateCompareType.Passed Then
                                        Dim dtDiferenta As TimeSpan
                                        dtDiferenta = dtDataExpirare.Subtract(Date.Today)
                                        nodRemorca.Nodes.Add("CT_notificare" & vNodeRemorcaID.ToString, "Controlul tehnic executat de către " & vNodeCT_Executant.ToString & ", valabil de la data de " & Format(vNodeCT_ValabilaDeLa, "dd.MM.yyyy") & ", se află în perioada de notificare! Mai sunt " & dtDiferenta.Days.ToString & " zile până expiră!", 8, 8)
                                        nodRemorca.Nodes("CT_notificare" & vNodeRemorcaID.ToString).ForeColor = Color.DarkOrange
                                        General.nRemorci_AlerteInPerioadaNotificare = General.nRemorci_AlerteInPerioadaNotificare + 1
                                    End If
                                End If
                            End If
                        End If

                    End While
                    ' Closed here only on success; the Finally below still closes SQLConnection2.
                    SQLReader2.Close()
                Catch exc As Exception
                    ' This inner handler confines a detail error to the current trailer: children
                    ' already added to nodRemorca are kept, and the outer loop moves on to the
                    ' next trailer.
                    If General.bParamStart Then
                        General.LogIt("Eroare 'info remorci': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message)
                    Else
                        MsgBox("Eroare 'info remorci': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' The per-trailer connection is closed and disposed on every pass, so one is
                    ' opened and released for each trailer.
                    SQLConnection2.Close()
                    SQLConnection2.Dispose()
                End Try

                'Add remorca
                If nodRemorca.Nodes.Count <> 0 Then
                    ' A trailer whose documents raised no alert is left out of the tree.
                    Me.tvRemorci.Nodes.Add(nodRemorca)
                End If

                ' Called once per trailer, after its details have been processed.
                GetSecundeRamase(dtTimpPornireCatalogare)    ' Temporizator
            End While
            SQLReader.Close()
        Catch exc As Exception
            ' Reached only for failures in the outer query or loop; detail errors are handled by
            ' the inner Catch.
            If General.bParamStart Then
                General.LogIt("Eroare 'DoCheckUp_Remorci': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message)
            Else
                MsgBox("Eroare 'DoCheckUp_Remorci': " & vbCrLf & vbCrLf & "Sursă: " & exc.Source & vbCrLf & "Mesaj: " & exc.Message, MsgBoxStyle.Exclamation, "autoMinder")
            End If
        Finally
            SQLConnection.Close()
            SQLConnection.Dispose()
        End Try

        Me.pbNotificari.Visible = False
        Me.chkDoarAlerteDepasite.Visible = True
        Me.lblSecundeRamase.Visible = False

        ' All trailer nodes are expanded so every document alert is shown at once.
        Me.tvRemorci.ExpandAll()
        If Me.tvRemorci.Nodes.Count <> 0 Then Me.tvRemorci.SelectedNode = Me.tvRemorci.Nodes(0)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
#End Region

End Class
