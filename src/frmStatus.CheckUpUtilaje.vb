' Builds the machine status tree tvUtilaje by reading every row of Utilaje and, for each machine,
' querying six related tables (revisions, ISCIR authorizations, metrological checks, alerts,
' insurance policies and policy payment validity), each on its own connection. A pending item past
' its planned date or hour index becomes a red child node, and an item inside its notice window
' becomes a dark orange one unless chkDoarAlerteDepasite is checked. A machine node joins the tree
' only if at least one child was added. After the scan, nUtilaje_AlerteExpirate and
' nUtilaje_AlerteInPerioadaNotificare are recounted from those two colors. bParamStart decides
' whether progress and errors go to LogIt or to balloon tips and message boxes.
Imports System.Data.SqlClient

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

#Region "Check-up utilaje"
    ''' <summary>
    ''' Runs the whole check synchronously on the UI thread. One outer reader over Utilaje stays
    ''' open while, for each machine, six sections each open a connection, read their rows and
    ''' append nodes to that machine's node. Each section catches its own errors, so a failing
    ''' section is reported and the scan moves on to the next section. An error outside the sections
    ''' ends the loop, and the machines already added stay in the tree.
    ''' </summary>
    Private Sub DoCheckUp_Utilaje()
        ' With bParamStart set, everything is written through LogIt and no dialog is shown.
        ' Otherwise the user gets a balloon tip now and a message box for each error.
        If bParamStart Then
            LogIt("--------------------------------------------")
            LogIt("Se verifică status notificări utilaje.")
            LogIt("--------------------------------------------")
        Else
            NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            NotifyIcon1.BalloonTipText = "Vă rog așteptați! Se verifică status notificări utilaje..."
            ' The 500 ms value is passed as the balloon timeout. The operating system may keep the
            ' tip on screen longer.
            NotifyIcon1.ShowBalloonTip(500)
        End If
        ' Both counters start at zero here. They are rebuilt only after the tree is complete, from
        ' the colors of its nodes, so nothing in the loop changes them directly.
        nUtilaje_AlerteExpirate = 0
        nUtilaje_AlerteInPerioadaNotificare = 0

        Cursor = Cursors.WaitCursor
        Dim dtStart As Date = Date.Now
        ' Every connection opened below, outer and per section, uses this same connection string.
        Dim strConn As String = My.Settings.autoMinderConnectionString
        Dim Connection As SqlConnection
        Dim Command As New SqlCommand
        ' Holds the current machine's key. Each section binds it to its @UtilajID parameter.
        Dim UtilajID = 0

        'Golim tw notificări
        tvUtilaje.Nodes.Clear()
        lblSecundeRamase.Visible = True
        ' The filter checkbox is hidden during the scan, but its CheckState is still read. Every
        ' dark orange node below is added only while it is unchecked, and red nodes never depend
        ' on it.
        chkDoarAlerteDepasite.Visible = False

        pbNotificari.Visible = True
        ' Six sections are read per machine, matching the six GetSecundeRamase calls in each pass
        ' of the loop. For example, 20 machines give a maximum of 120.
        Dim nNumarInregistrari = GetNumarInregistrari("Utilaje", "") * 6
        pbNotificari.Maximum = nNumarInregistrari
        pbNotificari.Value = 0

        ' The outer connection carries the Utilaje reader for the whole loop. SqlClient does not
        ' let a connection run another command while a reader is open on it, unless the connection
        ' string enables Multiple Active Result Sets. For that reason each section below opens a
        ' separate connection.
        Connection = New SqlConnection(strConn)
        ' Kept apart so the Finally below still closes it after Connection moves to the sections.
        Dim ConnectionUtilaje As SqlConnection = Connection
        Try
            Connection.Open()
            Command = Connection.CreateCommand
            ' Every machine is read, with no filter. Machine nodes use image index 3, and each
            ' section gives its child nodes their own image index.
            Command.CommandText = "SELECT UtilajID, Marca, Model, Seria, IndexCurent, IndexInitial FROM Utilaje"
            Dim autoMinderReader As SqlDataReader = Command.ExecuteReader
            While autoMinderReader.Read
                ' A NULL UtilajID or a failed conversion here throws into the outer Catch and ends
                ' the scan.
                UtilajID = autoMinderReader("UtilajID")
                Dim s_Marca As String = autoMinderReader("Marca").ToString
                Dim s_Model As String = autoMinderReader("Model").ToString
                Dim s_Seria As String = autoMinderReader("Seria").ToString
                ' Child nodes are attached to tnUtilaj as they are found. It is placed in the tree
                ' only at the end of the pass, and only if it has children.
                Dim tnUtilaj As New TreeNode(s_Marca & " " & s_Model & " (" & s_Seria & ")", 3, 3)

                ' This is the hour index that revisions and hour-based alerts compare against: the
                ' current reading, or the initial one while the current is 0. For example,
                ' IndexCurent 0 with IndexInitial 1200 gives 1200, while IndexCurent 1350 gives
                ' 1350. A NULL in either column used throws into the outer Catch.
                Dim nIndex As Integer = 0
                If CInt(autoMinderReader("IndexCurent")) = 0 Then
                    nIndex = autoMinderReader("IndexInitial")
                Else
                    nIndex = autoMinderReader("IndexCurent")
                End If

                '=========================   Revizii   ========================
                Connection = New SqlConnection(strConn)
                ' A fresh connection is opened for this machine's revisions. The command comes
                ' from CreateCommand, so its parameter collection starts empty and @UtilajID is
                ' added exactly once.
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    ' Revisions are checked in a fixed order. Completed ones are skipped. With
                    ' RevizieIndexChk set, hours are checked first and the date only matters in
                    ' the nested branches. With it clear, only the date is checked.
                    Command.CommandText = "SELECT RevizieUtilajID, RevizieIndexChk, ReviziePlanificataLa, NotificareInAvansOre, RevizieDataChk, ReviziePlanificataPe, NotificareInAvansZile, RevizieEfectuata FROM Utilaje_Revizii WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    Dim autoMinderReader1 As SqlDataReader = Command.ExecuteReader
                    While autoMinderReader1.Read
                        Dim nUtilajRevizieID = autoMinderReader1("RevizieUtilajID")
                        Dim s_RevizieIndexChk = autoMinderReader1("RevizieIndexChk")
                        Dim nReviziePlanificataLa = autoMinderReader1("ReviziePlanificataLa")
                        Dim nNotificareInAvansOre = autoMinderReader1("NotificareInAvansOre")
                        Dim s_RevizieDataChk = autoMinderReader1("RevizieDataChk")
                        Dim dReviziePlanificataPe = autoMinderReader1("ReviziePlanificataPe")
                        Dim nNotificareInAvansZile = autoMinderReader1("NotificareInAvansZile")
                        Dim s_RevizieEfectuata = autoMinderReader1("RevizieEfectuata")

                        ' A revision with RevizieEfectuata true produces no node. A NULL in any
                        ' flag column makes CBool throw; the Catch below reports it and skips the
                        ' rest of this machine's revisions.
                        If Not CBool(s_RevizieEfectuata) Then
                            If CBool(s_RevizieIndexChk) Then
                                ' Overdue by hours means strictly above the planned index. With
                                ' 500 planned, nIndex 501 gives a red node, while nIndex 500 does
                                ' not.
                                If nIndex > CInt(nReviziePlanificataLa) Then
                                    'Revizie depăşită pe ore functionare
                                    tnUtilaj.Nodes.Add("revizie_depasita" & nUtilajRevizieID.ToString, "Revizia planificată la " & nReviziePlanificataLa.ToString & " ore funcționare a fost depăşită!", 0, 0)
                                    tnUtilaj.Nodes("revizie_depasita" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.Red
                                Else
                                    'Verific daca se afla in perioada de notificare
                                    If nNotificareInAvansOre.ToString <> "0" Then
                                        ' The window is open at both ends. With 500 planned and 50
                                        ' hours of notice, nIndex 451 through 499 match. nIndex
                                        ' 450 or exactly 500 fall to the Else, which judges only
                                        ' by date. VB's And evaluates both comparisons.
                                        If nIndex > (CInt(nReviziePlanificataLa) - CInt(nNotificareInAvansOre)) And nIndex < CInt(nReviziePlanificataLa) Then
                                            ' Inside the hour window, a revision that also tracks
                                            ' a date gives at most one node. It is red if the date
                                            ' is overdue. Otherwise it is a day-window node if the
                                            ' day window has started, or else an hour-window node.
                                            If CBool(s_RevizieDataChk) Then
                                                ' A compareDates result of Passed selects the overdue
                                                ' branch. The same value selects the warning branch
                                                ' when the shifted start date is compared.
                                                If compareDates(CDate(dReviziePlanificataPe), Today) = DateCompareType.Passed Then
                                                    ' The node key is the prefix plus the revision ID.
                                                    ' The string indexer on the next line returns the
                                                    ' first child with that key, which is this new node
                                                    ' unless an earlier one shares it.
                                                    tnUtilaj.Nodes.Add("revizie_expirata_data" & nUtilajRevizieID.ToString, "Data la care a fost planificată revizia (" & Format(dReviziePlanificataPe, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                                    tnUtilaj.Nodes("revizie_expirata_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.Red
                                                Else
                                                    'Verific notificare pe data(zile)
                                                    If nNotificareInAvansZile.ToString <> "0" Then
                                                        ' The notice period starts at the planned date minus
                                                        ' (notice + 1) days, because -1 * n - 1 equals -(n +
                                                        ' 1). For a revision planned on the 20th with 5 days
                                                        ' of notice, that gives the 14th. If compareDates
                                                        ' reports Passed for the 14th, the revision is in
                                                        ' its notice period.
                                                        If compareDates(CDate(dReviziePlanificataPe).AddDays(-1 * CInt(nNotificareInAvansZile) - 1), Today) = DateCompareType.Passed Then
                                                            If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                                                Dim tspLimitaZile As TimeSpan
                                                                ' TimeSpan.Days counts whole days from today to the
                                                                ' planned date. A revision planned on the 20th and
                                                                ' checked on the 17th shows 3 days.
                                                                tspLimitaZile = CDate(dReviziePlanificataPe).Subtract(Today)
                                                                tnUtilaj.Nodes.Add("revizie_notificare_data" & nUtilajRevizieID.ToString, "Revizie planificată pe " & Format(dReviziePlanificataPe, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & tspLimitaZile.Days.ToString & " zile până expiră!", 0, 0)
                                                                tnUtilaj.Nodes("revizie_notificare_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                            End If
                                                        Else
                                                            ' If the revision is inside the hour window but the
                                                            ' day window has not started, the hour message is
                                                            ' shown instead. With 500 planned and nIndex 470, it
                                                            ' reports 30 hours left.
                                                            If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                                                'Verific notificare pe ore functionare
                                                                tnUtilaj.Nodes.Add("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString, "Revizia planificată la " & nReviziePlanificataLa.ToString & " ore funcționare se află în perioada de notificare! " & (CInt(nReviziePlanificataLa) - nIndex) & " ore funcționare până la următoarea revizie planificată!", 0, 0)
                                                                tnUtilaj.Nodes("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                            End If
                                                        End If
                                                    Else
                                                        ' With a day notice of "0", the hour message is the
                                                        ' only notice a dated revision gets while inside its
                                                        ' hour window.
                                                        If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                                            'Verific notificare pe ore functionare
                                                            tnUtilaj.Nodes.Add("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString, "Revizia planificată la " & nReviziePlanificataLa.ToString & " ore funcționare se află în perioada de notificare! " & (CInt(nReviziePlanificataLa) - nIndex) & " ore funcționare până la următoarea revizie planificată!", 0, 0)
                                                            tnUtilaj.Nodes("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' A revision without a date check gets the hour
                                                ' notice whenever nIndex is in the window and the
                                                ' filter is off.
                                                If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                                    'Verific notificare pe ore functionare
                                                    tnUtilaj.Nodes.Add("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString, "Revizia planificată la " & nReviziePlanificataLa.ToString & " ore funcționare se află în perioada de notificare! " & (CInt(nReviziePlanificataLa) - nIndex) & " ore funcționare până la următoarea revizie planificată!", 0, 0)
                                                    tnUtilaj.Nodes("revizie_notificare_ore_functionare" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                End If
                                            End If
                                        Else
                                            ' Outside the hour window (below its start, or exactly
                                            ' at the planned index), the revision is judged only
                                            ' by its date, with the same rules as the date-only
                                            ' branch further down.
                                            If CBool(s_RevizieDataChk) Then
                                                If compareDates(CDate(dReviziePlanificataPe), Today) = DateCompareType.Passed Then
                                                    tnUtilaj.Nodes.Add("revizie_expirata_data" & nUtilajRevizieID.ToString, "Data la care a fost planificată revizia (" & Format(dReviziePlanificataPe, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                                    tnUtilaj.Nodes("revizie_expirata_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.Red
                                                Else
                                                    'Verific notificare pe data(zile)
                                                    If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                                        If nNotificareInAvansZile.ToString <> "0" Then
                                                            If compareDates(CDate(dReviziePlanificataPe).AddDays(-1 * CInt(nNotificareInAvansZile) - 1), Today) = DateCompareType.Passed Then
                                                                Dim tspLimitaZile As TimeSpan
                                                                tspLimitaZile = CDate(dReviziePlanificataPe).Subtract(Today)
                                                                tnUtilaj.Nodes.Add("revizie_notificare_data" & nUtilajRevizieID.ToString, "Revizie planificată pe " & Format(dReviziePlanificataPe, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & tspLimitaZile.Days.ToString & " zile până expiră!", 0, 0)
                                                                tnUtilaj.Nodes("revizie_notificare_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' For revisions that track only a date, the node is red when
                                ' compareDates reports the planned date as Passed. It is dark
                                ' orange when the shifted start of the notice period is Passed and
                                ' the filter is off.
                                If CBool(s_RevizieDataChk) Then
                                    If compareDates(CDate(dReviziePlanificataPe), Today) = DateCompareType.Passed Then
                                        tnUtilaj.Nodes.Add("revizie_expirata_data" & nUtilajRevizieID.ToString, "Data la care a fost planificată revizia (" & Format(dReviziePlanificataPe, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                        tnUtilaj.Nodes("revizie_expirata_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.Red
                                    Else
                                        'Verific notificare pe data(zile)
                                        If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                            If nNotificareInAvansZile.ToString <> "0" Then
                                                If compareDates(CDate(dReviziePlanificataPe).AddDays(-1 * CInt(nNotificareInAvansZile) - 1), Today) = DateCompareType.Passed Then
                                                    Dim tspLimitaZile As TimeSpan
                                                    tspLimitaZile = CDate(dReviziePlanificataPe).Subtract(Today)
                                                    tnUtilaj.Nodes.Add("revizie_notificare_data" & nUtilajRevizieID.ToString, "Revizie planificată pe " & Format(dReviziePlanificataPe, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & tspLimitaZile.Days.ToString & " zile până expiră!", 0, 0)
                                                    tnUtilaj.Nodes("revizie_notificare_data" & nUtilajRevizieID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader1.Close()
                Catch exReader1 As Exception
                    ' The message names the machine so the failing rows can be found. The outer
                    ' loop then continues with the next section for the same machine.
                    If bParamStart Then
                        LogIt("Eroare 'Revizii' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                    "Sursă: " & exReader1.Source & vbNewLine & _
                                    "Mesaj: " & exReader1.Message)
                    Else
                        MsgBox("Eroare 'Revizii' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader1.Source & vbNewLine & _
                                   "Mesaj: " & exReader1.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    ' Each section's connection is closed and disposed before the next one is
                    ' opened. At most two connections are open at once: the outer one and the
                    ' current section's.
                    Connection.Close()
                    Connection.Dispose()
                End Try
                ' Called with the scan start time after each section, six times per machine.
                GetSecundeRamase(dtStart)

                '=====================   ISCIR   ====================
                Connection = New SqlConnection(strConn)
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    ' ISCIR items are judged only by date. Unexecuted items past DataPlanificare
                    ' are red, and those within Notificare days are dark orange.
                    Command.CommandText = "SELECT ISCIR_ID, DataPlanificare, Notificare, Executat, DataExecutie, UnitateAutorizare FROM Utilaje_ISCIR WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    Dim autoMinderReader2 As SqlDataReader = Command.ExecuteReader
                    While autoMinderReader2.Read
                        Dim nISCIR_ID = autoMinderReader2("ISCIR_ID")
                        Dim dDataPlanificare = autoMinderReader2("DataPlanificare")
                        Dim nNotificare = autoMinderReader2("Notificare")
                        Dim bExecutat = autoMinderReader2("Executat")
                        Dim dDataExecutie = autoMinderReader2("DataExecutie")
                        Dim s_UnitateAutorizare = autoMinderReader2("UnitateAutorizare")

                        ' CDate converts the planned date once for both tests. A NULL
                        ' DataPlanificare throws here and ends this section for the machine.
                        Dim dData As Date = CDate(dDataPlanificare)
                        ' An item with Executat true produces no node, whatever its date.
                        If Not CBool(bExecutat) Then
                            'Data la care a fost planificată autorizarea ISCIR a fost depăşită!
                            If compareDates(dData, Today) = DateCompareType.Passed Then
                                tnUtilaj.Nodes.Add("ISCIR_depasit" & nISCIR_ID.ToString, "Data la care a fost planificată autorizarea ISCIR (" & Format(dDataPlanificare, "dd.MM.yyyy") & ") a fost depăşită!", 2, 2)
                                tnUtilaj.Nodes("ISCIR_depasit" & nISCIR_ID.ToString).ForeColor = System.Drawing.Color.Red
                            Else
                                'Se afla in perioada de notificare
                                If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                    If nNotificare.ToString <> "0" Then
                                        ' This uses the same shifted-window test as revisions,
                                        ' with CInt applied to the text form of Notificare. With
                                        ' 10 days of notice and a plan on the 30th, the window
                                        ' starts on the 19th.
                                        If compareDates(dData.AddDays(-1 * CInt(nNotificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            Dim tspLimitaZile As TimeSpan
                                            ' The days shown count from today to the planned date:
                                            ' planned on the 30th and checked on the 25th gives 5.
                                            tspLimitaZile = dData.Subtract(Today)
                                            tnUtilaj.Nodes.Add("ISCIR_notificare" & nISCIR_ID.ToString, "Autorizarea ISCIR planificată pe data de " & Format(dDataPlanificare, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & tspLimitaZile.Days.ToString & " zile!", 2, 2)
                                            tnUtilaj.Nodes("ISCIR_notificare" & nISCIR_ID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader2.Close()
                Catch exReader As Exception
                    If bParamStart Then
                        LogIt("Eroare 'ISCIR' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                    "Sursă: " & exReader.Source & vbNewLine & _
                                    "Mesaj: " & exReader.Message)
                    Else
                        MsgBox("Eroare 'ISCIR' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader.Source & vbNewLine & _
                                   "Mesaj: " & exReader.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    Connection.Close()
                    Connection.Dispose()
                    ' The command is disposed along with its connection. The next section replaces
                    ' Command with a new one from CreateCommand.
                    Command.Dispose()
                End Try
                GetSecundeRamase(dtStart)

                '=====================   Verificări metrologice   ====================
                Connection = New SqlConnection(strConn)
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    ' Metrological checks follow the ISCIR pattern, with the equipment name added
                    ' to each message and image index 4 used.
                    Command.CommandText = "SELECT VerificareMetrologicaID, Echipament, VerificarePlanificataPe, NotificareInAvans, VerificareExecutata FROM Utilaje_VerificariMetrologice WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    Dim autoMinderReader3 As SqlDataReader = Command.ExecuteReader
                    While autoMinderReader3.Read
                        Dim nVerificareMetrologicaID = autoMinderReader3("VerificareMetrologicaID")
                        Dim s_Echipament = autoMinderReader3("Echipament")
                        Dim dVerificarePlanificataPe = autoMinderReader3("VerificarePlanificataPe")
                        Dim nNotificareInAvans = autoMinderReader3("NotificareInAvans")
                        Dim bVerificareExecutata = autoMinderReader3("VerificareExecutata")
                        ' Assigning the column object to a Date relies on implicit conversion. A
                        ' NULL date throws into this section's Catch.
                        Dim dData As Date = dVerificarePlanificataPe
                        If Not CBool(bVerificareExecutata) Then
                            'Verificarea metrologică a echipamentului ... planificată pe data de ... a fost depăşită!
                            If compareDates(dData, Today) = DateCompareType.Passed Then
                                tnUtilaj.Nodes.Add("VM_depasita" & nVerificareMetrologicaID.ToString, "Data la care a fost planificată verificarea metrologică (" & Format(dVerificarePlanificataPe, "dd.MM.yyyy") & ") a echipamentului '" & s_Echipament.ToString & "' a fost depăşită!", 4, 4)
                                tnUtilaj.Nodes("VM_depasita" & nVerificareMetrologicaID.ToString).ForeColor = System.Drawing.Color.Red
                            Else
                                'Verificarea metrologica a echipamentului ... planificata pe data de ... se afla in perioada de notificare! Mai sunt ... zile!
                                If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                    If nNotificareInAvans.ToString <> "0" Then
                                        ' For example, 7 days of notice on a check planned for the
                                        ' 15th shift the window start to the 7th.
                                        If compareDates(dData.AddDays(-1 * CInt(nNotificareInAvans.ToString) - 1), Today) = DateCompareType.Passed Then
                                            Dim tspLimitaZile As TimeSpan
                                            tspLimitaZile = dData.Subtract(Today)
                                            tnUtilaj.Nodes.Add("VM_notificare" & nVerificareMetrologicaID.ToString, "Verificarea metrologică a echipamentului '" & s_Echipament.ToString & "' planificată pe data de " & Format(dVerificarePlanificataPe, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & tspLimitaZile.Days.ToString & " zile!", 4, 4)
                                            tnUtilaj.Nodes("VM_notificare" & nVerificareMetrologicaID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader3.Close()
                Catch exReader As Exception
                    If bParamStart Then
                        LogIt("Eroare 'Verificări metrologice' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                    "Sursă: " & exReader.Source & vbNewLine & _
                                    "Mesaj: " & exReader.Message)
                    Else
                        MsgBox("Eroare 'Verificări metrologice' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader.Source & vbNewLine & _
                                   "Mesaj: " & exReader.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    Connection.Close()
                    Connection.Dispose()
                    Command.Dispose()
                End Try
                GetSecundeRamase(dtStart)

                '=====================   Alerte   ====================
                Connection = New SqlConnection(strConn)
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    ' An alert can be tracked by date, by hours, or both. The two checks below are
                    ' independent Ifs, so one alert can yield both a date node and an hour node.
                    Command.CommandText = "SELECT AlertaID, Descriere, NotificareInFunctieDeData, Data, NotificareInAvansZile, " & _
                                          "NotificareInFunctieDeOreFunctionare, IndexUtilaj, NotificareInAvansOreFunctionare, " & _
                                          "AlertaExpirata FROM Utilaje_Alerte WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    Dim autoMinderReader4 As SqlDataReader = Command.ExecuteReader
                    While autoMinderReader4.Read
                        Dim nAlertaID = autoMinderReader4("AlertaID")
                        Dim s_Descriere = autoMinderReader4("Descriere")
                        Dim s_InFunctieDeData = autoMinderReader4("NotificareInFunctieDeData")
                        Dim d_Data = autoMinderReader4("Data")
                        Dim s_NotificareInAvansZile = autoMinderReader4("NotificareInAvansZile")
                        Dim s_InFunctieDeOreFunctionare = autoMinderReader4("NotificareInFunctieDeOreFunctionare")
                        Dim s_IndexUtilaj = autoMinderReader4("IndexUtilaj")
                        Dim s_NotificareInAvansOreFunctionare = autoMinderReader4("NotificareInAvansOreFunctionare")
                        Dim s_AlertaExpirata = autoMinderReader4("AlertaExpirata")

                        ' An alert with AlertaExpirata true is skipped. Otherwise each enabled
                        ' criterion is tested on its own.
                        If Not CBool(s_AlertaExpirata) Then
                            'Verific dacă alerta funcţionează în funcţie de zile
                            If CBool(s_InFunctieDeData) Then
                                Dim dData As Date = d_Data
                                ' A red date node here does not stop the hour test below; only the
                                ' Else inside the date check is skipped.
                                If compareDates(dData, Today) = DateCompareType.Passed Then
                                    '... a expirat pe data de ...!
                                    tnUtilaj.Nodes.Add("alerta_depasita_zile" & nAlertaID.ToString, "Alerta '" & s_Descriere.ToString & "',  a expirat pe data de " & Format(d_Data, "dd.MM.yyyy") & "!", 5, 5)
                                    tnUtilaj.Nodes("alerta_depasita_zile" & nAlertaID.ToString).ForeColor = System.Drawing.Color.Red
                                Else
                                    '... va expira pe data de ...
                                    If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                        If s_NotificareInAvansZile.ToString <> "0" Then
                                            ' For example, an alert expiring on the 10th with 3
                                            ' days of notice has a window starting on the 6th (10
                                            ' - 4).
                                            If compareDates(dData.AddDays(-1 * CInt(s_NotificareInAvansZile.ToString) - 1), Today) = DateCompareType.Passed Then
                                                Dim tspLimitaZile As TimeSpan
                                                tspLimitaZile = dData.Subtract(Today)
                                                tnUtilaj.Nodes.Add("alerta_notificare_zile" & nAlertaID.ToString, "Alerta '" & s_Descriere.ToString & "',  va expira pe data de " & Format(d_Data, "dd.MM.yyyy") & "! Mai sunt " & tspLimitaZile.Days.ToString & " zile până la termen!", 5, 5)
                                                tnUtilaj.Nodes("alerta_notificare_zile" & nAlertaID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            'Verific daca alerta functioneaza in functie de ore functionare
                            If CBool(s_InFunctieDeOreFunctionare) Then
                                ' Hour alerts compare the same nIndex that revisions use.
                                ' IndexUtilaj 2000 with nIndex 2001 gives a red node.
                                If nIndex > CInt(s_IndexUtilaj) Then
                                    '... a fost depăşită!
                                    tnUtilaj.Nodes.Add("alerta_depasita_ore" & nAlertaID.ToString, "Alerta '" & s_Descriere.ToString & "' care expiră la " & s_IndexUtilaj.ToString & " ore funcționare a fost depăşită!", 5, 5)
                                    tnUtilaj.Nodes("alerta_depasita_ore" & nAlertaID.ToString).ForeColor = System.Drawing.Color.Red
                                Else
                                    '... se afla in perioada de notificare
                                    If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                        If s_NotificareInAvansOreFunctionare.ToString <> "0" Then
                                            ' The window is open at both ends. IndexUtilaj 2000
                                            ' with 100 hours of notice matches 1901 to 1999, and
                                            ' the message shows 2000 - nIndex, so 1950 reports 50.
                                            ' nIndex exactly 2000 gives no hour node.
                                            If nIndex > (CInt(s_IndexUtilaj) - CInt(s_NotificareInAvansOreFunctionare)) And nIndex < CInt(s_IndexUtilaj) Then
                                                '... se afla in perioada de notificare! Mai sunt ... ore până la depăşirea alertei!
                                                tnUtilaj.Nodes.Add("alerta_notificare_ore" & nAlertaID.ToString, "Alerta '" & s_Descriere.ToString & "' care expiră la " & s_IndexUtilaj.ToString & " ore funcționare se află în perioada de notificare! " & (CInt(s_IndexUtilaj) - nIndex) & " ore funcționare până la depăşirea alertei!", 5, 5)
                                                tnUtilaj.Nodes("alerta_notificare_ore" & nAlertaID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader4.Close()
                Catch exReader As Exception
                    If bParamStart Then
                        LogIt("Eroare 'Alerte' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                    "Sursă: " & exReader.Source & vbNewLine & _
                                    "Mesaj: " & exReader.Message)
                    Else
                        MsgBox("Eroare 'Alerte' utilaj " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader.Source & vbNewLine & _
                                   "Mesaj: " & exReader.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    Connection.Close()
                    Connection.Dispose()
                End Try
                GetSecundeRamase(dtStart)

                '=====================   Polite asigurări   ====================
                Dim tnPoliteAsigurari As New TreeNode(s_Marca & " " & s_Model & " (" & s_Seria & ")", 3, 3)
                ' For policies, Status is the switch: a true Status skips the policy. Each message
                ' includes the name, number, insurer and start date.
                Connection = New SqlConnection(strConn)
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    Command.CommandText = "SELECT Asigurare_ID, Denumire, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Utilaje_Asigurari WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    Dim autoMinderReader5 As SqlDataReader = Command.ExecuteReader
                    While autoMinderReader5.Read
                        Dim nAsigurareID = autoMinderReader5("Asigurare_ID")
                        Dim s_Denumire = autoMinderReader5("Denumire")
                        Dim s_Asigurator = autoMinderReader5("Asigurator")
                        Dim d_ValabilDin = autoMinderReader5("ValabilDin")
                        Dim d_DataExpirarii = autoMinderReader5("DataExpirarii")
                        Dim nNotificareInAvans = autoMinderReader5("NotificareInAvans")
                        Dim nNrPolita = autoMinderReader5("NrPolita")
                        Dim aStatus = autoMinderReader5("Status")

                        ' Only DataExpirarii decides the outcome. ValabilDin is used only in the
                        ' message text.
                        Dim dData As Date = d_DataExpirarii
                        If Not CBool(aStatus) Then
                            If compareDates(dData, Today) = DateCompareType.Passed Then
                                'Polița de asigurări ... - numărul ..., încheiată cu ... la data de ..., a expirat pe data de ...!
                                tnUtilaj.Nodes.Add("politaAlteAsigurari_depasita" & nAsigurareID.ToString, "Polița de asigurări '" & s_Denumire.ToString & "' - numărul " & nNrPolita.ToString & ", încheiată cu '" & s_Asigurator.ToString & "' la data de " & Format(d_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(d_DataExpirarii, "dd.MM.yyyy") & "!", 6, 6)
                                tnUtilaj.Nodes("politaAlteAsigurari_depasita" & nAsigurareID.ToString).ForeColor = System.Drawing.Color.Red
                            Else
                                If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                    If nNotificareInAvans.ToString <> "0" Then
                                        ' The window starts at expiry minus (NotificareInAvans +
                                        ' 1) days. For example, 14 days of notice on an expiry on
                                        ' the 31st gives the 16th.
                                        If compareDates(dData.AddDays(-1 * CInt(nNotificareInAvans.ToString) - 1), Today) = DateCompareType.Passed Then
                                            Dim tspLimitaZile As TimeSpan
                                            tspLimitaZile = dData.Subtract(Today)
                                            'Polița de asigurări ... - numărul ..., încheiată cu ... la data de ..., va expira pe data de ...! Mai sunt ... zile până expiră!
                                            tnUtilaj.Nodes.Add("politaAlteAsigurari_notificare" & nAsigurareID.ToString, "Polița de asigurări '" & s_Denumire.ToString & "' - numărul " & nNrPolita.ToString & ", încheiată cu '" & s_Asigurator.ToString & "' la data de " & Format(d_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(d_DataExpirarii, "dd.MM.yyyy") & "! Mai sunt " & tspLimitaZile.Days.ToString & " zile până expiră!", 6, 6)
                                            tnUtilaj.Nodes("politaAlteAsigurari_notificare" & nAsigurareID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader5.Close()
                Catch exReader As Exception
                    If bParamStart Then
                        LogIt("Eroare 'asigurări' utilaj: " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                "Sursă: " & exReader.Source & vbNewLine & _
                                "Mesaj: " & exReader.Message)
                    Else
                        ' In the interactive branch the message does not include the machine name,
                        ' unlike the logged one.
                        MsgBox("Eroare 'asigurări' utilaj: " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader.Source & vbNewLine & _
                                   "Mesaj: " & exReader.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    Connection.Close()
                    Connection.Dispose()
                End Try
                GetSecundeRamase(dtStart)

                '=====================   Valabilitate plata polițe asigurări   ====================
                Dim tnPlatiPoliteAsigurari As New TreeNode(s_Marca & " " & s_Model & " (" & s_Seria & ")", 3, 3)
                Connection = New SqlConnection(strConn)
                Try
                    Connection.Open()
                    Command = Connection.CreateCommand
                    ' Payment validity entries expire on ValabilPanaLa. Entries with
                    ' AlertaInactiva true are skipped.
                    Command.CommandText = "SELECT ValabilitatePlata_ID, Asigurator, ValabilDeLa, ValabilPanaLa, NotificareInAvans, NumarPolita, AlertaInactiva FROM Utilaje_AsigurariValabilitatePlati WHERE UtilajID=@UtilajID"
                    Command.Parameters.AddWithValue("@UtilajID", UtilajID)
                    ' The reader name repeats the alerts section's, but each is declared inside
                    ' its own Try block, so the two do not clash.
                    Dim autoMinderReader4 As SqlDataReader = Command.ExecuteReader

                    While autoMinderReader4.Read
                        Dim nValabilitatePlata_ID = autoMinderReader4("ValabilitatePlata_ID")
                        Dim s_Asigurator = autoMinderReader4("Asigurator")
                        Dim d_ValabilDeLa = autoMinderReader4("ValabilDeLa")
                        Dim d_ValabilPanaLa = autoMinderReader4("ValabilPanaLa")
                        Dim s_NotificareInAvans = autoMinderReader4("NotificareInAvans")
                        Dim s_NumarPolita = autoMinderReader4("NumarPolita")
                        Dim s_AlertaInactiva = autoMinderReader4("AlertaInactiva")

                        Dim dData As Date = d_ValabilPanaLa
                        If Not CBool(s_AlertaInactiva) Then
                            ' This uses the same red-then-window logic as the policies section,
                            ' keyed by ValabilitatePlata_ID with its own key prefixes.
                            If compareDates(dData, Today) = DateCompareType.Passed Then
                                'Plata aferentă poliței de asigurări numărul ..., încheiată cu ... valabila de la data de ... până la data de ..., a expirat pe data de ...!
                                tnUtilaj.Nodes.Add("plata_politaAlteAsigurari_depasita" & nValabilitatePlata_ID.ToString, "Plata aferentă poliței de asigurări numărul " & s_NumarPolita.ToString & ", încheiată cu '" & s_Asigurator.ToString & "' valabila de la data de " & Format(d_ValabilDeLa, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(d_ValabilPanaLa, "dd.MM.yyyy") & "!", 6, 6)
                                tnUtilaj.Nodes("plata_politaAlteAsigurari_depasita" & nValabilitatePlata_ID.ToString).ForeColor = System.Drawing.Color.Red
                            Else
                                If chkDoarAlerteDepasite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                                    If s_NotificareInAvans.ToString <> "0" Then
                                        ' For example, 5 days of notice on a payment valid until
                                        ' the 12th opens the window on the 6th.
                                        If compareDates(dData.AddDays(-1 * CInt(s_NotificareInAvans.ToString) - 1), Today) = DateCompareType.Passed Then
                                            Dim tspLimitaZile As TimeSpan
                                            tspLimitaZile = dData.Subtract(Today)
                                            'Plata aferentă poliței de asigurări numărul .., încheiată cu ... valabila de la data de ... până la data de ..., va expira pe data de ...! Mai sunt ... pana expira plata!
                                            tnUtilaj.Nodes.Add("plata_politaAlteAsigurari_notificare" & nValabilitatePlata_ID.ToString, "Plata aferentă poliței de asigurări numărul " & s_NumarPolita.ToString & ", încheiată cu '" & s_Asigurator.ToString & "' valabila de la data de " & Format(d_ValabilDeLa, "dd.MM.yyyy") & ",  va expira pe data de " & Format(d_ValabilPanaLa, "dd.MM.yyyy") & "! Mai sunt " & tspLimitaZile.Days.ToString & " zile până expiră!", 6, 6)
                                            tnUtilaj.Nodes("plata_politaAlteAsigurari_notificare" & nValabilitatePlata_ID.ToString).ForeColor = System.Drawing.Color.DarkOrange
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    autoMinderReader4.Close()
                Catch exReader As Exception
                    If bParamStart Then
                        LogIt("Eroare 'valabilitate plata asigurări' utilaj: " & s_Marca & " " & s_Model & " (" & s_Seria & "): " & vbNewLine & vbNewLine & _
                                    "Sursă: " & exReader.Source & vbNewLine & _
                                    "Mesaj: " & exReader.Message)
                    Else
                        MsgBox("Eroare 'valabilitate plata asigurări' utilaj: " & vbNewLine & vbNewLine & _
                                   "Sursă: " & exReader.Source & vbNewLine & _
                                   "Mesaj: " & exReader.Message, vbExclamation, "autoMinder")
                    End If
                Finally
                    Connection.Close()
                    Connection.Dispose()
                End Try
                GetSecundeRamase(dtStart)

                ' A machine with no red or dark orange children stays out of the tree.
                If tnUtilaj.Nodes.Count <> 0 Then tvUtilaje.Nodes.Add(tnUtilaj)
            End While
            ' This is reached only when every machine was processed. The arrow cursor is restored
            ' both here and in the Catch.
            autoMinderReader.Close()
            Cursor = Cursors.Arrow
        Catch ex As Exception
            ' Errors here come from the outer query or from conversions outside the section Try
            ' blocks, such as the index columns. The current machine and all later ones are
            ' skipped.
            If bParamStart Then
                LogIt("Eroare (GetDetaliiUtilaj): " & vbNewLine & _
                             "Sursă: " & ex.Source & vbNewLine & _
                             "Mesaj: " & ex.Message)
            Else
                MsgBox("Eroare (GetDetaliiUtilaj): " & vbNewLine & _
                           "Sursă: " & ex.Source & vbNewLine & _
                           "Mesaj: " & ex.Message, vbExclamation, "autoMinder")
            End If
            Cursor = Cursors.Arrow
        Finally
            ' By now Connection refers to the last section's connection, or to the outer one if no
            ' machine was read. ConnectionUtilaje still holds the outer one. Close does nothing on
            ' an already closed connection, so calling it twice on the same object raises no
            ' error.
            Connection.Close()
            Connection.Dispose()
            ConnectionUtilaje.Close()
            ConnectionUtilaje.Dispose()
            Command.Dispose()
        End Try

        ' Restores the control visibility changed at the start of the scan.
        pbNotificari.Visible = False
        chkDoarAlerteDepasite.Visible = True
        lblSecundeRamase.Visible = False
        ' The counters follow the alerts in the tree: red ones are overdue, dark orange ones in
        ' their notice period.
        For Each tnUtilaj As TreeNode In tvUtilaje.Nodes
            ' Only the direct children of each machine node are counted. A machine with two red
            ' children and one dark orange child adds 2 and 1.
            nUtilaje_AlerteExpirate += tnUtilaj.Nodes.Cast(Of TreeNode).Count(Function(tn) tn.ForeColor = Color.Red)
            nUtilaje_AlerteInPerioadaNotificare += tnUtilaj.Nodes.Cast(Of TreeNode).Count(Function(tn) tn.ForeColor = Color.DarkOrange)
        Next
        ' Expanding every node makes each alert visible without any clicks.
        tvUtilaje.ExpandAll()
        Cursor = Cursors.Arrow
    End Sub
#End Region
End Class
