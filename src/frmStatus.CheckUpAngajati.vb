' Builds the employee alert tree on the status form. It first loads employees: all of them or only
' the active ones, using inline SQL for an administrator and a stored procedure fed the location
' list for other users. For each employee it checks the ID card and driving licence, then runs a
' second per-employee query over the AM, EP, ATA, IP, CJ, ADR, AP, ATP and CES sections. Each
' check attaches a red child node when its date has passed or an orange one inside its
' advance-notice window, and increments one of two form-level counters. An employee node reaches
' tvAngajati only if at least one child was attached, and bParamStart decides whether errors are
' logged or shown.
Imports System.Data.SqlClient
Imports System.Math
Imports System.net.Mail

Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs synchronously under a wait cursor, rebuilding the tree from scratch on every call,
    ''' while nAngajati_AlerteExpirate and nAngajati_AlerteInPerioadaNotificare are only ever
    ''' incremented here and never reset.
    ''' </summary>
    Private Sub DoCheckUp_Angajati()
        ' The Try blocks below catch failures from querying and reading, so the cursor reset at
        ' the end also runs after a failed scan.
        Me.Cursor = Cursors.WaitCursor


        ' Read once and reused for both the employee-list connection and every per-employee detail
        ' connection.
        Dim sConnAutoMinder As String = My.Settings.autoMinderConnectionString
        ' Holding an instance from the start gives the outer Finally an object to dispose even
        ' when an exception strikes before either branch assigns the real command.
        Dim cmdAngajati As New SqlCommand

        ' Scratch date shared by every check, each of which overwrites it with its own expiry or
        ' planned date before comparing, so no value carries from one check into the next.
        Dim dCurrentDate As DateTime
        ' Set by any check that attaches a child node; at the end of each employee it decides
        ' whether that employee's node is added to the tree.
        Dim bAlertFound As Boolean = False

        ' Cleared first so a repeated check-up rebuilds the list instead of appending a second
        ' copy of every employee.
        tvAngajati.Nodes.Clear()
        ' This connection stays open across the whole employee loop because the reader below
        ' streams rows from it.
        Dim cnAM As New SqlConnection(sConnAutoMinder)
        Try
            ' Four query variants: active-only or all employees, crossed with administrator or any
            ' other user type. Every variant must return the columns read by name below, otherwise
            ' Item throws and the outer Catch ends the scan.
            If chkDoarAngajatiActivi.Checked = True Then
                ' Only the exact text "Administrator" gets the unrestricted inline query; any
                ' other user type takes the location-list path.
                If sTipUtilizator = "Administrator" Then
                    cmdAngajati = cnAM.CreateCommand
                    ' Inline SQL with no parameters; the Status='Activ' filter is the only
                    ' difference from the all-employees text further down.
                    cmdAngajati.CommandText = "SELECT AngajatID, Status, Locatia, NumePrenume, Functia, NrMarca, CIBI_Seria, CIBI_Numarul, CNP, CIBI_DataEliberarii, CIBI_Check, CIBI_DataExpirarii, CIBI_NotificareInAvans, " &
                    "PC_Check, PC_Seria, PC_Categoria, PC_DataEliberarii, PC_DataExpirarii, PC_NotificareInAvans" &
                    " FROM Angajati_ListaAngajati WHERE Status='Activ'"
                Else
                    ' The location list is handed to the stored procedure as @list, and the
                    ' procedure decides how that list restricts the rows.
                    cmdAngajati = New SqlCommand("CautaGetAngajatiActiviByLocatie", cnAM)
                    cmdAngajati.CommandType = CommandType.StoredProcedure
                    ' Declared as VarChar of size 1000; SqlParameter trims a longer input string
                    ' to the declared size before sending it.
                    Dim prmList As SqlParameter = cmdAngajati.Parameters.Add("@list", SqlDbType.VarChar, 1000)
                    prmList.Value = sListaLocatii
                End If
            Else
                If sTipUtilizator = "Administrator" Then
                    ' Same column list without the Status filter, so inactive employees are
                    ' returned too and receive image index 45.
                    cmdAngajati = cnAM.CreateCommand
                    cmdAngajati.CommandText = "SELECT AngajatID, Status, Locatia, NumePrenume, Functia, NrMarca, CIBI_Seria, CIBI_Numarul, CNP, CIBI_DataEliberarii, CIBI_Check, CIBI_DataExpirarii, CIBI_NotificareInAvans, " &
                    "PC_Check, PC_Seria, PC_Categoria, PC_DataEliberarii, PC_DataExpirarii, PC_NotificareInAvans" &
                    " FROM Angajati_ListaAngajati"
                Else
                    ' Same parameter setup as the active-only procedure call; only the procedure
                    ' name differs.
                    cmdAngajati = New SqlCommand("CautaGetAngajatiByLocatie", cnAM)
                    cmdAngajati.CommandType = CommandType.StoredProcedure
                    Dim prmList As SqlParameter = cmdAngajati.Parameters.Add("@list", SqlDbType.VarChar, 1000)
                    prmList.Value = sListaLocatii
                End If
            End If


            ' Opened only after the command is chosen; from the next line on, drAM keeps this
            ' connection busy until it is closed.
            cnAM.Open()
            ' Rows are read one at a time, and each row's details, alerts and tree insertion are
            ' handled completely before the next Read.
            Dim drAM As SqlDataReader = cmdAngajati.ExecuteReader
            While drAM.Read
                ' Values are kept as Object, so DBNull comes through unchanged. The CBool calls
                ' below throw on a DBNull flag, and outside the inner Try that reaches the outer
                ' Catch and stops the remaining employees.
                Dim oStatus As Object = drAM.Item("Status")
                Dim oIDAngajat As Object = drAM.Item("AngajatID")
                Dim oNumeAngajat As Object = drAM.Item("NumePrenume")
                Dim oFunctia As Object = drAM.Item("Functia")
                Dim oLocatia As Object = drAM.Item("Locatia")
                Dim oNrMarca As Object = drAM.Item("NrMarca")
                Dim oCNP As Object = drAM.Item("CNP")
                Dim oPC_Check As Object = drAM.Item("PC_Check")
                ' Both flags are read before the checks; the date columns behind them are touched
                ' only when the matching flag is true.
                Dim oCIBI_Check As Object = drAM.Item("CIBI_Check")

                ' Reset for every row so one employee's alerts never push the next employee into
                ' the tree.
                bAlertFound = False

                Dim ImageIndex As Integer

                ' Late-bound comparison on the Object value: only the exact text "Activ" selects
                ' image 44, and every other status selects 45.
                If oStatus = "Activ" Then
                    ImageIndex = 44
                Else
                    ImageIndex = 45
                End If
                ' The parent node is built before any check but attached to tvAngajati only at the
                ' end; until then children go onto a detached node.
                Dim Node As TreeNode = New TreeNode(oNumeAngajat.ToString & " (" & oLocatia.ToString & ") - " & oFunctia.ToString & " - nr. marcă: " & oNrMarca.ToString & " - CNP:" & oCNP.ToString, ImageIndex, ImageIndex)


                ' With CIBI_Check false, no ID-card alert can appear whatever dates are stored.
                If CBool(oCIBI_Check) = True Then
                    Dim oDataExpirarii As Object = drAM.Item("CIBI_DataExpirarii")
                    Dim oDataEliberarii As Object = drAM.Item("CIBI_DataEliberarii")
                    Dim oCib_ID As Object = drAM.Item("CIBI_Seria")
                    Dim oCiPi_NrCarte As Object = drAM.Item("CIBI_Numarul")
                    Dim oNotificareInAvans As Object = drAM.Item("CIBI_NotificareInAvans")
                    ' CDate on a DBNull or non-date expiry throws here, outside the inner Try, so
                    ' the outer Catch ends the whole scan.
                    dCurrentDate = CDate(oDataExpirarii)
                    ' A Passed result from compareDates is what every block treats as expired.
                    If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                        bAlertFound = True
                        ' The child key is a category prefix plus AngajatID, and the next line
                        ' looks the child up by that same key to colour it. ID-card alerts use
                        ' image index 42.
                        Node.Nodes.Add("ci_bi_depasit" & oIDAngajat.ToString, "Cartea/buletinul de identitate seria " & oCib_ID.ToString & ", nr. " & oCiPi_NrCarte.ToString & ", eliberat la data de " & Format(oDataEliberarii, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 42, 42)
                        Node.Nodes("ci_bi_depasit" & oIDAngajat.ToString).ForeColor = Color.Red
                        ' Red expired alerts feed nAngajati_AlerteExpirate, and orange
                        ' notice-period alerts feed nAngajati_AlerteInPerioadaNotificare.
                        nAngajati_AlerteExpirate += 1
                    Else
                        ' Any state other than Unchecked, including Indeterminate, suppresses
                        ' orange alerts and leaves only expired ones; the same test guards every
                        ' notice branch and the missing-licence warning.
                        If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                            ' A notice of "0" turns off the advance warning for this document. The
                            ' test compares the text form of the value, so the number itself is
                            ' converted only after it passes.
                            If oNotificareInAvans.ToString <> "0" Then
                                ' The date passed to compareDates is the expiry moved back by the
                                ' notice plus one more day. With an expiry on the 20th and a
                                ' notice of 10, the 9th is tested. The warning appears once that
                                ' date gets the same Passed result that marks an expired document.
                                If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                    bAlertFound = True
                                    ' Days left are the expiry minus today in whole days: an
                                    ' expiry on the 20th checked on the 12th shows 8.
                                    Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                    ' Notice messages give the issue date and the countdown but
                                    ' not the expiry date itself.
                                    Node.Nodes.Add("ci_bi_notificare" & oIDAngajat.ToString, "Cartea/buletinul de identitate seria " & oCib_ID.ToString & ", nr. " & oCiPi_NrCarte.ToString & ", eliberat la data de " & Format(oDataEliberarii, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 42, 42)
                                    Node.Nodes("ci_bi_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                    nAngajati_AlerteInPerioadaNotificare += 1
                                End If
                            End If
                        End If
                    End If
                End If

                ' The ElseIf is the exact negation of the If, so exactly one branch runs: a
                ' missing-licence warning when PC_Check is false, or the date checks when it is
                ' true.
                If Not CBool(oPC_Check) = True Then
                    '**************************************************************************************************************
                    'permisul de conducere
                    '**************************************************************************************************************
                    If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                        ' The missing-licence warning is coloured and counted as a notice-period
                        ' alert, so it disappears when only expired alerts are requested.
                        bAlertFound = True
                        Node.Nodes.Add("fara_permis" & oIDAngajat.ToString, "Angajatul nu posedă permis de conducere!", 6, 6)
                        Node.Nodes("fara_permis" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                        nAngajati_AlerteInPerioadaNotificare += 1
                    End If
                ElseIf CBool(oPC_Check) = True Then
                    ' Licence columns are read only in this branch, so their values are never
                    ' needed when the flag is off.
                    Dim oDataExpirarii As Object = drAM.Item("PC_DataExpirarii")
                    Dim oDataEliberarii As Object = drAM.Item("PC_DataEliberarii")
                    Dim oPC_Seria As Object = drAM.Item("PC_Seria")
                    Dim oPC_Categoria As Object = drAM.Item("PC_Categoria")
                    Dim oNotificareInAvans As Object = drAM.Item("PC_NotificareInAvans")
                    dCurrentDate = CDate(oDataExpirarii)
                    ' Same Passed test as the ID card; every licence child uses image index 6.
                    If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                        bAlertFound = True
                        Node.Nodes.Add("permis_depasit" & oIDAngajat.ToString, "Permisul de conducere seria " & oPC_Seria.ToString & ", categoria " & oPC_Categoria.ToString & ", eliberat la data de " & Format(oDataEliberarii, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 6, 6)
                        Node.Nodes("permis_depasit" & oIDAngajat.ToString).ForeColor = Color.Red
                        nAngajati_AlerteExpirate += 1
                    Else
                        If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                            If oNotificareInAvans.ToString <> "0" Then
                                ' CInt on a non-numeric notice value throws here, outside the
                                ' inner Try, so it ends the scan of all remaining employees rather
                                ' than only this one.
                                If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                    bAlertFound = True
                                    ' The countdown is measured from the unshifted expiry, not
                                    ' from the shifted date used to open the window.
                                    Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                    Node.Nodes.Add("permis_notificare" & oIDAngajat.ToString, "Permisul de conducere seria " & oPC_Seria.ToString & ", categoria " & oPC_Categoria.ToString & ", eliberat la data de " & Format(oDataEliberarii, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 6, 6)
                                    Node.Nodes("permis_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                    nAngajati_AlerteInPerioadaNotificare += 1
                                End If
                            End If
                        End If
                    End If
                End If


                ' Details use a fresh connection because cnAM still has drAM open, and a
                ' SqlConnection allows only one open reader unless its connection string enables
                ' multiple active result sets.
                Dim cmdDetalii As New SqlCommand
                Dim cnAMDetalii As New SqlConnection(sConnAutoMinder)
                ' This inner Try isolates detail failures: the error is reported, alerts already
                ' attached for this employee still count, and the outer loop continues with the
                ' next employee.
                Try
                    cmdDetalii = cnAMDetalii.CreateCommand
                    cmdDetalii.CommandText = "SELECT AM_Check, AM_DataExpirarii, AM_DataEfectuarii, AM_NrCertMedical, AM_UnitateaSanitara, AM_Localitatea, AM_NotificareaInAvans, " & _
                    "EP_Check, EP_DataExpirarii, EP_DataEfectuarii, EP_NrCertMedical, EP_UnitateaSanitara, EP_Localitatea, EP_NotificareaInAvans, " & _
                    "ATA_Check, ATA_DataExpirarii, ATA_DataEmiterii, ATA_NrAtestat, ATA_EliberatDe, ATA_Localitatea, ATA_NotificareaInAvans, " & _
                    "IP_Check, IP_DataViitoruluiInstructaj, IP_DataUltimuluiInstructaj, IP_NotificareInAvans, " & _
                    "CJ_Check, CJ_ValabilPanaLa, CJ_NotificareInAvans, " & _
                    "ADR_Check, ADR_DataExpirarii, ADR_DataEmiterii, ADR_NrCertificat, ADR_EliberatDe, ADR_Localitatea, ADR_NotificareaInAvans, " & _
                    "AP_Check, AP_DataExpirarii, AP_DataEmiterii, AP_NrAtestat, AP_EliberatDe, AP_Localitatea, AP_NotificareaInAvans, " & _
                    "ATP_Check, ATP_DataExpirarii, ATP_DataEmiterii, ATP_NrAtestat, ATP_EliberatDe, ATP_NotificareaInAvans, " & _
                    "CES_Check, CES_DataExpirarii, CES_DataEmiterii, CES_NrCard, CES_EmisDe, CES_NotificareaInAvans" & _
                    " FROM Angajati_ListaAngajatiDetalii WHERE AngajatID=@AngajatID"
                    ' The ID read from the first query is passed as a parameter, with its type
                    ' inferred from that value, rather than concatenated into the SQL.
                    cmdDetalii.Parameters.AddWithValue("@AngajatID", oIDAngajat)
                    cnAMDetalii.Open()
                    Dim drAMDetalii As SqlDataReader = cmdDetalii.ExecuteReader
                    ' Every returned detail row is processed; an employee with no row in
                    ' Angajati_ListaAngajatiDetalii simply gets no detail alerts.
                    While drAMDetalii.Read
                        ' All nine section flags are read up front, and each section below reads
                        ' its own columns only when its flag is true.
                        Dim oAM_Check As Object = drAMDetalii.Item("AM_Check")
                        Dim oEP_Check As Object = drAMDetalii.Item("EP_Check")

                        Dim oATA_Check As Object = drAMDetalii.Item("ATA_Check")
                        Dim oIP_Check As Object = drAMDetalii.Item("IP_Check")
                        Dim oCJ_Check As Object = drAMDetalii.Item("CJ_Check")
                        Dim oADR_Check As Object = drAMDetalii.Item("ADR_Check")
                        Dim oAP_Check As Object = drAMDetalii.Item("AP_Check")
                        Dim oATP_Check As Object = drAMDetalii.Item("ATP_Check")
                        Dim oCES_Check As Object = drAMDetalii.Item("CES_Check")

                        ' Each detail section repeats the ID-card pattern: a red expired child or
                        ' an orange notice-period child, each keyed by its own prefix plus
                        ' AngajatID.
                        If CBool(oAM_Check) = True Then
                            'analize medicale
                            Dim oDataExpirarii As Object = drAMDetalii.Item("AM_DataExpirarii")
                            Dim oDataEfectuarii As Object = drAMDetalii.Item("AM_DataEfectuarii")
                            Dim oNrCertMedical As Object = drAMDetalii.Item("AM_NrCertMedical")
                            Dim oUnitateaSanitara As Object = drAMDetalii.Item("AM_UnitateaSanitara")
                            Dim oLocalitatea As Object = drAMDetalii.Item("AM_Localitatea")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("AM_NotificareaInAvans")
                            ' A bad date here throws into the inner Catch, which skips every later
                            ' section for this employee while keeping the alerts already attached.
                            dCurrentDate = CDate(oDataExpirarii)
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                ' AM and EP alerts use image index 10.
                                Node.Nodes.Add("analize_depasite" & oIDAngajat.ToString, "Analizele medicale efectuate în localitatea " & oLocalitatea.ToString & ", în cadrul unității sanitare " & oUnitateaSanitara.ToString & " cu certificatul medical nr. " + oNrCertMedical.ToString & ", pe data de " + Format(oDataEfectuarii, "dd.MM.yyyy") + ", au expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 10, 10)
                                Node.Nodes("analize_depasite" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        ' A non-numeric notice here also throws, but inside the
                                        ' inner Try, so only this employee's remaining sections
                                        ' are lost.
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("analize_notificare" & oIDAngajat.ToString, "Analizele medicale efectuate în localitatea " & oLocalitatea.ToString & ", în cadrul unității sanitare " & oUnitateaSanitara.ToString & " cu certificatul medical nr. " + oNrCertMedical.ToString & ", pe data de " + Format(oDataEfectuarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 10, 10)
                                            Node.Nodes("analize_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Mirrors the AM section column for column, with only the EP prefix and
                        ' message text changed.
                        If CBool(oEP_Check) = True Then
                            'examen psihologic
                            Dim oDataExpirarii As Object = drAMDetalii.Item("EP_DataExpirarii")
                            Dim oDataEfectuarii As Object = drAMDetalii.Item("EP_DataEfectuarii")
                            Dim oNrCertMedical As Object = drAMDetalii.Item("EP_NrCertMedical")
                            Dim oUnitateaSanitara As Object = drAMDetalii.Item("EP_UnitateaSanitara")
                            Dim oLocalitatea As Object = drAMDetalii.Item("EP_Localitatea")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("EP_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' A Passed expiry marks this section red and counts it as expired,
                            ' just as in the sections above.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("examen_depasit" & oIDAngajat.ToString, "Examenul psihologic efectuat în localitatea " & oLocalitatea.ToString & ", în cadrul unității sanitare " & oUnitateaSanitara.ToString & " cu certificatul medical nr. " + oNrCertMedical.ToString & ", pe data de " + Format(oDataEfectuarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 10, 10)
                                Node.Nodes("examen_depasit" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("examen_notificare" & oIDAngajat.ToString, "Examenul psihologic efectuat în localitatea " & oLocalitatea.ToString & ", în cadrul unității sanitare " & oUnitateaSanitara.ToString & " cu certificatul medical nr. " + oNrCertMedical.ToString & ", pe data de " + Format(oDataEfectuarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 10, 10)
                                            Node.Nodes("examen_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The issue date is read from ATA_DataEmiterii, and ATA, ADR and AP
                        ' messages include issuer and locality; these alerts use image index 8.
                        If CBool(oATA_Check) = True Then
                            'atestat transport agabaritic
                            Dim oDataExpirarii As Object = drAMDetalii.Item("ATA_DataExpirarii")
                            Dim oDataEliberarii As Object = drAMDetalii.Item("ATA_DataEmiterii")
                            Dim oNrAtestat As Object = drAMDetalii.Item("ATA_NrAtestat")
                            Dim oEliberatDe As Object = drAMDetalii.Item("ATA_EliberatDe")
                            Dim oLocalitatea As Object = drAMDetalii.Item("ATA_Localitatea")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("ATA_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("atestatTA_expirat" & oIDAngajat.ToString, "Atestatul transport agabaritic eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 8, 8)
                                Node.Nodes("atestatTA_expirat" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("atestatTA_notificare" & oIDAngajat.ToString, "Atestatul transport agabaritic eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 8, 8)
                                            Node.Nodes("atestatTA_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Unlike the other sections, IP checks the planned next session, so red
                        ' means that planned date has passed and the notice window counts back
                        ' from it.
                        If CBool(oIP_Check) = True Then
                            'instruiri periodice
                            Dim oDataPlanificata As Object = drAMDetalii.Item("IP_DataViitoruluiInstructaj")
                            Dim oDataUltimaInstructaj As Object = drAMDetalii.Item("IP_DataUltimuluiInstructaj")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("IP_NotificareInAvans")
                            ' The last-session date is used only in message text and plays no part
                            ' in the comparison.
                            dCurrentDate = CDate(oDataPlanificata)
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("instructaj_depasit" & oIDAngajat.ToString, "Instructajul periodic efectuat ultima dată pe " & Format(oDataUltimaInstructaj, "dd.MM.yyyy") & ", planificat la data de " & Format(oDataPlanificata, "dd.MM.yyyy") & " a fost depășit!", 6, 6)
                                Node.Nodes("instructaj_depasit" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        ' Example: a session planned for the 30th with a notice of
                                        ' 5 tests the 24th, and the countdown is measured to the
                                        ' 30th.
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("instructaj_notificare" & oIDAngajat.ToString, "Instructajul periodic efectuat ultima dată pe " & Format(oDataUltimaInstructaj, "dd.MM.yyyy") & ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 6, 6)
                                            Node.Nodes("instructaj_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        'cazier juridic
                        If CBool(oCJ_Check) = True Then
                            ' CJ stores only a valid-until date and a notice, so its messages
                            ' carry just the date or the day count.
                            Dim oDataExpirarii As Object = drAMDetalii.Item("CJ_ValabilPanaLa")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("CJ_NotificareInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' Same Passed test as the other sections, applied to the valid-until
                            ' date.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("cazier_depasit" & oIDAngajat.ToString, "Cazierul juridic a expirat la data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 6, 6)
                                Node.Nodes("cazier_depasit" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("cazier_notificare" & oIDAngajat.ToString, "Valabilitatea cazierului juridic se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 6, 6)
                                            Node.Nodes("cazier_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Same shape as the ATA section, with the ADR certificate number in place
                        ' of an attestation number.
                        If CBool(oADR_Check) = True Then
                            'certificat ADR
                            Dim oDataExpirarii As Object = drAMDetalii.Item("ADR_DataExpirarii")
                            Dim oDataEliberarii As Object = drAMDetalii.Item("ADR_DataEmiterii")
                            Dim oNrCertificat As Object = drAMDetalii.Item("ADR_NrCertificat")
                            Dim oEliberatDe As Object = drAMDetalii.Item("ADR_EliberatDe")
                            Dim oLocalitatea As Object = drAMDetalii.Item("ADR_Localitatea")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("ADR_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' Expired ADR alerts are added to the employee node like every other
                            ' category, each under its own key.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("certificatADR_expirat" & oIDAngajat.ToString, "Certificatul ADR eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrCertificat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 8, 8)
                                Node.Nodes("certificatADR_expirat" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("certificatADR_notificare" & oIDAngajat.ToString, "Certificatul ADR eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrCertificat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 8, 8)
                                            Node.Nodes("certificatADR_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Same shape as the ATA section, read from the AP columns.
                        If CBool(oAP_Check) = True Then
                            'atestat profesional
                            Dim oDataExpirarii As Object = drAMDetalii.Item("AP_DataExpirarii")
                            Dim oDataEliberarii As Object = drAMDetalii.Item("AP_DataEmiterii")
                            Dim oNrAtestat As Object = drAMDetalii.Item("AP_NrAtestat")
                            Dim oEliberatDe As Object = drAMDetalii.Item("AP_EliberatDe")
                            Dim oLocalitatea As Object = drAMDetalii.Item("AP_Localitatea")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("AP_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' Passed marks this attestation red and counts it as expired.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("atestat_expirat" & oIDAngajat.ToString, "Atestatul profesional eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 8, 8)
                                Node.Nodes("atestat_expirat" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("atestat_notificare" & oIDAngajat.ToString, "Atestatul profesional eliberat de " & oEliberatDe.ToString & ", în localitatea " & oLocalitatea.ToString & " cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 8, 8)
                                            Node.Nodes("atestat_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' ATP has no locality column, so its messages name only the issuer, number
                        ' and dates.
                        If CBool(oATP_Check) = True Then
                            'atestat transport persoane
                            Dim oDataExpirarii As Object = drAMDetalii.Item("ATP_DataExpirarii")
                            Dim oDataEliberarii As Object = drAMDetalii.Item("ATP_DataEmiterii")
                            Dim oNrAtestat As Object = drAMDetalii.Item("ATP_NrAtestat")
                            Dim oEliberatDe As Object = drAMDetalii.Item("ATP_EliberatDe")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("ATP_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' Expired ATP alerts use image index 8 like the other attestations.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("atestatTP_expirat" & oIDAngajat.ToString, "Atestatul transport persoane eliberat de " & oEliberatDe.ToString & ", cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 8, 8)
                                Node.Nodes("atestatTP_expirat" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("atestatTP_notificare" & oIDAngajat.ToString, "Atestatul transport persoane eliberat de " & oEliberatDe.ToString & ", cu nr. " + oNrAtestat.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 8, 8)
                                            Node.Nodes("atestatTP_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The issuer comes from CES_EmisDe and the card number from CES_NrCard;
                        ' there is no locality.
                        If CBool(oCES_Check) = True Then
                            'cardul european de sănătate
                            Dim oDataExpirarii As Object = drAMDetalii.Item("CES_DataExpirarii")
                            Dim oDataEliberarii As Object = drAMDetalii.Item("CES_DataEmiterii")
                            Dim oNrCard As Object = drAMDetalii.Item("CES_NrCard")
                            Dim oEliberatDe As Object = drAMDetalii.Item("CES_EmisDe")
                            Dim oNotificareInAvans As Object = drAMDetalii.Item("CES_NotificareaInAvans")
                            dCurrentDate = CDate(oDataExpirarii)
                            ' Expired CES alerts use image index 10.
                            If compareDates(dCurrentDate, Today) = DateCompareType.Passed Then
                                bAlertFound = True
                                Node.Nodes.Add("CES_expirat" & oIDAngajat.ToString, "Cardul european de sănătate nr. " & oNrCard.ToString & ", emis de" & oEliberatDe.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", a expirat pe data de " & Format(oDataExpirarii, "dd.MM.yyyy") & "!", 10, 10)
                                Node.Nodes("CES_expirat" & oIDAngajat.ToString).ForeColor = Color.Red
                                nAngajati_AlerteExpirate += 1
                            Else
                                If chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If oNotificareInAvans.ToString <> "0" Then
                                        ' The notice window is computed the same way as in every
                                        ' other section.
                                        If compareDates(dCurrentDate.AddDays((-1 * CInt(oNotificareInAvans.ToString)) - 1), Today) = DateCompareType.Passed Then
                                            bAlertFound = True
                                            Dim countDown As TimeSpan = dCurrentDate.Subtract(Date.Today)
                                            Node.Nodes.Add("CES_notificare" & oIDAngajat.ToString, "Cardul european de sănătate nr. " & oNrCard.ToString & ", emis de" & oEliberatDe.ToString & ", pe data de " + Format(oDataEliberarii, "dd.MM.yyyy") + ", se află în perioada de notificare! Mai sunt " & countDown.Days.ToString & " zile până expiră!", 8, 8)
                                            Node.Nodes("CES_notificare" & oIDAngajat.ToString).ForeColor = Color.DarkOrange
                                            nAngajati_AlerteInPerioadaNotificare += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End While
                    ' Closed explicitly on success; on failure the Finally's connection close ends
                    ' the reader instead.
                    drAMDetalii.Close()
                Catch ex As Exception
                    ' When bParamStart is True the error text goes to LogIt and no dialog appears.
                    ' Otherwise a message box is shown, once per failing employee, because this
                    ' Catch sits inside the loop.
                    If bParamStart = True Then
                        LogIt("Eroare 'info angajați': " & vbCrLf & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
                    Else
                        MsgBox("Eroare 'info angajați': " & vbCrLf & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Runs for every employee whether or not the detail query failed, so each
                    ' per-employee connection is released before the next row is read.
                    cnAMDetalii.Close()
                    cnAMDetalii.Dispose()
                End Try
                ' Employees with no alert at all are left out of the tree.
                If bAlertFound = True Then
                    tvAngajati.Nodes.Add(Node)
                End If


            End While
            ' Reached only when every employee row was read; on failure the Finally closes cnAM,
            ' and the reader cannot be used after that.
            drAM.Close()
        Catch ex As Exception
            ' Any failure in choosing, opening or reading the employee list stops the loop, and
            ' nodes added before the failure stay in the tree.
            If bParamStart = True Then
                LogIt("Eroare 'angajați': " & vbCrLf & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
            Else
                ' Same reporting split as the inner Catch, but it fires at most once per call,
                ' since this Catch sits outside the loop.
                MsgBox("Eroare 'angajați': " & vbCrLf & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, MsgBoxStyle.Exclamation, "autoMinder")
            End If
        Finally
            ' Runs on both paths; disposing cmdAngajati last relies on it always holding an object
            ' from its initial New.
            cnAM.Close()
            cnAM.Dispose()
            cmdAngajati.Dispose()
        End Try

        ' Expanded so every alert shows without clicking, and only employees with alerts are
        ' present to expand.
        tvAngajati.ExpandAll()

        ' Sets Arrow explicitly rather than restoring whatever cursor the form had before the
        ' call.
        Me.Cursor = Cursors.Arrow
    End Sub

End Class
