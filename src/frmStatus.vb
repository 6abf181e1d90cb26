Imports System.Data.SqlClient
Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

#Region "Verificare status Autovehicule - NOTIFICĂRI"
    ''' <summary>
    ''' Scans every vehicle in MainTable, or only those with Status 'Activ' when DoarAutoActive is
    ''' set. It builds one tree node per vehicle, with a red child for each overdue item and a dark
    ''' orange child for each item inside its notice window. Each section reads one table for the
    ''' current vehicle. A section that throws reports the error and the scan moves on to the next
    ''' section, so one bad record only drops the rows after it in that same section; nodes already
    ''' added stay.
    ''' </summary>
    Private Sub DoCheckUp_Autovehicule()
        ' The form's own cursor is switched to the wait cursor for the whole scan. The matching
        ' reset to Arrow is the last statement of this method, after the tree has been filled and
        ' a node selected.
        Me.Cursor = Cursors.WaitCursor
        ' With bParamStart set, the run writes to LogIt instead of showing the balloon, and every
        ' section logs its errors instead of showing a message box.
        If bParamStart Then
            ' The dashed lines frame the heading, so each run of this check starts a separate,
            ' easy-to-find block in the LogIt output.
            LogIt("--------------------------------------------")
            ' This heading is the only LogIt text the method writes when nothing fails. Every
            ' later LogIt call here sits in a Catch block, so any further lines from this method
            ' are error reports.
            LogIt("Se verifică status notificări autovehicule.")
            LogIt("--------------------------------------------")
        Else
            ' The 500 ms timeout is only a hint; Windows applies its own minimum and maximum
            ' display times.
            NotifyIcon1.BalloonTipTitle = "autoMinder Agent"
            ' The text is set on every interactive run, before the counters are reset. Nothing
            ' later in this method clears or replaces it.
            NotifyIcon1.BalloonTipText = "Vă rog așteptați! Se verifică status notificări autovehicule..."
            ' ShowBalloonTip returns at once, so the scan begins while the balloon is still on
            ' screen.
            NotifyIcon1.ShowBalloonTip(500)
        End If
        ' Both totals start at zero on every run. Each red node adds one to nAuto_AlerteExpirate
        ' and each dark orange node adds one to nAuto_AlerteInPerioadaNotificare, so the totals
        ' match the nodes in the tree.
        nAuto_AlerteExpirate = 0
        ' Neither counter is declared in this method, so both keep their values after it returns.
        ' The Service check at the end adds only to nAuto_AlerteExpirate; it never touches this
        ' second counter.
        nAuto_AlerteInPerioadaNotificare = 0
        ' This settings object is used only to read DoarAutoActive. The read happens before the
        ' vehicle query is built, so the setting in effect at the start decides which rows the
        ' whole run sees.
        Dim conf As AppSettings = New AppSettings(AppSettings.Config.PrivateFile)
        ' False is the starting value, so the whole of MainTable stays in scope unless the setting
        ' says otherwise.
        Dim AutoActive As Boolean = False
        ' An empty setting means all vehicles are scanned. Any other text goes through VB's
        ' implicit string-to-Boolean conversion, so it must read as "True", "False" or a number.
        ' Other text throws here, before the Try below.
        If conf.GetSetting("DoarAutoActive") = "" Then
            ' Gives the same result as the initial value. It keeps both branches of the test
            ' assigning AutoActive explicitly.
            AutoActive = False
        Else
            ' GetSetting is called a second time here rather than reusing the text tested above.
            ' Both calls read the same key. The implicit conversion described above happens on
            ' this assignment.
            AutoActive = conf.GetSetting("DoarAutoActive")
        End If
        ' Hidden while the scan runs and shown again at the end. Its state is read afresh for each
        ' item; when it is checked, only overdue items are added.
        chkDoarAlerteDepasite.Visible = False
        ' Start time of the whole scan. Every GetSecundeRamase call receives this same value, not
        ' the time the current vehicle or section began.
        Dim CurrTime As DateTime = DateTime.Now
        ' The label and the progress bar are shown together here and hidden together after the
        ' outer Try. While they are visible, a scan is in progress.
        lblSecundeRamase.Visible = True
        ' Shown before its maximum is set. The value is reset to zero a few statements later, so
        ' the bar never briefly shows a value from an earlier run against the new maximum.
        pbNotificari.Visible = True
        ' The multiplier 29 equals the number of GetSecundeRamase calls made for each vehicle in
        ' the loop below: one after each of the 28 sections and one after the Service check.
        ' Adding or removing a section means changing both. The filter is the same one used on the
        ' SELECT below, so the count and the rows read agree. For example, 12 active vehicles give
        ' a maximum of 348.
        pbNotificari.Maximum = GetNumarInregistrari("MainTable", IIf(AutoActive, "Status=N'Activ'", "")) * 29
        ' Reset so progress from an earlier run does not remain. It must follow the Maximum
        ' assignment above, because the bar keeps Value within its range.
        pbNotificari.Value = 0
        ' Holds the deadline of the record being tested. Because it is a DateTime, assigning an
        ' Object column to it converts at run time, so a NULL or non-date value throws at the
        ' assignment itself.
        Dim dw As DateTime
        ' Read once and reused for every connection of the run: the vehicle connection plus a
        ' fresh one for each of the 26 table sections of each vehicle. For 12 vehicles, none of
        ' them in Service, that is 1 + 12 × 26 = 313 connections opened.
        Dim ConStrNotificari As String = My.Settings.autoMinderConnectionString
        ' Reassigned many times. It first holds the vehicle connection, then a new connection at
        ' the start of each table section. After the loop it refers to whichever connection was
        ' created last.
        Dim conNotificari As SqlConnection
        ' The first CreateCommand below replaces this object. From then on the variable always
        ' holds a command from whichever connection was opened most recently.
        Dim cmdNotificari As New SqlCommand
        ' Cleared first so results from an earlier run do not remain beside the new ones.
        tvAutovehicule.Nodes.Clear()

        ' This connection carries the vehicle reader for the whole loop. SqlClient allows only one
        ' open reader per connection unless MARS is enabled, so each section below opens its own
        ' connection instead of running a command on this one.
        conNotificari = New SqlConnection(ConStrNotificari)
        ' Kept apart so the Finally below still closes it after conNotificari moves to the sections.
        Dim conAutovehicule As SqlConnection = conNotificari
        ' Opening the vehicle connection is inside this Try. A connection failure therefore goes
        ' to the outer Catch, leaving the tree empty after the Clear above and the counters at
        ' zero.
        Try
            ' Stays open across all vehicles, because drAutovehicule keeps reading from it until
            ' the loop ends.
            conNotificari.Open()
            ' The vehicle reader obtained from this command belongs to conAutovehicule. Replacing
            ' cmdNotificari in later sections does not affect it; only closing that connection
            ' ends it.
            cmdNotificari = conNotificari.CreateCommand
            ' Sections 1 and 2 and the odometer fallback take their values from this row; every
            ' other section queries its own table by MainID.
            cmdNotificari.CommandText = "SELECT Status, MainID, NumarInmatriculare, Marca, Model, UltimaValoareOdometru, KilometriInitiali, IntervalRevizie, ChkDataExpirareCertInmatriculare, DataExpirareCertificatInmatriculare, NotificareInAvansExpirareCertificatInmatriculare, ChkCardCarburant, NumarCardCarburant, DataExpirareCardCarburant, NotificareInAvans FROM MainTable" & IIf(AutoActive, " WHERE Status='Activ'", "")
            ' A forward-only reader. It stays open while all 28 sections and the Service check run
            ' for the current row, so each row is read once and never revisited.
            Dim drAutovehicule As SqlDataReader = cmdNotificari.ExecuteReader
            ' One pass of this loop handles one vehicle. The order is fixed: the two checks that
            ' use MainTable columns, then 26 table sections, then the Service check, then the
            ' decision to add the node.
            While drAutovehicule.Read
                ' Declared inside the loop, so no value from the previous vehicle carries over.
                ' Both branches below assign it before any section reads it.
                Dim KilometrajValid As Integer
                ' A last odometer reading of 0 falls back to the initial kilometres. For example,
                ' UltimaValoareOdometru 0 with KilometriInitiali 120000 gives 120000. This value
                ' drives every km-based check below. A NULL in the column actually read throws
                ' here, outside the per-section handlers, and the outer Catch then ends the scan
                ' for all remaining vehicles.
                If CInt(drAutovehicule.Item("UltimaValoareOdometru")) = 0 Then
                    ' Assigned through an implicit conversion to Integer, so a NULL in
                    ' KilometriInitiali also throws here when the last reading is zero.
                    KilometrajValid = drAutovehicule.Item("KilometriInitiali")
                Else
                    ' Reached for any reading other than zero, including a negative one. The CInt
                    ' test above has already shown that the value converts.
                    KilometrajValid = drAutovehicule.Item("UltimaValoareOdometru")
                End If
                ' The text takes the form "Marca Model (NumarInmatriculare)". The same text names
                ' the vehicle in every error message below.
                Dim VehicleName As String = drAutovehicule.Item("Marca").ToString & " " & drAutovehicule.Item("Model").ToString & " (" & drAutovehicule.Item("NumarInmatriculare").ToString & ")"
                ' Built for every vehicle, but added to the tree only if it ends up with at least
                ' one child.
                Dim nodeAuto As New TreeNode(VehicleName, 2, 2)
                '1. Certificat de înmatriculare:
                Try
                    ' MainID keeps the keys of sections 1 and 2 unique within this vehicle; each
                    ' of those sections adds at most one node.
                    Dim MainID As Integer = drAutovehicule.Item("MainID")
                    ' Converted implicitly to Boolean. A NULL flag throws here, and the
                    ' certificate gets no alert for this vehicle.
                    Dim ChkCertInmatr As Boolean = drAutovehicule.Item("ChkDataExpirareCertInmatriculare")
                    ' Assigned and read only inside the If below. When the check is off, it keeps
                    ' its default and is never formatted into a message.
                    Dim CertInmatr As DateTime
                    ' Read before ChkCertInmatr is tested, so a NULL here throws even when the
                    ' certificate check is switched off.
                    Dim CertInmatrNotif As Integer = drAutovehicule.Item("NotificareInAvansExpirareCertificatInmatriculare")
                    ' With the check off, nothing after this test runs for the certificate. The
                    ' notice read above has still been converted, so its NULL case still throws.
                    If ChkCertInmatr Then
                        ' The expiry date is read only when the check is on. A NULL date with the
                        ' check on throws, and the certificate gets no alert.
                        CertInmatr = drAutovehicule.Item("DataExpirareCertificatInmatriculare")
                        ' The same date goes into two variables: CertInmatr is formatted into the
                        ' messages and dw feeds the comparisons.
                        dw = CertInmatr
                        ' compareDates is given the deadline and today. Throughout this method a
                        ' result of Passed is the overdue branch, and any other result falls through to
                        ' the notice-window test.
                        If compareDates(dw, Today) = DateCompareType.Passed Then
                            ' The arguments are key, text, image index and selected image index.
                            ' The next line looks the node up by the same key to colour it.
                            ' Nodes.Item(key) returns the first match, so keys must not repeat
                            ' within nodeAuto; each key is a prefix plus the record ID.
                            nodeAuto.Nodes.Add("cert_inmatric_depasita" & MainID.ToString, "Certificatul de înmatriculare a expirat pe data de " & Format(CertInmatr, "dd.MM.yyyy") & "!", 8, 8)
                            ' Red marks an overdue item and dark orange marks one inside its
                            ' notice window. Each colour must stay paired with the counter
                            ' incremented next to it.
                            nodeAuto.Nodes.Item("cert_inmatric_depasita" & MainID.ToString).ForeColor = Color.Red
                            ' Incremented only after the node is coloured. If Add or the lookup
                            ' throws, the total is not raised for that certificate.
                            nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                        Else
                            ' Checked means overdue items only. This test sits inside the
                            ' not-overdue branch, so overdue items are listed either way.
                            If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                ' A notice of 0 days turns the early warning off, leaving only the
                                ' overdue test.
                                If CertInmatrNotif.ToString <> "0" Then
                                    ' The window starts N + 1 days before the deadline, since -1 *
                                    ' N - 1 is -(N + 1). With an expiry on 20.03 and 10 days'
                                    ' notice, the date passed to compareDates is 09.03. The
                                    ' warning is added when compareDates returns Passed for that date
                                    ' against today, the same result that marks a deadline as
                                    ' passed.
                                    If compareDates(dw.AddDays(-1 * CInt(CertInmatrNotif.ToString) - 1), Today) = DateCompareType.Passed Then
                                        ' Whole days left, with Today taken at midnight. A
                                        ' deadline of 20.03 seen on 14.03 gives 6. Any time of day
                                        ' on the deadline is dropped by .Days, so 20.03 15:00
                                        ' still gives 6.
                                        Dim WarningLength1 As TimeSpan = dw.Subtract(Today)
                                        ' Format with "dd.MM.yyyy" pads day and month to two
                                        ' digits and adds the four-digit year. The fifth of March
                                        ' therefore appears as 05.03 followed by the year in every
                                        ' date shown by this method.
                                        nodeAuto.Nodes.Add("cert_inmatric_notificare" & MainID.ToString, "Certificatul de înmatriculare va expira pe data de " & Format(CertInmatr, "dd.MM.yyyy") & "! Mai sunt " & WarningLength1.Days.ToString & " zile până expiră!", 8, 8)
                                        ' The key lookup finds the node just added, because the
                                        ' notice key differs from the overdue key by its suffix
                                        ' and the two branches never both run.
                                        nodeAuto.Nodes.Item("cert_inmatric_notificare" & MainID.ToString).ForeColor = Color.DarkOrange
                                        ' A certificate inside its window adds to this counter and
                                        ' never to the overdue counter, because the two branches
                                        ' exclude each other.
                                        nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                    End If
                                End If

                            End If
                        End If
                    End If
                Catch exCertInmatricularii As Exception
                    ' Errors go to LogIt when bParamStart is set. Otherwise they go to a modal
                    ' message box, and the scan waits for the user before it continues.
                    If bParamStart Then
                        ' The log entry has the section caption, the vehicle name between blank
                        ' lines, then the exception's Source and Message. No stack trace is
                        ' written.
                        LogIt("Eroare 'Certificat de înmatriculare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & "Sursă: " & exCertInmatricularii.Source & vbCrLf & "Mesaj: " & exCertInmatricularii.Message)
                    Else
                        ' The caption before the colon names the section. The title autoMinder and
                        ' the Exclamation icon are shared by every error box in this method.
                        MsgBox("Eroare 'Certificat de înmatriculare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & "Sursă: " & exCertInmatricularii.Source & vbCrLf & "Mesaj: " & exCertInmatricularii.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                End Try


                ' The first of the 29 calls per vehicle that the progress maximum is based on.
                GetSecundeRamase(CurrTime)
                '2. Card de carburanți
                Try
                    ' Read again because the MainID of section 1 is local to that Try block. Both
                    ' reads take the same column of the same row.
                    Dim MainID As Integer = drAutovehicule.Item("MainID")
                    ' A NULL flag throws here, and the card gets no alert.
                    Dim ChkCC As Boolean = drAutovehicule.Item("ChkCardCarburant")
                    ' With the flag off, nothing else of the fuel card is read, so its number,
                    ' notice and date can be empty without error.
                    If ChkCC Then
                        ' ToString turns a NULL card number into empty text. The message then
                        ' shows an empty pair of quotes instead of failing.
                        Dim NumarCC As String = drAutovehicule.Item("NumarCardCarburant").ToString
                        ' Nothing gives DateTime.MinValue here. It is replaced below before any
                        ' comparison uses it.
                        Dim ExpCC As DateTime = Nothing
                        ' This column is used here as the fuel card's notice. It is read before
                        ' the expiry date, so a NULL here throws and the card gets no alert even
                        ' when its date is set.
                        Dim NotifCC As Integer = drAutovehicule.Item("NotificareInAvans")
                        ' A NULL or non-date expiry makes CDate throw, so such a card is reported
                        ' through the Catch below rather than skipped silently.
                        If IsDate(CDate(drAutovehicule.Item("DataExpirareCardCarburant"))) Then
                            ' Read from the reader again instead of reusing the CDate result
                            ' above. Both give the same date.
                            ExpCC = drAutovehicule.Item("DataExpirareCardCarburant")
                            ' Only the expiry date is tested. The key uses MainID, so each vehicle
                            ' gets at most one fuel card alert.
                            If compareDates(ExpCC, Today) = DateCompareType.Passed Then
                                ' The key uses MainID rather than a card ID, because this row
                                ' carries a single fuel card.
                                nodeAuto.Nodes.Add("card_carb_depasita" & MainID.ToString, "Cardul de carburant cu numărul '" & NumarCC & "' a expirat pe data de " & Format(ExpCC, "dd.MM.yyyy") & "!", 8, 8)
                                nodeAuto.Nodes.Item("card_carb_depasita" & MainID.ToString).ForeColor = Color.Red
                                ' Shares the overdue counter with the certificate, so a vehicle
                                ' whose certificate and fuel card have both expired adds 2.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    ' NotifCC is an Integer, so a zero notice gives exactly "0". A
                                    ' negative notice is not "0" and reaches the window test. With
                                    ' -3, -1 × -3 - 1 = 2, so the date tested is two days after
                                    ' the expiry.
                                    If NotifCC.ToString <> "0" Then
                                        ' Same window as the certificate: a 30-day notice on a
                                        ' card expiring 31.12 tests the date 30.11.
                                        If compareDates(ExpCC.AddDays(-1 * CInt(NotifCC.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' For a card expiring 31.12 seen on 25.12, the
                                            ' TimeSpan holds 6 whole days.
                                            Dim WarningLength1 As TimeSpan = ExpCC.Subtract(Today)
                                            ' The card number is quoted in the message, so two
                                            ' cards of different vehicles stay distinguishable
                                            ' under their separate vehicle nodes.
                                            nodeAuto.Nodes.Add("card_carb_notificare" & MainID.ToString, "Cardul de carburant cu numărul '" & NumarCC & "' va expira pe data de " & Format(ExpCC, "dd.MM.yyyy") & "! Mai sunt " & WarningLength1.Days.ToString & " zile până expiră!", 8, 8)
                                            nodeAuto.Nodes.Item("card_carb_notificare" & MainID.ToString).ForeColor = Color.DarkOrange
                                            ' One fuel-card warning adds one to the notice
                                            ' counter, which matches the single node this branch
                                            ' adds.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch exCardCarb As Exception
                    ' The fuel card handler writes the same fields as the certificate handler, so
                    ' log entries from both sections have one layout.
                    If bParamStart Then
                        LogIt("Eroare 'Card de carburant': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & "Sursă: " & exCardCarb.Source & vbCrLf & "Mesaj: " & exCardCarb.Message)
                    Else
                        ' With bParamStart off, one bad fuel card record raises one box per
                        ' vehicle. It cannot raise more, because the section holds a single row.
                        MsgBox("Eroare 'Card de carburant': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & "Sursă: " & exCardCarb.Source & vbCrLf & "Mesaj: " & exCardCarb.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                End Try

                ' Second of the 29 progress calls for the current vehicle. It runs whether or not
                ' the fuel card section threw.
                GetSecundeRamase(CurrTime)
                '3. Revizii
                Dim Nodlitem As New TreeNode(VehicleName, 2, 2)
                ' Opened for this section only and closed in Finally, whatever the outcome. The
                ' vehicle reader still holds the first connection while these queries run.
                conNotificari = New SqlConnection(ConStrNotificari)
                ' Opening the section connection is inside the Try. A failure there goes to this
                ' section's Catch, and the Finally still runs Close on a connection that never
                ' opened.
                Try
                    ' Declared once for the whole service section. Every branch that reports days
                    ' left assigns it just before use.
                    Dim WarningLength As TimeSpan
                    ' Runs while conAutovehicule still has its reader open, which is why this
                    ' section needs a second connection.
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' The query has no ORDER BY, so the service nodes appear in whatever order the
                    ' server returns the rows. Services marked done are read too and are skipped
                    ' in code below.
                    cmdNotificari.CommandText = "SELECT RevizieID, RevizieKilometrajChk, ReviziePlanificataLa, NotificareInAvansKm, RevizieDataChk, ReviziePlanificataPe, NotificareInAvansZile, RevizieEfectuata FROM Operatiuni_Revizii WHERE MainID=@MainID"
                    ' Uses the MainID value from the outer reader, and AddWithValue takes the
                    ' parameter type from that value. CreateCommand returns a new command each
                    ' time, so no parameter carries over from the previous section.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Owned by this section's connection. Closing that connection in Finally ends
                    ' this reader even if the loop stops early.
                    Dim drRevizie As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per service record. The outcome of one record never changes how the
                    ' next is judged; all of them share only nodeAuto and the two counters.
                    While drRevizie.Read
                        ' The ID appears in all four key prefixes of this section, so different
                        ' services of one vehicle never collide in nodeAuto.
                        Dim RevizieID As Object = drRevizie.Item("RevizieID")
                        Dim RevizieKilometrajChk As Object = drRevizie.Item("RevizieKilometrajChk")
                        Dim RevizieKilometraj As Object = drRevizie.Item("ReviziePlanificataLa")
                        Dim RevizieNtfy_Km As Object = drRevizie.Item("NotificareInAvansKm")
                        Dim RevizieDataChk As Object = drRevizie.Item("RevizieDataChk")
                        Dim RevizieData As Object = drRevizie.Item("ReviziePlanificataPe")
                        Dim RevizieNtfy_Zile As Object = drRevizie.Item("NotificareInAvansZile")
                        ' Every column is kept as Object. A conversion happens only when a value
                        ' is used, so a NULL column that the chosen branch does not touch causes
                        ' no error.
                        Dim RevizieEfectuata As Object = drRevizie.Item("RevizieEfectuata")
                        ' Services marked as done are skipped. For the others, the km check runs
                        ' first when it is enabled, and it decides which of the date checks below
                        ' is reached.
                        If Not CBool(RevizieEfectuata) Then
                            ' RevizieKilometrajChk and the other Object flags are converted to
                            ' Boolean at run time. A NULL throws and ends this section for the
                            ' vehicle.
                            If RevizieKilometrajChk Then
                                ' Strictly greater, so an odometer reading exactly at the planned
                                ' km is not overdue. Once the km are exceeded, only the km alert
                                ' is added and the planned date of this record is not examined.
                                If KilometrajValid > CInt(RevizieKilometraj) Then
                                    ' RevizieKilometraj.ToString shows the planned km as stored.
                                    ' For a planned 60000 with a reading of 61000, the text names
                                    ' 60000 and the node is red.
                                    nodeAuto.Nodes.Add("revizie_depasita" & RevizieID.ToString, "Revizia planificată la " & RevizieKilometraj.ToString & " km a fost depăşită!", 0, 0)
                                    ' The lookup key matches the Add above character for
                                    ' character, which is what lets the colour land on the right
                                    ' node.
                                    nodeAuto.Nodes.Item("revizie_depasita" & RevizieID.ToString).ForeColor = Color.Red
                                    ' A km-overdue service adds exactly one to the overdue total,
                                    ' because its date branch is not reached.
                                    nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                Else
                                    ' With a km notice of 0, nothing more is checked for this
                                    ' record while the km are not exceeded, and that includes its
                                    ' planned date.
                                    If RevizieNtfy_Km.ToString <> "0" Then
                                        ' Open interval at both ends. For a service planned at
                                        ' 60000 km with 5000 km notice, readings from 55001 to
                                        ' 59999 are inside the window. Readings of 55000 and 60000
                                        ' both fall to the Else branch, where only the planned
                                        ' date is checked. The And evaluates both sides; neither
                                        ' side has side effects.
                                        If KilometrajValid > CInt(RevizieKilometraj) - CInt(RevizieNtfy_Km) And KilometrajValid < CInt(RevizieKilometraj) Then
                                            ' Inside the km window, with a planned date set, a
                                            ' single node is added. An overdue date comes first;
                                            ' otherwise, when the filter box is unchecked, a date
                                            ' warning comes next, and a km warning last.
                                            If RevizieDataChk Then
                                                ' The Object-to-Date conversion happens here. A NULL
                                                ' planned date throws and ends the section for this
                                                ' vehicle, although the km were inside their window.
                                                Dim ntfyDate As Date = RevizieData
                                                ' An overdue planned date is shown in red even
                                                ' though the km are still inside their window.
                                                If compareDates(ntfyDate, Today) = DateCompareType.Passed Then
                                                    ' RevizieData, the Object value, is formatted for
                                                    ' the text, while ntfyDate drives the test. Both
                                                    ' hold the same date.
                                                    nodeAuto.Nodes.Add("revizie_expirata_data" & RevizieID.ToString, "Data la care a fost planificată revizia (" & Format(RevizieData, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                                    nodeAuto.Nodes.Item("revizie_expirata_data" & RevizieID.ToString).ForeColor = Color.Red
                                                    ' This record is counted as overdue by date while
                                                    ' its km are still short of the plan.
                                                    nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                                Else
                                                    ' Inside the km window with the filter box checked,
                                                    ' a service whose date is not overdue adds nothing.
                                                    ' Its km warning is held back as well.
                                                    If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                                        ' With a day notice of 0, the km warning is used
                                                        ' instead of a date warning.
                                                        If RevizieNtfy_Zile.ToString <> "0" Then
                                                            ' Planned on 30.06 with 14 days' notice, the date
                                                            ' tested is 30.06 minus 15 days, which is 15.06.
                                                            If compareDates(ntfyDate.AddDays(-1 * CInt(RevizieNtfy_Zile) - 1), Today) = DateCompareType.Passed Then
                                                                ' WarningLength is reassigned before each use, so no
                                                                ' value carries over from one record to the next.
                                                                WarningLength = ntfyDate.Subtract(Today)
                                                                ' Days are counted from ntfyDate, so a service
                                                                ' planned on 30.06 and seen on 25.06 shows 5 days
                                                                ' left.
                                                                nodeAuto.Nodes.Add("revizie_notificare_data" & RevizieID.ToString, "Revizie planificată pe " & Format(RevizieData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength.Days.ToString & " zile până expiră!", 0, 0)
                                                                nodeAuto.Nodes.Item("revizie_notificare_data" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                                ' The date warning takes the place of the km warning
                                                                ' for this record, so it adds one to the notice
                                                                ' total, not two.
                                                                nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                            Else
                                                                ' The km left are the planned km minus the current
                                                                ' reading, so 60000 - 57500 gives 2500. This branch
                                                                ' is reached when a date is set but today is not yet
                                                                ' inside its notice window.
                                                                nodeAuto.Nodes.Add("revizie_notificare_km" & RevizieID.ToString, "Revizia planificată la " & RevizieKilometraj.ToString & " km se află în perioada de notificare! Autovehiculul mai are de rulat " & CStr(CInt(RevizieKilometraj) - KilometrajValid) & " km până la următoarea revizie planificată!", 0, 0)
                                                                ' The key prefix revizie_notificare_km is used by
                                                                ' three branches, but only one of them can run for a
                                                                ' record, so the key stays unique.
                                                                nodeAuto.Nodes.Item("revizie_notificare_km" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                                ' Counted once per record, in the same way as the
                                                                ' other two km-warning branches.
                                                                nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                            End If
                                                        Else
                                                            ' Here the day notice is 0 while the date is set but
                                                            ' not overdue. For a plan of 60000 km and a reading
                                                            ' of 58000, the message gives 2000 km left.
                                                            nodeAuto.Nodes.Add("revizie_notificare_km" & RevizieID.ToString, "Revizia planificată la " & RevizieKilometraj.ToString & " km se află în perioada de notificare! Autovehiculul mai are de rulat " & CStr(CInt(RevizieKilometraj) - KilometrajValid) & " km până la următoarea revizie planificată!", 0, 0)
                                                            ' Coloured dark orange like the other notice nodes,
                                                            ' so colour alone does not show whether a warning
                                                            ' comes from km or from days.
                                                            nodeAuto.Nodes.Item("revizie_notificare_km" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                            ' One warning, one increment: this branch adds a
                                                            ' single node.
                                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' There is no planned date, so the km warning is the
                                                ' only alert possible inside the km window.
                                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                                    ' No planned date is set. With a reading of 57500
                                                    ' against a plan of 60000, the node reports 2500 km
                                                    ' left.
                                                    nodeAuto.Nodes.Add("revizie_notificare_km" & RevizieID.ToString, "Revizia planificată la " & RevizieKilometraj.ToString & " km se află în perioada de notificare! Autovehiculul mai are de rulat " & CStr(CInt(RevizieKilometraj) - KilometrajValid) & " km până la următoarea revizie planificată!", 0, 0)
                                                    nodeAuto.Nodes.Item("revizie_notificare_km" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                    ' Incremented only when the filter box is unchecked,
                                                    ' the same condition under which the node is added.
                                                    nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                End If
                                            End If
                                        Else
                                            ' Outside the km window, whether below it or exactly
                                            ' at the planned km, only the date decides; no km
                                            ' warning is added here.
                                            If RevizieDataChk Then
                                                ' Conversion of the planned date happens only in
                                                ' this branch, so a NULL date throws only when the
                                                ' date check is enabled.
                                                Dim ntfyDate As Date = RevizieData
                                                ' An overdue date is reported in red even when the
                                                ' km are still below the window, for example a
                                                ' reading of 40000 against a plan of 60000.
                                                If compareDates(ntfyDate, Today) = DateCompareType.Passed Then
                                                    nodeAuto.Nodes.Add("revizie_expirata_data" & RevizieID.ToString, "Data la care a fost planificată revizia (" & Format(RevizieData, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                                    nodeAuto.Nodes.Item("revizie_expirata_data" & RevizieID.ToString).ForeColor = Color.Red
                                                    ' The record counts as overdue through its date
                                                    ' alone.
                                                    nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                                Else
                                                    ' Below the km window, the filter box decides only
                                                    ' whether a date warning may appear. An overdue date
                                                    ' above is unaffected by it.
                                                    If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                                        If RevizieNtfy_Zile.ToString <> "0" Then
                                                            ' The day notice goes through CInt on the Object
                                                            ' value. A NULL notice becomes empty text, passes
                                                            ' the "0" test and throws here.
                                                            If compareDates(ntfyDate.AddDays(-1 * CInt(RevizieNtfy_Zile) - 1), Today) = DateCompareType.Passed Then
                                                                ' Reassigned here, so the days shown belong to this
                                                                ' record's date.
                                                                WarningLength = ntfyDate.Subtract(Today)
                                                                ' Only the date warning can appear in this branch.
                                                                ' The km are outside their window, so no km text is
                                                                ' built.
                                                                nodeAuto.Nodes.Add("revizie_notificare_data" & RevizieID.ToString, "Revizie planificată pe " & Format(RevizieData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength.Days.ToString & " zile până expiră!", 0, 0)
                                                                nodeAuto.Nodes.Item("revizie_notificare_data" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                                ' A date warning below the km window adds one
                                                                ' notice, like any other date warning.
                                                                nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Services planned by date only use the same overdue test and N +
                                ' 1 day window as the other sections.
                                If RevizieDataChk Then
                                    ' Services with the km check off are judged by date only. The
                                    ' odometer reading plays no part for them.
                                    Dim ntfyDate As Date = RevizieData
                                    ' An overdue planned date gives a red node. The same key
                                    ' prefix as in the km branches is used, since a record takes
                                    ' only one path.
                                    If compareDates(ntfyDate, Today) = DateCompareType.Passed Then
                                        nodeAuto.Nodes.Add("revizie_expirata_data" & RevizieID.ToString, "Data la care a fost planificată revizia (" & Format(RevizieData, "dd.MM.yyyy") & ") a fost depăşită!", 0, 0)
                                        ' Colouring uses the same key as the Add above.
                                        nodeAuto.Nodes.Item("revizie_expirata_data" & RevizieID.ToString).ForeColor = Color.Red
                                        ' Counted as overdue regardless of the filter box, because
                                        ' the box is tested only in the not-overdue branch.
                                        nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                    Else
                                        ' With the box checked, a date-only service that is not
                                        ' yet overdue adds nothing.
                                        If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                            If RevizieNtfy_Zile.ToString <> "0" Then
                                                ' For a notice of 7 days on a date of 10.04, the
                                                ' date tested is 02.04.
                                                If compareDates(ntfyDate.AddDays(-1 * CInt(RevizieNtfy_Zile) - 1), Today) = DateCompareType.Passed Then
                                                    ' On 06.04 the date 10.04 gives 4 days left.
                                                    WarningLength = ntfyDate.Subtract(Today)
                                                    ' Same text as the other date warnings of this
                                                    ' section, so a reader of the tree cannot tell from
                                                    ' the message whether the km check was on.
                                                    nodeAuto.Nodes.Add("revizie_notificare_data" & RevizieID.ToString, "Revizie planificată pe " & Format(RevizieData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength.Days.ToString & " zile până expiră!", 0, 0)
                                                    nodeAuto.Nodes.Item("revizie_notificare_data" & RevizieID.ToString).ForeColor = Color.DarkOrange
                                                    ' One increment for the single node added.
                                                    nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' If the loop throws, this line is skipped; closing the connection in Finally
                    ' also ends the reader.
                    drRevizie.Close()
                Catch exRevizii As Exception
                    If bParamStart Then
                        LogIt("Eroare 'Revizii': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRevizii.Source & vbCrLf & "Mesaj: " & exRevizii.Message)
                    Else
                        MsgBox("Eroare 'Revizii': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRevizii.Source & vbCrLf & "Mesaj: " & exRevizii.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Runs on success and on error, so the section leaves no open connection of
                    ' its own behind.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                GetSecundeRamase(CurrTime)
                ' Tyres: only rows with AlertareDataInlocuireAnvelopa set are checked. There is no
                ' done flag, so every flagged row is tested against its replacement date on every
                ' run.
                conNotificari = New SqlConnection(ConStrNotificari)
                ' A fresh connection for the tyre section. The service connection was closed and
                ' disposed in the Finally above.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Reads every tyre row of the vehicle. Serie only goes into the message text.
                    cmdNotificari.CommandText = "SELECT EchipareID, Serie, AlertareDataInlocuireAnvelopa, DataInlocuireAnvelopa, NotificareInlocuireAnvelopa FROM Operatiuni_AnvelopeEchipare WHERE MainID=@MainID"
                    ' AddWithValue takes its type from the MainID value of the current vehicle
                    ' row.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' The tyre rows are read forward only, within this section.
                    Dim drEchipare As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per tyre row. The ID in the key keeps rows of the same vehicle
                    ' apart.
                    While drEchipare.Read
                        Dim anvID As Object = drEchipare.Item("EchipareID")
                        Dim anvSerie As Object = drEchipare.Item("Serie")
                        Dim inlocAnvelopaChk As Object = drEchipare.Item("AlertareDataInlocuireAnvelopa")
                        Dim DataInlocuireAnvelopa As Object = drEchipare.Item("DataInlocuireAnvelopa")
                        ' The notice is read for every row, but it is converted only when the
                        ' replacement date is not yet overdue.
                        Dim NotificareInlocuireAnvelopa As Object = drEchipare.Item("NotificareInlocuireAnvelopa")
                        ' A NULL in the flag or in DataInlocuireAnvelopa fails the run-time
                        ' conversion and ends this section for the vehicle.
                        If inlocAnvelopaChk Then
                            ' dw is shared by all sections. Each one assigns it before use, so no
                            ' section reads a date left behind by another.
                            dw = DataInlocuireAnvelopa
                            ' In this section dw is assigned only inside the flag test, so an
                            ' unflagged row with no replacement date is passed over without error.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 43 appears only in this section, and the serial
                                ' number is quoted in the text.
                                nodeAuto.Nodes.Add("alertare_inlocuire_anvelopa_depasit" & anvID.ToString, "Data înlocuirii anvelopei (" & Format(DataInlocuireAnvelopa, "dd.MM.yyyy") & ") cu seria '" & anvSerie.ToString & "' a fost depășită!", 43, 43)
                                ' Red marks a replacement date already reached, as for the other
                                ' overdue items.
                                nodeAuto.Nodes.Item("alertare_inlocuire_anvelopa_depasit" & anvID.ToString).ForeColor = Color.Red
                                ' One overdue tyre row adds one to the total.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    ' Notice columns are compared as text with "0". A NULL becomes
                                    ' empty text, which is not "0", so it reaches CInt, which
                                    ' throws and ends this section for the vehicle.
                                    If NotificareInlocuireAnvelopa.ToString <> "0" Then
                                        ' A replacement date of 15.10 with 20 days' notice tests
                                        ' 24.09.
                                        If compareDates(dw.AddDays(-1 * CInt(NotificareInlocuireAnvelopa.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A replacement date of 15.10 seen on 01.10 gives 14
                                            ' days left.
                                            Dim WarningLength1 As TimeSpan = dw.Subtract(Today)
                                            ' The wording here says how many days remain without
                                            ' saying that anything expires.
                                            nodeAuto.Nodes.Add("alertare_inlocuire_anvelopa_notificare" & anvID.ToString, "Data înlocuirii anvelopei (" & Format(DataInlocuireAnvelopa, "dd.MM.yyyy") & ") cu seria '" & anvSerie.ToString & "' se află în perioada de notificare! Au mai rămas " & WarningLength1.Days.ToString & " zile!", 43, 43)
                                            nodeAuto.Nodes.Item("alertare_inlocuire_anvelopa_notificare" & anvID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per tyre row in its notice window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Closes the reader before Finally closes the connection. If the loop throws,
                    ' this line is skipped.
                    drEchipare.Close()
                Catch exAlertareEchipare As Exception
                    If bParamStart Then
                        ' The tyre caption is written in capitals, which sets it apart from most
                        ' other captions in the log.
                        LogIt("Eroare 'ALERTARE ÎNLOCUIRE ANVELOPE': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAlertareEchipare.Source & vbCrLf & "Mesaj: " & exAlertareEchipare.Message)
                    Else
                        ' The box shows the same text as the log line, with the icon and title
                        ' shared by the whole method.
                        MsgBox("Eroare 'ALERTARE ÎNLOCUIRE ANVELOPE': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAlertareEchipare.Source & vbCrLf & "Mesaj: " & exAlertareEchipare.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Close runs before Dispose, so the section ends with its connection released
                    ' whether the loop succeeded or threw.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try

                ' Progress call after the tyre section, whatever its outcome.
                GetSecundeRamase(CurrTime)
                'Impozit:
                Dim ImpozitLitem As New TreeNode(VehicleName, 2, 2)
                ' Taxes: only unpaid rows, where Platit is false, produce alerts, and their keys
                ' are built from ImpozitID.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The tax section has its own Try, so a failure here leaves the tyre nodes already
                ' added in place.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Catre names the recipient of the payment and only appears in the messages.
                    ' Platit decides whether a row is considered.
                    cmdNotificari.CommandText = "SELECT ImpozitID, Catre, PlataPlanificataPe, NotificareInAvans, Platit FROM Impozite WHERE MainID=@MainID"
                    ' Same MainID value as in every other section of this vehicle.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the tax rows of this vehicle only.
                    Dim drImpozit As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per tax record. Its ImpozitID keeps its keys unique.
                    While drImpozit.Read
                        Dim ImpID As Object = drImpozit.Item("ImpozitID")
                        Dim Catre As Object = drImpozit.Item("Catre")
                        Dim ImpozitData As Object = drImpozit.Item("PlataPlanificataPe")
                        Dim NotificareInAvansImpozit As Object = drImpozit.Item("NotificareInAvans")
                        ' Kept as Object until the CBool test below, which is where a non-Boolean
                        ' value fails.
                        Dim pltImpozit As Object = drImpozit.Item("Platit")
                        ' dw is assigned before the paid test, so a NULL date throws even on a
                        ' paid row and ends this section for the vehicle.
                        dw = ImpozitData
                        ' A NULL in Platit throws at CBool.
                        If Not CBool(pltImpozit) Then
                            ' An unpaid tax whose date is passed gives a red node. Paid rows never
                            ' reach this test.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 7 is shared with the insurance, vignette,
                                ' classification and conformity-copy sections.
                                nodeAuto.Nodes.Add("impozit_depasita" & ImpID.ToString, "Data plății impozitului (" & Format(ImpozitData, "dd.MM.yyyy") & ") către '" & Catre.ToString & "' a fost depășită!", 7, 7)
                                nodeAuto.Nodes.Item("impozit_depasita" & ImpID.ToString).ForeColor = Color.Red
                                ' One overdue unpaid tax adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box affects only unpaid taxes that are not yet overdue.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If NotificareInAvansImpozit.ToString <> "0" Then
                                        ' A payment due 25.05 with 10 days' notice tests 14.05.
                                        If compareDates(dw.AddDays(-1 * CInt(NotificareInAvansImpozit.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A payment due 25.05 seen on 20.05 gives 5 days.
                                            Dim WarningLength3 As TimeSpan = dw.Subtract(Today)
                                            ' This message ends with "până la termen" rather than
                                            ' the expiry wording used by the insurance sections.
                                            nodeAuto.Nodes.Add("impozit_notificare" & ImpID.ToString, "Data plății impozitului (" & Format(ImpozitData, "dd.MM.yyyy") & ") către '" & Catre.ToString & "' se află în perioada de notificare! Mai sunt " & WarningLength3.Days.ToString & " zile până la termen!", 7, 7)
                                            nodeAuto.Nodes.Item("impozit_notificare" & ImpID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per unpaid tax in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Closing the reader here leaves only the connection for Finally.
                    drImpozit.Close()
                Catch exImpozit As Exception
                    If bParamStart Then
                        ' The Source line has no "Sursă:" label in this section, unlike the first
                        ' two sections.
                        LogIt("Eroare 'IMPOZIT': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exImpozit.Source & vbCrLf & "Mesaj: " & exImpozit.Message)
                    Else
                        MsgBox("Eroare 'IMPOZIT': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exImpozit.Source & vbCrLf & "Mesaj: " & exImpozit.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Releases the tax connection before the next section creates its own.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the tax section.
                GetSecundeRamase(CurrTime)
                'DDP:
                Dim DdpLitem As New TreeNode(VehicleName, 2, 2)
                ' Payment devices have no inactive or done flag, so every row is checked against
                ' DataControl on every run.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' Payment devices are checked with no flag, so every row's DataControl must be a
                ' valid date or the section stops for this vehicle.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Tip and Serie are read only for the message. DataControl is the deadline.
                    cmdNotificari.CommandText = "SELECT DDP_ID, Furnizor, DataControl, NotificareInAvans, Tip, Serie FROM DDP WHERE MainID=@MainID"
                    ' The parameter is added to the new command from this section's connection.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the payment devices of this vehicle.
                    Dim drDDP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per device. DDP_ID forms its keys.
                    While drDDP.Read
                        Dim DDPID As Object = drDDP.Item("DDP_ID")
                        Dim FurnizorDDP As Object = drDDP.Item("Furnizor")
                        Dim DataControlDDP As Object = drDDP.Item("DataControl")
                        Dim ntfwDDP As Object = drDDP.Item("NotificareInAvans")
                        Dim TipDDP As Object = drDDP.Item("Tip")
                        ' All six columns are read before any test, but only DataControl and the
                        ' notice are converted during the checks.
                        Dim serieDDP As Object = drDDP.Item("Serie")
                        'Alertă DataControlDDP - DDPID; 
                        dw = DataControlDDP
                        ' With no flag to skip the row, every device with a passed control date is
                        ' reported in red.
                        If compareDates(dw, Today) = DateCompareType.Passed Then
                            ' Image index 33 is used only here. The message names provider, type
                            ' and serial.
                            nodeAuto.Nodes.Add("controlDDP_depasit" & DDPID.ToString, "Dispozitivul de plată furnizat de '" & FurnizorDDP.ToString & "', tip '" & TipDDP.ToString & "', seria '" & serieDDP.ToString & "' a depășit data de control (" & Format(DataControlDDP, "dd.MM.yyyy") & ")!", 33, 33)
                            nodeAuto.Nodes.Item("controlDDP_depasit" & DDPID.ToString).ForeColor = Color.Red
                            ' One overdue device adds one.
                            nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                        Else
                            ' The box holds back only devices whose control date is still ahead.
                            If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                If ntfwDDP.ToString <> "0" Then
                                    ' A control date of 12.08 with 5 days' notice tests 06.08.
                                    If compareDates(dw.AddDays(-1 * CInt(ntfwDDP.ToString) - 1), Today) = DateCompareType.Passed Then
                                        ' A control date of 12.08 seen on 09.08 gives 3 days.
                                        Dim WarningLength4 As TimeSpan = dw.Subtract(Today)
                                        ' The message carries the control date in dd.MM.yyyy form
                                        ' and the whole days left.
                                        nodeAuto.Nodes.Add("controlDDP_notificare" & DDPID.ToString, "Dispozitivul de plată furnizat de '" & FurnizorDDP.ToString & "', tip '" & TipDDP.ToString & "', seria '" & serieDDP.ToString & "',  trebuie controlat pe data de " & Format(DataControlDDP, "dd.MM.yyyy") & "! Mai sunt " & WarningLength4.Days.ToString & " zile până expiră!", 33, 33)
                                        nodeAuto.Nodes.Item("controlDDP_notificare" & DDPID.ToString).ForeColor = Color.DarkOrange
                                        ' Counted once per device in its window.
                                        nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the connection, on the success path only.
                    drDDP.Close()
                Catch exCtrlDDP As Exception
                    If bParamStart Then
                        ' Errors from any device row go to this one handler. Devices after the
                        ' failing row are not checked for this vehicle.
                        LogIt("Eroare 'DDP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCtrlDDP.Source & vbCrLf & "Mesaj: " & exCtrlDDP.Message)
                    Else
                        MsgBox("Eroare 'DDP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCtrlDDP.Source & vbCrLf & "Mesaj: " & exCtrlDDP.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' The device connection is released here whether or not the loop threw.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the payment device section.
                GetSecundeRamase(CurrTime)
                'MDP:
                Dim ItemMDP As New TreeNode(VehicleName, 2, 2)
                ' Payment cards: rows with CardInactiv set are skipped. ValabilDin appears only in
                ' the message text.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The payment card section starts with its own connection, as the others do.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' The query reads inactive cards too. They are filtered by CardInactiv in code
                    ' below.
                    cmdNotificari.CommandText = "SELECT MDP_ID, Furnizor, ValabilDin, DataExpirarii, NotificareInAvans, TipCard, NumarCard, CardInactiv FROM MDP WHERE MainID=@MainID"
                    ' MainID of the current vehicle row, passed as the section's only parameter.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the payment cards of this vehicle.
                    Dim drMDP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per card. MDP_ID builds its keys.
                    While drMDP.Read
                        Dim MDPID As Object = drMDP.Item("MDP_ID")
                        Dim MDP_Furnizor As Object = drMDP.Item("Furnizor")
                        Dim MDP_ValabilDin As Object = drMDP.Item("ValabilDin")
                        Dim MDP_DataExpirare As Object = drMDP.Item("DataExpirarii")
                        Dim MDP_Notificare As Object = drMDP.Item("NotificareInAvans")
                        Dim MDP_Tip As Object = drMDP.Item("TipCard")
                        Dim MDP_Numar As Object = drMDP.Item("NumarCard")
                        ' CardInactiv goes through CBool below, so it must hold a value that
                        ' converts to Boolean.
                        Dim MDP_Inactiv As Object = drMDP.Item("CardInactiv")

                        ' Assigned before the inactive test, so a NULL expiry throws even for an
                        ' inactive card.
                        dw = MDP_DataExpirare
                        ' This test comes before the overdue check, so an inactive card never
                        ' appears, even after it has expired.
                        If Not CBool(MDP_Inactiv) Then
                            ' An active card whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' ValabilDin is formatted into the text, so a NULL there makes
                                ' Format return text instead of failing.
                                nodeAuto.Nodes.Add("MDP_depasit" & MDPID.ToString, "Mijlocul de plată de tip '" & MDP_Tip.ToString & "', cu numărul " & MDP_Numar.ToString & ", furnizat de '" & MDP_Furnizor.ToString & "' valabil din " & Format(MDP_ValabilDin, "dd.MM.yyyy") & ", a expirat pe data de " & Format(MDP_DataExpirare, "dd.MM.yyyy") & "!", 34, 34)
                                nodeAuto.Nodes.Item("MDP_depasit" & MDPID.ToString).ForeColor = Color.Red
                                ' One overdue active card adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' For active cards not yet expired, the box decides whether a
                                ' warning may appear.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If MDP_Notificare.ToString <> "0" Then
                                        ' An expiry on 30.09 with 30 days' notice tests 30.09
                                        ' minus 31 days, which is 30.08.
                                        If compareDates(dw.AddDays(-1 * CInt(MDP_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 30.09 seen on 10.09 gives 20 days.
                                            Dim WarningLength5 As TimeSpan = dw.Subtract(Today)
                                            ' Image index 34 is used only for payment cards.
                                            nodeAuto.Nodes.Add("MDP_notificare" & MDPID.ToString, "Mijlocul de plată de tip '" & MDP_Tip.ToString & "', cu numărul " & MDP_Numar.ToString & ", furnizat de '" & MDP_Furnizor.ToString & "' valabil din " & Format(MDP_ValabilDin, "dd.MM.yyyy") & ", va expira pe data de " & Format(MDP_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength5.Days.ToString & " zile până expiră!", 34, 34)
                                            nodeAuto.Nodes.Item("MDP_notificare" & MDPID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per active card in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed only on the success path, as in the other sections.
                    drMDP.Close()
                Catch exMDP As Exception
                    If bParamStart Then
                        ' The card caption uses the table name as its label.
                        LogIt("Eroare 'MDP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exMDP.Source & vbCrLf & "Mesaj: " & exMDP.Message)
                    Else
                        MsgBox("Eroare 'MDP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exMDP.Source & vbCrLf & "Mesaj: " & exMDP.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection closed and disposed before the CASCO section opens a new one.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the payment card section.
                GetSecundeRamase(CurrTime)
                'CASCO:
                Dim ItemCASCO As New TreeNode(VehicleName, 2, 2)
                ' Insurance policies here and in the next sections follow one pattern: the expiry
                ' column drives the tests, and a true status or inactive flag skips the row. For
                ' CASCO that flag is AsigurareInactiva.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The CASCO policies get their own handler, so a bad policy does not affect the
                ' payment-period rows checked next.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' ValabilDin is shown in the text as the date the policy was taken out, and
                    ' AsigurareInactiva is the skip flag.
                    cmdNotificari.CommandText = "SELECT CASCO_ID, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, AsigurareInactiva FROM Asigurari_CASCO WHERE MainID=@MainID"
                    ' Parameter bound to the MainID of the current vehicle.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the CASCO policies of this vehicle.
                    Dim drCASCO As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per policy. CASCO_ID keeps the keys unique.
                    While drCASCO.Read
                        Dim CASCO_ID As Object = drCASCO.Item("CASCO_ID")
                        Dim CASCO_Asigurator As Object = drCASCO.Item("Asigurator")
                        Dim CASCO_ValabilDin As Object = drCASCO.Item("ValabilDin")
                        Dim CASCO_DataExpirare As Object = drCASCO.Item("DataExpirarii")
                        Dim CASCO_Notificare As Object = drCASCO.Item("NotificareInAvans")
                        Dim CASCO_NrPolita As Object = drCASCO.Item("NrPolita")
                        ' Read as Object and tested with CBool below.
                        Dim CASCO_Inactiv As Object = drCASCO.Item("AsigurareInactiva")

                        ' Assigned before the inactive test, so a NULL expiry throws even on an
                        ' inactive policy.
                        dw = CASCO_DataExpirare
                        ' An inactive policy is skipped before any date test, so it is never
                        ' listed, even when expired.
                        If Not CBool(CASCO_Inactiv) Then
                            ' An active policy with a passed expiry gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The policy number and insurer go into the text. Image index 7 is
                                ' shared with the other insurance sections.
                                nodeAuto.Nodes.Add("politaCASCO_depasita" & CASCO_ID.ToString, "Polița de asigurări 'CASCO' - numărul " & CASCO_NrPolita.ToString & ", încheiată cu '" & CASCO_Asigurator.ToString & "' la data de " & Format(CASCO_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(CASCO_DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaCASCO_depasita" & CASCO_ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back only policies not yet expired.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If CASCO_Notificare.ToString <> "0" Then
                                        ' An expiry on 01.07 with 15 days' notice tests 15.06.
                                        If compareDates(dw.AddDays(-1 * CInt(CASCO_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 01.07 seen on 20.06 gives 11 days.
                                            Dim WarningLength6 As TimeSpan = dw.Subtract(Today)
                                            ' Same wording as the expired text, with the days left
                                            ' appended.
                                            nodeAuto.Nodes.Add("politaCASCO_notificare" & CASCO_ID.ToString, "Polița de asigurări 'CASCO' - numărul " & CASCO_NrPolita.ToString & ", încheiată cu '" & CASCO_Asigurator.ToString & "' la data de " & Format(CASCO_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(CASCO_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength6.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaCASCO_notificare" & CASCO_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per active policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Closes the CASCO reader before the Finally.
                    drCASCO.Close()
                Catch exCASCO As Exception
                    If bParamStart Then
                        ' The CASCO caption appears in the log entry together with the vehicle
                        ' name.
                        LogIt("Eroare 'CASCO': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCASCO.Source & vbCrLf & "Mesaj: " & exCASCO.Message)
                    Else
                        MsgBox("Eroare 'CASCO': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCASCO.Source & vbCrLf & "Mesaj: " & exCASCO.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' CASCO connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the CASCO policy section.
                GetSecundeRamase(CurrTime)
                'CASCO Plati:
                Dim ItemCASCOplati As New TreeNode(VehicleName, 2, 2)
                ' Payment periods of a CASCO policy: ValabilPanaLa is the deadline, and a row with
                ' AlertaInactiva set is skipped.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' CASCO payment periods are kept in their own table and checked under their own
                ' handler.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' ValabilDeLa goes into the text, ValabilPanaLa is the deadline and
                    ' AlertaInactiva is the skip flag.
                    cmdNotificari.CommandText = "SELECT PlataCASCO_ID, Asigurator, ValabilDeLa, ValabilPanaLa, NotificareInAvans, NumarPolita, AlertaInactiva FROM Asigurari_CASCOValabilitatePlati WHERE MainID=@MainID"
                    ' Parameter from the current vehicle row.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the payment periods of this vehicle.
                    Dim drCASCOplati As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per payment period. PlataCASCO_ID forms its keys.
                    While drCASCOplati.Read
                        Dim PayCASCO_Id As Object = drCASCOplati.Item("PlataCASCO_ID")
                        Dim PayCASCO_Asigurator As Object = drCASCOplati.Item("Asigurator")
                        Dim PayCASCO_ValDin As Object = drCASCOplati.Item("ValabilDeLa")
                        Dim PayCASCO_ValPana As Object = drCASCOplati.Item("ValabilPanaLa")
                        Dim PayCASCO_ntfy As Object = drCASCOplati.Item("NotificareInAvans")
                        Dim PayCASCO_NrPolita As Object = drCASCOplati.Item("NumarPolita")
                        Dim PayCASCO_Inactiv As Object = drCASCOplati.Item("AlertaInactiva")

                        ' Assigned before the flag test, so a NULL end date throws even for an
                        ' inactive period.
                        dw = PayCASCO_ValPana
                        ' An inactive payment period is skipped completely, overdue or not.
                        If Not CBool(PayCASCO_Inactiv) Then
                            ' An active period whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The key prefix plata_politaCASCO_ differs from the policy prefix
                                ' politaCASCO_, so a payment row and a policy row with the same
                                ' numeric ID do not collide.
                                nodeAuto.Nodes.Add("plata_politaCASCO_depasita" & PayCASCO_Id.ToString, "Plata aferentă poliței de asigurări 'CASCO' - numărul " & PayCASCO_NrPolita.ToString & ", încheiată cu '" & PayCASCO_Asigurator.ToString & "' valabila de la data de " & Format(PayCASCO_ValDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(PayCASCO_ValPana, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("plata_politaCASCO_depasita" & PayCASCO_Id.ToString).ForeColor = Color.Red
                                ' One overdue payment period adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The filter box applies only to periods still running.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If PayCASCO_ntfy.ToString <> "0" Then
                                        ' A period ending 31.03 with 10 days' notice tests 20.03.
                                        If compareDates(dw.AddDays(-1 * CInt(PayCASCO_ntfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A period ending 31.03 seen on 25.03 gives 6 days.
                                            Dim WarningLength7 As TimeSpan = dw.Subtract(Today)
                                            ' The text names the policy number and insurer stored
                                            ' on the payment row itself.
                                            nodeAuto.Nodes.Add("plata_politaCASCO_notificare" & PayCASCO_Id.ToString, "Plata aferentă poliței de asigurări 'CASCO' - numărul " & PayCASCO_NrPolita.ToString & ", încheiată cu '" & PayCASCO_Asigurator.ToString & "' valabila de la data de " & Format(PayCASCO_ValDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(PayCASCO_ValPana, "dd.MM.yyyy") & "! Mai sunt " & WarningLength7.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("plata_politaCASCO_notificare" & PayCASCO_Id.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per period in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drCASCOplati.Close()
                Catch exCASCOplati As Exception
                    If bParamStart Then
                        ' The caption names CASCO payments, so these errors can be told apart from
                        ' policy errors.
                        LogIt("Eroare 'plăți CASCO': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCASCOplati.Source & vbCrLf & "Mesaj: " & exCASCOplati.Message)
                    Else
                        MsgBox("Eroare 'plăți CASCO': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCASCOplati.Source & vbCrLf & "Mesaj: " & exCASCOplati.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Payment-period connection released.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the CASCO payment section.
                GetSecundeRamase(CurrTime)
                'RCA:
                Dim ItemRCA As New TreeNode(VehicleName, 2, 2)
                ' RCA rows are skipped when Status is true. Status goes through CBool, so it must
                ' hold a value CBool can convert.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The RCA section opens its own connection like the others.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' RCA policies use a Status column as their skip flag rather than a column
                    ' named inactive.
                    cmdNotificari.CommandText = "SELECT RCA_ID, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Asigurari_RCA WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the RCA policies of this vehicle.
                    Dim drRCA As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per policy. RCA_ID keys its nodes.
                    While drRCA.Read
                        Dim RCA_ID As Object = drRCA.Item("RCA_ID")
                        Dim RCA_Asigurator As Object = drRCA.Item("Asigurator")
                        Dim RCA_ValabilDin As Object = drRCA.Item("ValabilDin")
                        Dim RCA_DataExpirare As Object = drRCA.Item("DataExpirarii")
                        Dim RCA_Notificare As Object = drRCA.Item("NotificareInAvans")
                        Dim RCA_NrPolita As Object = drRCA.Item("NrPolita")
                        ' Held as Object until the CBool test.
                        Dim RCA_Status As Object = drRCA.Item("Status")

                        ' Assigned before Status is tested, so the expiry must convert even for a
                        ' policy that will be skipped.
                        dw = RCA_DataExpirare
                        ' A true Status skips the policy before any date test.
                        If Not CBool(RCA_Status) Then
                            ' A policy still in scope whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The key prefix politaRCA_ keeps these apart from CASCO and CMR
                                ' nodes with the same ID.
                                nodeAuto.Nodes.Add("politaRCA_depasita" & RCA_ID.ToString, "Polița de asigurări 'RCA' - numărul " & RCA_NrPolita.ToString & ", încheiată cu '" & RCA_Asigurator.ToString & "' la data de " & Format(RCA_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(RCA_DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaRCA_depasita" & RCA_ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box matters only for policies not yet expired.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If RCA_Notificare.ToString <> "0" Then
                                        ' An expiry on 10.01 with 20 days' notice tests 20.12 of
                                        ' the previous year.
                                        If compareDates(dw.AddDays(-1 * CInt(RCA_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 10.01 seen on 02.01 gives 8 days.
                                            Dim WarningLength8 As TimeSpan = dw.Subtract(Today)
                                            ' Same wording as the CASCO warning, with RCA in
                                            ' quotes.
                                            nodeAuto.Nodes.Add("politaRCA_notificare" & RCA_ID.ToString, "Polița de asigurări 'RCA' - numărul " & RCA_NrPolita.ToString & ", încheiată cu '" & RCA_Asigurator.ToString & "' la data de " & Format(RCA_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(RCA_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength8.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaRCA_notificare" & RCA_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the connection.
                    drRCA.Close()
                Catch exRCA As Exception
                    If bParamStart Then
                        ' The RCA caption goes into the log entry.
                        LogIt("Eroare 'RCA': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRCA.Source & vbCrLf & "Mesaj: " & exRCA.Message)
                    Else
                        MsgBox("Eroare 'RCA': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRCA.Source & vbCrLf & "Mesaj: " & exRCA.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' RCA connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the RCA section.
                GetSecundeRamase(CurrTime)
                'CMR:
                Dim ItemCMR As New TreeNode(VehicleName, 2, 2)
                ' CMR follows the RCA rule: a true Status skips the row, and DataExpirarii is the
                ' deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The CMR section starts with its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Status is the skip flag here too, and NrPolita goes into the text.
                    cmdNotificari.CommandText = "SELECT CMR_ID, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Asigurari_CMR WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the CMR policies of this vehicle.
                    Dim drCMR As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per CMR policy.
                    While drCMR.Read
                        Dim CMR_ID As Object = drCMR.Item("CMR_ID")
                        Dim CMR_Asigurator As Object = drCMR.Item("Asigurator")
                        Dim CMR_ValabilDin As Object = drCMR.Item("ValabilDin")
                        Dim CMR_DataExpirare As Object = drCMR.Item("DataExpirarii")
                        Dim CMR_Notificare As Object = drCMR.Item("NotificareInAvans")
                        Dim CMR_NrPolita As Object = drCMR.Item("NrPolita")
                        ' Held as Object until CBool converts it below.
                        Dim CMR_Status As Object = drCMR.Item("Status")

                        ' The expiry must convert before the Status test runs.
                        dw = CMR_DataExpirare
                        ' A true Status skips the row.
                        If Not CBool(CMR_Status) Then
                            ' A CMR policy whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix politaCMR_ separates these keys from the other
                                ' insurance sections.
                                nodeAuto.Nodes.Add("politaCMR_depasita" & CMR_ID.ToString, "Polița de asigurări 'CMR' - numărul " & CMR_NrPolita.ToString & ", încheiată cu '" & CMR_Asigurator.ToString & "' la data de " & Format(CMR_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(CMR_DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaCMR_depasita" & CMR_ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' Warnings for CMR policies depend on the box.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If CMR_Notificare.ToString <> "0" Then
                                        ' An expiry on 28.02 with 7 days' notice tests 20.02.
                                        If compareDates(dw.AddDays(-1 * CInt(CMR_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 28.02 seen on 24.02 gives 4 days.
                                            Dim WarningLength9 As TimeSpan = dw.Subtract(Today)
                                            ' The text repeats the insurer and start date, so
                                            ' several CMR policies of one vehicle can be told
                                            ' apart.
                                            nodeAuto.Nodes.Add("politaCMR_notificare" & CMR_ID.ToString, "Polița de asigurări 'CMR' - numărul " & CMR_NrPolita.ToString & ", încheiată cu '" & CMR_Asigurator.ToString & "' la data de " & Format(CMR_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(CMR_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength9.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaCMR_notificare" & CMR_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drCMR.Close()
                Catch exCMR As Exception
                    If bParamStart Then
                        ' The CMR caption goes into the log entry.
                        LogIt("Eroare 'CMR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCMR.Source & vbCrLf & "Mesaj: " & exCMR.Message)
                    Else
                        MsgBox("Eroare 'CMR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCMR.Source & vbCrLf & "Mesaj: " & exCMR.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' CMR connection released.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the CMR section.
                GetSecundeRamase(CurrTime)
                'CMR Plati:
                Dim ItemCMRplati As New TreeNode(VehicleName, 2, 2)
                ' CMR payment periods follow the CASCO payment rule: ValabilPanaLa is the
                ' deadline, and a row with AlertaInactiva set is skipped.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' CMR payment periods get their own connection and handler.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' The column set mirrors the CASCO payment table, so the same rule applies.
                    cmdNotificari.CommandText = "SELECT PlataCMR_ID, Asigurator, ValabilDeLa, ValabilPanaLa, NotificareInAvans, NumarPolita, AlertaInactiva FROM Asigurari_CMRValabilitatePlati WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the CMR payment periods of this vehicle.
                    Dim drCMRplati As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per payment period. PlataCMR_ID keys its nodes.
                    While drCMRplati.Read
                        Dim PayCMR_Id As Object = drCMRplati.Item("PlataCMR_ID")
                        Dim PayCMR_Asigurator As Object = drCMRplati.Item("Asigurator")
                        Dim PayCMR_ValDin As Object = drCMRplati.Item("ValabilDeLa")
                        Dim PayCMR_ValPana As Object = drCMRplati.Item("ValabilPanaLa")
                        Dim PayCMR_ntfy As Object = drCMRplati.Item("NotificareInAvans")
                        Dim PayCMR_NrPolita As Object = drCMRplati.Item("NumarPolita")
                        Dim PayCMR_Inactiv As Object = drCMRplati.Item("AlertaInactiva")

                        ' Assigned before the flag test, so the end date must convert for every
                        ' row.
                        dw = PayCMR_ValPana
                        ' An inactive period is skipped completely.
                        If Not CBool(PayCMR_Inactiv) Then
                            ' An active period whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix plata_politaCMR_ keeps payment keys apart from CMR
                                ' policy keys.
                                nodeAuto.Nodes.Add("plata_politaCMR_depasita" & PayCMR_Id.ToString, "Plata aferentă poliței de asigurări 'CMR' - numărul " & PayCMR_NrPolita.ToString & ", încheiată cu '" & PayCMR_Asigurator.ToString & "' valabila de la data de " & Format(PayCMR_ValDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(PayCMR_ValPana, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("plata_politaCMR_depasita" & PayCMR_Id.ToString).ForeColor = Color.Red
                                ' One overdue period adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The filter box applies only to periods still running.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If PayCMR_ntfy.ToString <> "0" Then
                                        ' A period ending 15.11 with 30 days' notice tests 15.10.
                                        If compareDates(dw.AddDays(-1 * CInt(PayCMR_ntfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A period ending 15.11 seen on 05.11 gives 10 days.
                                            Dim WarningLength10 As TimeSpan = dw.Subtract(Today)
                                            ' Same layout as the CASCO payment warning, with CMR
                                            ' in quotes.
                                            nodeAuto.Nodes.Add("plata_politaCMR_notificare" & PayCMR_Id.ToString, "Plata aferentă poliței de asigurări 'CMR' - numărul " & PayCMR_NrPolita.ToString & ", încheiată cu '" & PayCMR_Asigurator.ToString & "' valabila de la data de " & Format(PayCMR_ValDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(PayCMR_ValPana, "dd.MM.yyyy") & "! Mai sunt " & WarningLength10.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("plata_politaCMR_notificare" & PayCMR_Id.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per period in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drCMRplati.Close()
                Catch exCMRplati As Exception
                    If bParamStart Then
                        ' The caption names CMR payment validity.
                        LogIt("Eroare 'valabilitate plăți CMR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCMRplati.Source & vbCrLf & "Mesaj: " & exCMRplati.Message)
                    Else
                        MsgBox("Eroare 'valabilitate plăți CMR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCMRplati.Source & vbCrLf & "Mesaj: " & exCMRplati.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the CMR payment section.
                GetSecundeRamase(CurrTime)
                'AAF:
                Dim ItemAAF As New TreeNode(VehicleName, 2, 2)
                ' Rows of Asigurari_AccidentePersoane are keyed by AAP_ID; a true Status skips the
                ' row.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The personal accident insurance section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Status is the skip flag here too. AAP_ID keys the nodes.
                    cmdNotificari.CommandText = "SELECT AAP_ID, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Asigurari_AccidentePersoane WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for these policies of this vehicle.
                    Dim drAAP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per policy.
                    While drAAP.Read
                        Dim AAP_ID As Object = drAAP.Item("AAP_ID")
                        Dim AAP_Asigurator As Object = drAAP.Item("Asigurator")
                        Dim AAP_ValabilDin As Object = drAAP.Item("ValabilDin")
                        Dim AAP_DataExpirare As Object = drAAP.Item("DataExpirarii")
                        Dim AAP_Notificare As Object = drAAP.Item("NotificareInAvans")
                        Dim AAP_NrPolita As Object = drAAP.Item("NrPolita")
                        ' Held as Object until CBool.
                        Dim AAP_Status As Object = drAAP.Item("Status")

                        ' The expiry must convert before the Status test runs.
                        dw = AAP_DataExpirare
                        ' A true Status skips the policy.
                        If Not CBool(AAP_Status) Then
                            ' A policy in scope whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The text names the policy type in words rather than in quotes.
                                nodeAuto.Nodes.Add("politaAAP_depasita" & AAP_ID.ToString, "Polița de asigurări accidente persoane - numărul " & AAP_NrPolita.ToString & ", încheiată cu '" & AAP_Asigurator.ToString & "' la data de " & Format(AAP_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(AAP_DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaAAP_depasita" & AAP_ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box decides whether policies not yet expired may warn.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If AAP_Notificare.ToString <> "0" Then
                                        ' An expiry on 05.05 with 5 days' notice tests 29.04.
                                        If compareDates(dw.AddDays(-1 * CInt(AAP_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 05.05 seen on 01.05 gives 4 days.
                                            Dim WarningLength11 As TimeSpan = dw.Subtract(Today)
                                            ' The message matches the expired text, with the days
                                            ' left appended.
                                            nodeAuto.Nodes.Add("politaAAP_notificare" & AAP_ID.ToString, "Polița de asigurări accidente persoane - numărul " & AAP_NrPolita.ToString & ", încheiată cu '" & AAP_Asigurator.ToString & "' la data de " & Format(AAP_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(AAP_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength11.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaAAP_notificare" & AAP_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drAAP.Close()
                Catch exAAF As Exception
                    If bParamStart Then
                        ' The caption names the personal accident insurance.
                        LogIt("Eroare 'Asigurarea de accidente persoane': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAAF.Source & vbCrLf & "Mesaj: " & exAAF.Message)
                    Else
                        MsgBox("Eroare 'Asigurarea de accidente persoane': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAAF.Source & vbCrLf & "Mesaj: " & exAAF.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the personal accident section.
                GetSecundeRamase(CurrTime)
                'Asigurare Bagaje și călători:
                Dim ItemABC As New TreeNode(VehicleName, 2, 2)
                ' Rows of Asigurari_BagajeSiCalatori are keyed by ABC_ID; a true Status skips the
                ' row.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The luggage and passenger insurance section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Status is the skip flag, and ABC_ID keys the nodes.
                    cmdNotificari.CommandText = "SELECT ABC_ID, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Asigurari_BagajeSiCalatori WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for these policies of this vehicle.
                    Dim drABC As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per policy.
                    While drABC.Read
                        Dim ABC_ID As Object = drABC.Item("ABC_ID")
                        Dim ABC_Asigurator As Object = drABC.Item("Asigurator")
                        Dim ABC_ValabilDin As Object = drABC.Item("ValabilDin")
                        Dim ABC_DataExpirare As Object = drABC.Item("DataExpirarii")
                        Dim ABC_Notificare As Object = drABC.Item("NotificareInAvans")
                        Dim ABC_NrPolita As Object = drABC.Item("NrPolita")
                        ' Held as Object until CBool.
                        Dim ABC_Status As Object = drABC.Item("Status")

                        ' The expiry must convert before the Status test runs.
                        dw = ABC_DataExpirare
                        ' A true Status skips the row.
                        If Not CBool(ABC_Status) Then
                            ' A policy in scope whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix politaABC_ keeps these keys separate from the
                                ' personal accident keys.
                                nodeAuto.Nodes.Add("politaABC_depasita" & ABC_ID.ToString, "Polița de asigurări bagaje și călători - numărul " & ABC_NrPolita.ToString & ", încheiată cu '" & ABC_Asigurator.ToString & "' la data de " & Format(ABC_ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(ABC_DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaABC_depasita" & ABC_ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' Warnings here depend on the box.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If ABC_Notificare.ToString <> "0" Then
                                        ' An expiry on 20.08 with 12 days' notice tests 07.08.
                                        If compareDates(dw.AddDays(-1 * CInt(ABC_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 20.08 seen on 15.08 gives 5 days.
                                            Dim WarningLength12 As TimeSpan = dw.Subtract(Today)
                                            ' The policy type is written out in words, as in the
                                            ' personal accident section.
                                            nodeAuto.Nodes.Add("politaABC_notificare" & ABC_ID.ToString, "Polița de asigurări bagaje și călători - numărul " & ABC_NrPolita.ToString & ", încheiată cu '" & ABC_Asigurator.ToString & "' la data de " & Format(ABC_ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(ABC_DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength12.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaABC_notificare" & ABC_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drABC.Close()
                Catch exABC As Exception
                    If bParamStart Then
                        ' The caption names the luggage and passenger insurance.
                        LogIt("Eroare 'Asigurarea bagaje și călători': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exABC.Source & vbCrLf & "Mesaj: " & exABC.Message)
                    Else
                        MsgBox("Eroare 'Asigurarea bagaje și călători': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exABC.Source & vbCrLf & "Mesaj: " & exABC.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the luggage and passenger section.
                GetSecundeRamase(CurrTime)
                'Alte asigurări:
                Dim ItemOtherSurances As New TreeNode(VehicleName, 2, 2)
                ' Each policy carries its own name in Denumire, which goes into the message text.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' Other insurances get their own connection and handler.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Denumire is read here so that each policy can carry its own name in the
                    ' messages.
                    cmdNotificari.CommandText = "SELECT Asigurare_ID, Denumire, Asigurator, ValabilDin, DataExpirarii, NotificareInAvans, NrPolita, Status FROM Asigurari_AlteAsigurari WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the other insurance policies of this vehicle.
                    Dim drOtherSurances As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per policy. Asigurare_ID keys its nodes.
                    While drOtherSurances.Read
                        Dim ID As Object = drOtherSurances.Item("Asigurare_ID")
                        Dim Denumire As Object = drOtherSurances.Item("Denumire")
                        Dim Asigurator As Object = drOtherSurances.Item("Asigurator")
                        Dim ValabilDin As Object = drOtherSurances.Item("ValabilDin")
                        Dim DataExpirare As Object = drOtherSurances.Item("DataExpirarii")
                        Dim Notificare As Object = drOtherSurances.Item("NotificareInAvans")
                        Dim NrPolita As Object = drOtherSurances.Item("NrPolita")
                        ' Held as Object until CBool.
                        Dim Status As Object = drOtherSurances.Item("Status")

                        ' The expiry must convert before the Status test runs.
                        dw = DataExpirare
                        ' A true Status skips the policy.
                        If Not CBool(Status) Then
                            ' A policy in scope whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The policy name from Denumire is quoted first in the message.
                                nodeAuto.Nodes.Add("politaAlteAsigurari_depasita" & ID.ToString, "Polița de asigurări '" & Denumire.ToString & "' - numărul " & NrPolita.ToString & ", încheiată cu '" & Asigurator.ToString & "' la data de " & Format(ValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(DataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("politaAlteAsigurari_depasita" & ID.ToString).ForeColor = Color.Red
                                ' One overdue policy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box decides whether policies not yet expired may warn.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If Notificare.ToString <> "0" Then
                                        ' An expiry on 12.12 with 10 days' notice tests 01.12.
                                        If compareDates(dw.AddDays(-1 * CInt(Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 12.12 seen on 09.12 gives 3 days.
                                            Dim WarningLength13 As TimeSpan = dw.Subtract(Today)
                                            ' Same layout as the expired message, plus the days
                                            ' left.
                                            nodeAuto.Nodes.Add("politaAlteAsigurari_notificare" & ID.ToString, "Polița de asigurări '" & Denumire.ToString & "' - numărul " & NrPolita.ToString & ", încheiată cu '" & Asigurator.ToString & "' la data de " & Format(ValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(DataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength13.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("politaAlteAsigurari_notificare" & ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per policy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drOtherSurances.Close()
                Catch exOtherSurances As Exception
                    If bParamStart Then
                        ' The caption names the other insurances.
                        LogIt("Eroare 'alte asigurări': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exOtherSurances.Source & vbCrLf & "Mesaj: " & exOtherSurances.Message)
                    Else
                        MsgBox("Eroare 'alte asigurări': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exOtherSurances.Source & vbCrLf & "Mesaj: " & exOtherSurances.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the other insurance section.
                GetSecundeRamase(CurrTime)
                'Valabilitate plăți alte asigurări:
                Dim ItemOtherSurancesPays As New TreeNode(VehicleName, 2, 2)
                ' The message shows only the policy number and insurer, because this query does
                ' not read Denumire.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' Payment periods of other insurances get their own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' AlertaInactiva is the skip flag and ValabilPanaLa is the deadline.
                    cmdNotificari.CommandText = "SELECT ValabilitatePlata_ID, Asigurator, ValabilDeLa, ValabilPanaLa, NotificareInAvans, NumarPolita, AlertaInactiva FROM Asigurari_AlteAsigurariValabilitatePlati WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for these payment periods.
                    Dim drOtherSurancesPays As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per payment period. ValabilitatePlata_ID keys its nodes.
                    While drOtherSurancesPays.Read
                        Dim PayOtherSurancesId As Object = drOtherSurancesPays.Item("ValabilitatePlata_ID")
                        Dim PayOtherSurancesAsigurator As Object = drOtherSurancesPays.Item("Asigurator")
                        Dim PayOtherSurancesValDin As Object = drOtherSurancesPays.Item("ValabilDeLa")
                        Dim PayOtherSurancesValPana As Object = drOtherSurancesPays.Item("ValabilPanaLa")
                        Dim PayOtherSurancesNtfy As Object = drOtherSurancesPays.Item("NotificareInAvans")
                        Dim PayOtherSurancesNrPolita As Object = drOtherSurancesPays.Item("NumarPolita")
                        ' Held as Object until CBool.
                        Dim PayOtherSurancesInactive As Object = drOtherSurancesPays.Item("AlertaInactiva")

                        ' Assigned before the flag test, so the end date must convert for every
                        ' row.
                        dw = PayOtherSurancesValPana
                        ' An inactive period is skipped completely.
                        If Not CBool(PayOtherSurancesInactive) Then
                            ' An active period whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix plata_politaAlteAsigurari_ separates these from the
                                ' policy keys above.
                                nodeAuto.Nodes.Add("plata_politaAlteAsigurari_depasita" & PayOtherSurancesId.ToString, "Plata aferentă poliței de asigurări numărul " & PayOtherSurancesNrPolita.ToString & ", încheiată cu '" & PayOtherSurancesAsigurator.ToString & "' valabila de la data de " & Format(PayOtherSurancesValDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(PayOtherSurancesValPana, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("plata_politaAlteAsigurari_depasita" & PayOtherSurancesId.ToString).ForeColor = Color.Red
                                ' One overdue period adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The filter box applies only to periods still running.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If PayOtherSurancesNtfy.ToString <> "0" Then
                                        ' A period ending 30.04 with 3 days' notice tests 26.04.
                                        If compareDates(dw.AddDays(-1 * CInt(PayOtherSurancesNtfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A period ending 30.04 seen on 28.04 gives 2 days.
                                            Dim WarningLength14 As TimeSpan = dw.Subtract(Today)
                                            ' The message identifies the policy by number and
                                            ' insurer only.
                                            nodeAuto.Nodes.Add("plata_politaAlteAsigurari_notificare" & PayOtherSurancesId.ToString, "Plata aferentă poliței de asigurări numărul " & PayOtherSurancesNrPolita.ToString & ", încheiată cu '" & PayOtherSurancesAsigurator.ToString & "' valabila de la data de " & Format(PayOtherSurancesValDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(PayOtherSurancesValPana, "dd.MM.yyyy") & "! Mai sunt " & WarningLength14.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("plata_politaAlteAsigurari_notificare" & PayOtherSurancesId.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per period in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drOtherSurancesPays.Close()
                Catch exOS As Exception
                    If bParamStart Then
                        ' The caption names payment validity for other policies.
                        LogIt("Eroare 'valabilitate plăți alte polițe de asigurare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exOS.Source & vbCrLf & "Mesaj: " & exOS.Message)
                    Else
                        MsgBox("Eroare 'valabilitate plăți alte polițe de asigurare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exOS.Source & vbCrLf & "Mesaj: " & exOS.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the other insurance payment section.
                GetSecundeRamase(CurrTime)
                'Rovinieta
                Dim ItemRovinieta As New TreeNode(VehicleName, 2, 2)
                ' Road vignettes: a true Status skips the row, and ValabilDin is used only in the
                ' text.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The vignette section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Status is the skip flag, and DataExpirarii is the deadline.
                    cmdNotificari.CommandText = "SELECT RovinietaID, ValabilDin, DataExpirarii, NotificareInAvans, Status FROM Roviniete WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the vignettes of this vehicle.
                    Dim drRovinieta As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per vignette. RovinietaID keys its nodes.
                    While drRovinieta.Read
                        Dim RovinId As Object = drRovinieta.Item("RovinietaID")
                        Dim RovinValabilDin As Object = drRovinieta.Item("ValabilDin")
                        Dim RovinDataExpirare As Object = drRovinieta.Item("DataExpirarii")
                        Dim RovinNotificareInAvans As Object = drRovinieta.Item("NotificareInAvans")
                        ' Held as Object until CBool.
                        Dim RovinStatus As Object = drRovinieta.Item("Status")

                        ' The expiry must convert before the Status test runs.
                        dw = RovinDataExpirare
                        ' A true Status skips the vignette.
                        If Not CBool(RovinStatus) Then
                            ' A vignette in scope whose expiry has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The message gives both the start and the expiry date.
                                nodeAuto.Nodes.Add("rovinieta_depasita" & RovinId.ToString, "Rovinieta valabilă de la data de " & Format(RovinValabilDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(RovinDataExpirare, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("rovinieta_depasita" & RovinId.ToString).ForeColor = Color.Red
                                ' One overdue vignette adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' Warnings for vignettes depend on the box.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If RovinNotificareInAvans.ToString <> "0" Then
                                        ' An expiry on 18.06 with 2 days' notice tests 15.06.
                                        If compareDates(dw.AddDays(-1 * CInt(RovinNotificareInAvans.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An expiry on 18.06 seen on 16.06 gives 2 days.
                                            Dim WarningLength18 As TimeSpan = dw.Subtract(Today)
                                            ' Same layout as the expired message, with the days
                                            ' left.
                                            nodeAuto.Nodes.Add("rovinieta_notificare" & RovinId.ToString, "Rovinieta valabilă de la data de " & Format(RovinValabilDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(RovinDataExpirare, "dd.MM.yyyy") & "! Mai sunt " & WarningLength18.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("rovinieta_notificare" & RovinId.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per vignette in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drRovinieta.Close()
                Catch exRovinieta As Exception
                    If bParamStart Then
                        ' The caption is in capitals, like the tyre and tax captions.
                        LogIt("Eroare 'ROVINIETE': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRovinieta.Source & vbCrLf & "Mesaj: " & exRovinieta.Message)
                    Else
                        MsgBox("Eroare 'ROVINIETE': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exRovinieta.Source & vbCrLf & "Mesaj: " & exRovinieta.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the vignette section.
                GetSecundeRamase(CurrTime)

                'Alerte:
                Dim ItemAlerta As New TreeNode(VehicleName, 2, 2)
                ' Alerts can be dated, km-based, or both. The two checks are independent, so one
                ' record can add two nodes: one keyed with "_zile" and one keyed with "_km".
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The alerts section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' The query reads both the date fields and the km fields, so one row can feed
                    ' both checks below.
                    cmdNotificari.CommandText = "SELECT AlertaID, Descriere, NotificareInFunctieDeData, Data, NotificareInAvansZile, NotificareInFunctieDeKm, Odometru, NotificareInAvansKm, AlertaExpirata FROM Operatiuni_Alerte WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the alerts of this vehicle.
                    Dim dralerta As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per alert. AlertaID with the "_zile" or "_km" suffix keys its
                    ' nodes.
                    While dralerta.Read
                        Dim AlertaID As Object = dralerta.Item("AlertaID")
                        Dim Descriere As Object = dralerta.Item("Descriere")
                        Dim NotificareInFunctieDeData As Object = dralerta.Item("NotificareInFunctieDeData")
                        Dim AlertaData As Object = dralerta.Item("Data")
                        Dim NotificareInAvansZile As Object = dralerta.Item("NotificareInAvansZile")
                        Dim NotificareInFunctieDeKm As Object = dralerta.Item("NotificareInFunctieDeKm")
                        Dim AlertaKm As Object = dralerta.Item("Odometru")
                        Dim NotificareInAvansKm As Object = dralerta.Item("NotificareInAvansKm")
                        ' Converted by CBool in the test below. A NULL throws and ends the section
                        ' for this vehicle.
                        Dim AlertaExpirata As Object = dralerta.Item("AlertaExpirata")
                        ' AlertaExpirata set turns off both checks for the record.
                        If Not CBool(AlertaExpirata) Then
                            'Data
                            If NotificareInFunctieDeData Then
                                ' The dated part uses the same overdue test and N + 1 day window
                                ' as the other sections.
                                dw = AlertaData
                                ' A dated alert whose date has passed gives a red node.
                                If compareDates(dw, Today) = DateCompareType.Passed Then
                                    ' Image index 27 is shared with the Service stay check.
                                    nodeAuto.Nodes.Add("alerta_depasita_zile" & AlertaID.ToString, "Alerta '" & Descriere.ToString & "',  a expirat pe data de " & Format(AlertaData, "dd.MM.yyyy") & "!", 27, 27)
                                    nodeAuto.Nodes.Item("alerta_depasita_zile" & AlertaID.ToString).ForeColor = Color.Red
                                    ' The dated part counts on its own, so an alert overdue by
                                    ' both date and km adds 2.
                                    nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                Else
                                    ' The box holds back only a dated alert whose date is still
                                    ' ahead.
                                    If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                        ' A day notice of 0 leaves only the overdue alert for the
                                        ' dated part.
                                        If NotificareInAvansZile.ToString <> "0" Then
                                            ' A date of 09.09 with 4 days' notice tests 04.09.
                                            If compareDates(dw.AddDays(-1 * CInt(NotificareInAvansZile.ToString) - 1), Today) = DateCompareType.Passed Then
                                                ' A date of 09.09 seen on 07.09 gives 2 days.
                                                Dim WarningLength15 As TimeSpan = dw.Subtract(Today)
                                                ' The text ends with "până la termen", like the tax
                                                ' warning.
                                                nodeAuto.Nodes.Add("alerta_notificare_zile" & AlertaID.ToString, "Alerta '" & Descriere.ToString & "',  va expira pe data de " & Format(AlertaData, "dd.MM.yyyy") & "! Mai sunt " & WarningLength15.Days.ToString & " zile până la termen!", 27, 27)
                                                nodeAuto.Nodes.Item("alerta_notificare_zile" & AlertaID.ToString).ForeColor = Color.DarkOrange
                                                ' Counted once for the dated part.
                                                nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            'Odometru:
                            If NotificareInFunctieDeKm Then
                                ' Strictly greater, as for services: at exactly the alert's km,
                                ' the alert is neither overdue nor in its window.
                                If KilometrajValid > CInt(AlertaKm) Then
                                    ' The km part reports its own red node, independent of what
                                    ' the date part added.
                                    nodeAuto.Nodes.Add("alerta_depasita_km" & AlertaID.ToString, "Alerta '" & Descriere.ToString & "' care expiră la " & AlertaKm.ToString & " km a fost depăşită!", 27, 27)
                                    ' The key suffix "_km" keeps this node apart from the dated
                                    ' node of the same alert.
                                    nodeAuto.Nodes.Item("alerta_depasita_km" & AlertaID.ToString).ForeColor = Color.Red
                                    ' Adds one for the km part alone.
                                    nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                                Else
                                    ' The box holds back the km warning when the alert's km are
                                    ' not exceeded.
                                    If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                        If NotificareInAvansKm.ToString <> "0" Then
                                            ' Open interval: an alert at 100000 km with 2000 km
                                            ' notice warns from 98001 to 99999. The km left are
                                            ' 100000 minus the current reading.
                                            If KilometrajValid > CInt(AlertaKm) - CInt(NotificareInAvansKm) And KilometrajValid < CInt(AlertaKm) Then
                                                ' For an alert at 100000 km with a reading of 99000,
                                                ' the message gives 1000 km left.
                                                nodeAuto.Nodes.Add("alerta_notificare_km" & AlertaID.ToString, "Alerta '" & Descriere.ToString & "' care expiră la " & AlertaKm.ToString & " km se află în perioada de notificare! Autovehiculul mai are de rulat " & CStr(CInt(AlertaKm) - KilometrajValid) & " km până la depăşirea alertei!", 27, 27)
                                                nodeAuto.Nodes.Item("alerta_notificare_km" & AlertaID.ToString).ForeColor = Color.DarkOrange
                                                ' Counted once for the km part.
                                                nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End While
                    ' Reader closed before the Finally.
                    dralerta.Close()
                Catch exAlerte As Exception
                    If bParamStart Then
                        ' The caption names the alerts.
                        LogIt("Eroare 'alerte': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAlerte.Source & vbCrLf & "Mesaj: " & exAlerte.Message)
                    Else
                        MsgBox("Eroare 'alerte': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exAlerte.Source & vbCrLf & "Mesaj: " & exAlerte.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the alerts section.
                GetSecundeRamase(CurrTime)

                'ITP:
                Dim ItemITP As New TreeNode(VehicleName, 2, 2)
                ' ITP: rows with ITPExecutat set are skipped, and DataPlanificare is the deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The ITP section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' DataExecutie, Odometru and UnitateITP are selected but never read in the
                    ' loop below.
                    cmdNotificari.CommandText = "SELECT ITP_ID, DataPlanificare, Notificare, ITPExecutat, DataExecutie, Odometru, UnitateITP FROM Inspectii_ITP WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the ITP rows of this vehicle.
                    Dim drITP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per planned ITP.
                    While drITP.Read
                        Dim ITPID As Object = drITP.Item("ITP_ID")
                        Dim ITPData As Object = drITP.Item("DataPlanificare")
                        Dim ITPNtfy As Object = drITP.Item("Notificare")
                        Dim ITPExecutat As Object = drITP.Item("ITPExecutat")
                        ' Assigned before ITPExecutat is tested, so the planned date must convert
                        ' even for a completed ITP.
                        dw = ITPData
                        ' A completed ITP is skipped.
                        If Not CBool(ITPExecutat) Then
                            ' A pending ITP whose planned date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 12 is used only for ITP.
                                nodeAuto.Nodes.Add("itp_depasit" & ITPID.ToString, "Data la care a fost planificat ITP-ul (" & Format(ITPData, "dd.MM.yyyy") & ") a fost depăşită!", 12, 12)
                                nodeAuto.Nodes.Item("itp_depasit" & ITPID.ToString).ForeColor = Color.Red
                                ' One overdue ITP adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The filter box holds back warnings for pending ITPs.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If ITPNtfy.ToString <> "0" Then
                                        ' A planned date of 22.07 with 14 days' notice tests
                                        ' 07.07.
                                        If compareDates(dw.AddDays(-1 * CInt(ITPNtfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 22.07 seen on 15.07 gives 7 days.
                                            Dim WarningLength19 As TimeSpan = dw.Subtract(Today)
                                            ' The message says how many days remain before the
                                            ' planned date.
                                            nodeAuto.Nodes.Add("itp_notificare" & ITPID.ToString, "ITP-ul planificat pe data de " & Format(ITPData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength19.Days.ToString & " zile!", 12, 12)
                                            nodeAuto.Nodes.Item("itp_notificare" & ITPID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per pending ITP in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drITP.Close()
                Catch exITP As Exception
                    If bParamStart Then
                        ' The caption names ITP.
                        LogIt("Eroare 'ITP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exITP.Source & vbCrLf & "Mesaj: " & exITP.Message)
                    Else
                        MsgBox("Eroare 'ITP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exITP.Source & vbCrLf & "Mesaj: " & exITP.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the ITP section.
                GetSecundeRamase(CurrTime)

                'ITPI:
                Dim ItemITPI As New TreeNode(VehicleName, 2, 2)
                ' ITPI follows the ITP rule, with ITPIExecutat as the done flag and image index
                ' 28.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The ITPI section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' The column set mirrors the ITP query, with its own table and ID column.
                    cmdNotificari.CommandText = "SELECT ITPI_ID, DataPlanificare, Notificare, ITPIExecutat, DataExecutie, Odometru, UnitateITPI FROM Inspectii_ITPI WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the ITPI rows of this vehicle.
                    Dim drITPI As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per planned ITPI.
                    While drITPI.Read
                        Dim ITPIID As Object = drITPI.Item("ITPI_ID")
                        Dim ITPIData As Object = drITPI.Item("DataPlanificare")
                        Dim ITPINtfy As Object = drITPI.Item("Notificare")
                        Dim ITPIExecutat As Object = drITPI.Item("ITPIExecutat")
                        ' The planned date must convert for every row, completed or not.
                        dw = ITPIData
                        ' A completed ITPI is skipped.
                        If Not CBool(ITPIExecutat) Then
                            ' A pending ITPI whose planned date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix ITPI_ keeps these keys apart from the lowercase itp_
                                ' keys.
                                nodeAuto.Nodes.Add("ITPI_depasit" & ITPIID.ToString, "Data la care a fost planificat ITPI-ul (" & Format(ITPIData, "dd.MM.yyyy") & ") a fost depăşită!", 28, 28)
                                nodeAuto.Nodes.Item("ITPI_depasit" & ITPIID.ToString).ForeColor = Color.Red
                                ' One overdue ITPI adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The filter box holds back warnings for pending ITPIs.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If ITPINtfy.ToString <> "0" Then
                                        ' A planned date of 03.10 with 6 days' notice tests 26.09.
                                        If compareDates(dw.AddDays(-1 * CInt(ITPINtfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 03.10 seen on 30.09 gives 3 days.
                                            Dim WarningLength20 As TimeSpan = dw.Subtract(Today)
                                            ' Same wording as the ITP warning, naming ITPI.
                                            nodeAuto.Nodes.Add("ITPI_notificare" & ITPIID.ToString, "ITPI-ul planificat pe data de " & Format(ITPIData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength20.Days.ToString & " zile!", 28, 28)
                                            nodeAuto.Nodes.Item("ITPI_notificare" & ITPIID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per pending ITPI in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drITPI.Close()
                Catch exITPI As Exception
                    If bParamStart Then
                        ' The caption names ITPI.
                        LogIt("Eroare 'ITPI': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exITPI.Source & vbCrLf & "Mesaj: " & exITPI.Message)
                    Else
                        MsgBox("Eroare 'ITPI': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exITPI.Source & vbCrLf & "Mesaj: " & exITPI.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the ITPI section.
                GetSecundeRamase(CurrTime)

                'Inspectii pentru poluare:
                Dim ItemPol As New TreeNode(VehicleName, 2, 2)
                ' Inspecții pentru poluare: rows with Executat set are skipped.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The pollution inspection section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Furnizor, DataExecutie and Odometru are selected but not read in the loop
                    ' below.
                    cmdNotificari.CommandText = "SELECT IPP_ID, DataPlanificare, Notificare, Executat, DataExecutie, Odometru, Furnizor FROM Inspectii_Poluare WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the pollution inspections of this vehicle.
                    Dim drPol As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per inspection. IPP_ID keys its nodes.
                    While drPol.Read
                        Dim IppID As Object = drPol.Item("IPP_ID")
                        Dim IppData As Object = drPol.Item("DataPlanificare")
                        Dim IppNtfy As Object = drPol.Item("Notificare")
                        Dim IppExecutat As Object = drPol.Item("Executat")
                        ' The planned date must convert for every row.
                        dw = IppData
                        ' An inspection marked done is skipped.
                        If Not CBool(IppExecutat) Then
                            ' A pending inspection whose date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 30 is used only here.
                                nodeAuto.Nodes.Add("IPP_depasit" & IppID.ToString, "Data la care a fost planificată inspecția pentru poluare (" & Format(IppData, "dd.MM.yyyy") & ") a fost depăşită!", 30, 30)
                                nodeAuto.Nodes.Item("IPP_depasit" & IppID.ToString).ForeColor = Color.Red
                                ' One overdue inspection adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for pending inspections.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If IppNtfy.ToString <> "0" Then
                                        ' A planned date of 14.02 with 9 days' notice tests 04.02.
                                        If compareDates(dw.AddDays(-1 * CInt(IppNtfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 14.02 seen on 10.02 gives 4 days.
                                            Dim WarningLength21 As TimeSpan = dw.Subtract(Today)
                                            ' The message states the planned date and the days
                                            ' left.
                                            nodeAuto.Nodes.Add("IPP_notificare" & IppID.ToString, "Inspecția pentru poluare planificată pe data de " & Format(IppData, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength21.Days.ToString & " zile!", 30, 30)
                                            nodeAuto.Nodes.Item("IPP_notificare" & IppID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per inspection in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drPol.Close()
                Catch exPol As Exception
                    If bParamStart Then
                        ' The caption names the pollution inspections.
                        LogIt("Eroare 'Inspecții pentru poluare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exPol.Source & vbCrLf & "Mesaj: " & exPol.Message)
                    Else
                        MsgBox("Eroare 'Inspecții pentru poluare': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exPol.Source & vbCrLf & "Mesaj: " & exPol.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the pollution section.
                GetSecundeRamase(CurrTime)

                'Agreere ADR:
                Dim ItemADR As New TreeNode(VehicleName, 2, 2)
                ' ADR: rows with Executat set are skipped, and DataPlanificare is the deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The ADR section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Only the ID, planned date, notice and done flag are used from this query.
                    cmdNotificari.CommandText = "SELECT ADR_ID, DataPlanificare, Notificare, Executat, DataExecutie, Odometru, Furnizor FROM Inspectii_ADR WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the ADR rows of this vehicle.
                    Dim drADR As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per planned ADR approval.
                    While drADR.Read
                        Dim ADR_ID As Object = drADR.Item("ADR_ID")
                        Dim ADR_DataPlanificare As Object = drADR.Item("DataPlanificare")
                        Dim ADR_Notificare As Object = drADR.Item("Notificare")
                        Dim ADR_Executat As Object = drADR.Item("Executat")
                        ' The planned date must convert before Executat is tested.
                        dw = ADR_DataPlanificare
                        ' A completed ADR is skipped.
                        If Not CBool(ADR_Executat) Then
                            ' A pending ADR whose date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 32 is used only here.
                                nodeAuto.Nodes.Add("ADR_depasit" & ADR_ID.ToString, "Data la care a fost planificată agreerea ADR (" & Format(ADR_DataPlanificare, "dd.MM.yyyy") & ") a fost depăşită!", 32, 32)
                                nodeAuto.Nodes.Item("ADR_depasit" & ADR_ID.ToString).ForeColor = Color.Red
                                ' One overdue ADR adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for pending ADR approvals.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If ADR_Notificare.ToString <> "0" Then
                                        ' A planned date of 11.11 with 10 days' notice tests
                                        ' 31.10.
                                        If compareDates(dw.AddDays(-1 * CInt(ADR_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 11.11 seen on 08.11 gives 3 days.
                                            Dim WarningLength22 As TimeSpan = dw.Subtract(Today)
                                            ' The message names the ADR approval and its planned
                                            ' date.
                                            nodeAuto.Nodes.Add("ADR_notificare" & ADR_ID.ToString, "Agreerea ADR planificată pe data de " & Format(ADR_DataPlanificare, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength22.Days.ToString & " zile!", 32, 32)
                                            nodeAuto.Nodes.Item("ADR_notificare" & ADR_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per ADR in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drADR.Close()
                Catch exADR As Exception
                    If bParamStart Then
                        ' The caption names ADR.
                        LogIt("Eroare 'ADR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exADR.Source & vbCrLf & "Mesaj: " & exADR.Message)
                    Else
                        MsgBox("Eroare 'ADR': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exADR.Source & vbCrLf & "Mesaj: " & exADR.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the ADR section.
                GetSecundeRamase(CurrTime)

                'Agreere ATP:
                Dim ItemATP As New TreeNode(VehicleName, 2, 2)
                ' ATP follows the ADR rule, with image index 31.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The ATP section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' Same columns as the ADR query, from the ATP table.
                    cmdNotificari.CommandText = "SELECT ATP_ID, DataPlanificare, Notificare, Executat, DataExecutie, Odometru, Furnizor FROM Inspectii_ATP WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the ATP rows of this vehicle.
                    Dim drATP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per planned ATP approval.
                    While drATP.Read
                        Dim ATP_ID As Object = drATP.Item("ATP_ID")
                        Dim ATP_DataPlanificare As Object = drATP.Item("DataPlanificare")
                        Dim ATP_Notificare As Object = drATP.Item("Notificare")
                        Dim ATP_Executat As Object = drATP.Item("Executat")
                        ' The planned date must convert before Executat is tested.
                        dw = ATP_DataPlanificare
                        ' A completed ATP is skipped.
                        If Not CBool(ATP_Executat) Then
                            ' A pending ATP whose date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix ATP_ keeps these keys distinct from ADR_ keys with
                                ' the same numeric ID.
                                nodeAuto.Nodes.Add("ATP_depasit" & ATP_ID.ToString, "Data la care a fost planificată agreerea ATP (" & Format(ATP_DataPlanificare, "dd.MM.yyyy") & ") a fost depăşită!", 31, 31)
                                nodeAuto.Nodes.Item("ATP_depasit" & ATP_ID.ToString).ForeColor = Color.Red
                                ' One overdue ATP adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for pending ATP approvals.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If ATP_Notificare.ToString <> "0" Then
                                        ' A planned date of 19.05 with 3 days' notice tests 15.05.
                                        If compareDates(dw.AddDays(-1 * CInt(ATP_Notificare.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 19.05 seen on 17.05 gives 2 days.
                                            Dim WarningLength23 As TimeSpan = dw.Subtract(Today)
                                            ' Same wording as the ADR warning, naming ATP.
                                            nodeAuto.Nodes.Add("ATP_notificare" & ATP_ID.ToString, "Agreerea ATP planificată pe data de " & Format(ATP_DataPlanificare, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength23.Days.ToString & " zile!", 31, 31)
                                            nodeAuto.Nodes.Item("ATP_notificare" & ATP_ID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per ATP in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drATP.Close()
                Catch exATP As Exception
                    If bParamStart Then
                        ' The caption names ATP.
                        LogIt("Eroare 'ATP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exATP.Source & vbCrLf & "Mesaj: " & exATP.Message)
                    Else
                        MsgBox("Eroare 'ATP': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exATP.Source & vbCrLf & "Mesaj: " & exATP.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the ATP section.
                GetSecundeRamase(CurrTime)

                'Clasificări (stele):
                Dim ItemCPS As New TreeNode(VehicleName, 2, 2)
                ' Clasificări (stele): a true Status skips the row, and ValabilPanaLa is the
                ' deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The star classification section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' ValabilDeLa goes into the text and NrCertificat identifies the certificate.
                    cmdNotificari.CommandText = "SELECT CertificatID, ValabilDeLa, ValabilPanaLa, NotificareInAvans, NrCertificat, Status FROM Inspectii_ClasificariStele WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the star classification certificates of this vehicle.
                    Dim drCPS As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per certificate. CertificatID keys its nodes.
                    While drCPS.Read
                        Dim CertCPS_Id As Object = drCPS.Item("CertificatID")
                        Dim CertCPS_ValDin As Object = drCPS.Item("ValabilDeLa")
                        Dim CertCPS_ValPana As Object = drCPS.Item("ValabilPanaLa")
                        Dim CertCPS_ntfy As Object = drCPS.Item("NotificareInAvans")
                        Dim CertCPS_Nr As Object = drCPS.Item("NrCertificat")
                        ' Status is held here under a name that reads as inactive, and CBool tests
                        ' it below.
                        Dim CertCPS_Inactiv As Object = drCPS.Item("Status")
                        ' The end date must convert for every row.
                        dw = CertCPS_ValPana
                        ' A true Status skips the certificate.
                        If Not CBool(CertCPS_Inactiv) Then
                            ' A certificate in scope whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix certificatCS_ keeps these keys apart from the
                                ' category certificates, which read the same ID column from
                                ' another table.
                                nodeAuto.Nodes.Add("certificatCS_depasita" & CertCPS_Id.ToString, "Certificatul de clasificare pe stele - numărul " & CertCPS_Nr.ToString & ", încheiat la data de " & Format(CertCPS_ValDin, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(CertCPS_ValPana, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("certificatCS_depasita" & CertCPS_Id.ToString).ForeColor = Color.Red
                                ' One overdue certificate adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for certificates still valid.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If CertCPS_ntfy.ToString <> "0" Then
                                        ' An end date of 01.01 with 31 days' notice tests 30.11 of
                                        ' the previous year.
                                        If compareDates(dw.AddDays(-1 * CInt(CertCPS_ntfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An end date of 01.01 seen on 20.12 gives 12 days.
                                            Dim WarningLength24 As TimeSpan = dw.Subtract(Today)
                                            ' The message shows the certificate number and both
                                            ' dates.
                                            nodeAuto.Nodes.Add("certificatCS_notificare" & CertCPS_Id.ToString, "Certificatul de clasificare pe stele - numărul " & CertCPS_Nr.ToString & ", încheiat la data de " & Format(CertCPS_ValDin, "dd.MM.yyyy") & ",  va expira pe data de " & Format(CertCPS_ValPana, "dd.MM.yyyy") & "! Mai sunt " & WarningLength24.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("certificatCS_notificare" & CertCPS_Id.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per certificate in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drCPS.Close()
                Catch exCPS As Exception
                    If bParamStart Then
                        ' The caption names the star classifications.
                        LogIt("Eroare 'Clasificări (stele)': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCPS.Source & vbCrLf & "Mesaj: " & exCPS.Message)
                    Else
                        MsgBox("Eroare 'Clasificări (stele)': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCPS.Source & vbCrLf & "Mesaj: " & exCPS.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the star classification section.
                GetSecundeRamase(CurrTime)

                'Clasificări (categorii):
                Dim ItemCPC As New TreeNode(VehicleName, 2, 2)
                ' Same rule as the star classifications, with DataEliberarii shown in the text
                ' where those show ValabilDeLa.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The category classification section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' DataEliberarii takes the place of ValabilDeLa in the select list.
                    cmdNotificari.CommandText = "SELECT CertificatID, DataEliberarii, ValabilPanaLa, NotificareInAvans, NrCertificat, Status FROM Inspectii_ClasificariCategorii WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the category classification certificates.
                    Dim drCPC As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per certificate.
                    While drCPC.Read
                        Dim CertCPC_Id As Object = drCPC.Item("CertificatID")
                        Dim CertCPC_DataEliberarii As Object = drCPC.Item("DataEliberarii")
                        Dim CertCPC_ValPana As Object = drCPC.Item("ValabilPanaLa")
                        Dim CertCPC_ntfy As Object = drCPC.Item("NotificareInAvans")
                        Dim CertCPC_Nr As Object = drCPC.Item("NrCertificat")
                        ' Status is tested with CBool below, as in the star section.
                        Dim CertCPC_Inactiv As Object = drCPC.Item("Status")
                        ' The end date must convert for every row.
                        dw = CertCPC_ValPana
                        ' A true Status skips the certificate.
                        If Not CBool(CertCPC_Inactiv) Then
                            ' A certificate in scope whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The prefix certificatCat_ separates these keys from the star
                                ' certificate keys.
                                nodeAuto.Nodes.Add("certificatCat_depasita" & CertCPC_Id.ToString, "Certificatul de clasificare pe categorii - numărul " & CertCPC_Nr.ToString & ", încheiat la data de " & Format(CertCPC_DataEliberarii, "dd.MM.yyyy") & ",  a expirat pe data de " & Format(CertCPC_ValPana, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("certificatCat_depasita" & CertCPC_Id.ToString).ForeColor = Color.Red
                                ' One overdue certificate adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for certificates still valid.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If CertCPC_ntfy.ToString <> "0" Then
                                        ' An end date of 15.03 with 5 days' notice tests 09.03.
                                        If compareDates(dw.AddDays(-1 * CInt(CertCPC_ntfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An end date of 15.03 seen on 12.03 gives 3 days.
                                            Dim WarningLength25 As TimeSpan = dw.Subtract(Today)
                                            ' Same layout as the star certificate warning, naming
                                            ' categories.
                                            nodeAuto.Nodes.Add("certificatCat_notificare" & CertCPC_Id.ToString, "Certificatul de clasificare pe categorii - numărul " & CertCPC_Nr.ToString & ", încheiat la data de " & Format(CertCPC_DataEliberarii, "dd.MM.yyyy") & ",  va expira pe data de " & Format(CertCPC_ValPana, "dd.MM.yyyy") & "! Mai sunt " & WarningLength25.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("certificatCat_notificare" & CertCPC_Id.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per certificate in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drCPC.Close()
                Catch exCPC As Exception
                    If bParamStart Then
                        ' The caption names the category classifications.
                        LogIt("Eroare 'Clasificări (categorii)': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCPC.Source & vbCrLf & "Mesaj: " & exCPC.Message)
                    Else
                        MsgBox("Eroare 'Clasificări (categorii)': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCPC.Source & vbCrLf & "Mesaj: " & exCPC.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the category classification section.
                GetSecundeRamase(CurrTime)

                'Rate
                Dim InsRate As New TreeNode(VehicleName, 2, 2)
                ' Instalments: rows with RataPlatita set are skipped, and PlataPlanificataPe is
                ' the deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The instalment section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' RataPlatitaPe is selected but not read in the loop below.
                    cmdNotificari.CommandText = "SELECT RataID, PlataPlanificataPe, NotificareInAvans, RataPlatita, RataPlatitaPe FROM Operatiuni_Rate WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the instalments of this vehicle.
                    Dim drRata As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per instalment. RataID keys its nodes.
                    While drRata.Read
                        Dim RataID As Object = drRata.Item("RataID")
                        Dim Plata As Object = drRata.Item("PlataPlanificataPe")
                        Dim NotificareInAvansRata As Object = drRata.Item("NotificareInAvans")
                        Dim RataPlatita As Object = drRata.Item("RataPlatita")
                        ' The planned payment date must convert even for an instalment already
                        ' paid.
                        dw = Plata
                        ' A paid instalment is skipped.
                        If Not CBool(RataPlatita) Then
                            ' An unpaid instalment whose date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 19 is used only for instalments.
                                nodeAuto.Nodes.Add("rata_depasit" & RataID.ToString, "Data la care a fost planificată plata ratei (" & Format(Plata, "dd.MM.yyyy") & ") a fost depăşită!", 19, 19)
                                nodeAuto.Nodes.Item("rata_depasit" & RataID.ToString).ForeColor = Color.Red
                                ' One overdue instalment adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for unpaid instalments not yet due.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If NotificareInAvansRata.ToString <> "0" Then
                                        ' A due date of 10.06 with 5 days' notice tests 04.06.
                                        If compareDates(dw.AddDays(-1 * CInt(NotificareInAvansRata.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' This local is scoped to the If block, separate from
                                            ' the service section's variable of the same name. A
                                            ' due date of 10.06 seen on 07.06 gives 3 days.
                                            Dim WarningLength As TimeSpan = dw.Subtract(Today)
                                            ' The message states the planned payment date and the
                                            ' days left.
                                            nodeAuto.Nodes.Add("rata_notificare" & RataID.ToString, "Plata ratei planificată pe data de " & Format(Plata, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength.Days.ToString & " zile!", 19, 19)
                                            nodeAuto.Nodes.Item("rata_notificare" & RataID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per instalment in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drRata.Close()
                Catch exrataex As Exception
                    If bParamStart Then
                        ' The caption names the instalments.
                        LogIt("Eroare 'RATA': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exrataex.Source & vbCrLf & "Mesaj: " & exrataex.Message)
                    Else
                        MsgBox("Eroare 'RATA': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exrataex.Source & vbCrLf & "Mesaj: " & exrataex.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the instalment section.
                GetSecundeRamase(CurrTime)


                'Copii conforme - permise activitate - licențe etc:
                Dim ItemCopiiCDPLP As New TreeNode(VehicleName, 2, 2)
                ' Copii conforme: rows with LicentaReinnoita set are skipped, and ValabilaPanaLa
                ' is the deadline.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The conformity copy section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' TipCopieConforma, CopieConformaNr and CopieConformaSeria are used only to
                    ' build the message text.
                    cmdNotificari.CommandText = "SELECT CopieConformaID, ValabilaDeLa, TipCopieConforma, ValabilaPanaLa, NotificareInAvans, CopieConformaNr, CopieConformaSeria, LicentaReinnoita FROM Operatiuni_CopiiConforme WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the conformity copies of this vehicle.
                    Dim drCopiiCDPLP As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per copy. CopieConformaID keys its nodes.
                    While drCopiiCDPLP.Read
                        Dim CopieConformaID As Object = drCopiiCDPLP.Item("CopieConformaID")
                        Dim TipCopieConformaL As Object = drCopiiCDPLP.Item("TipCopieConforma")
                        Dim ValPanaCopiiCDPLP As Object = drCopiiCDPLP.Item("ValabilaPanaLa")
                        Dim NtfyCopiiCDPLP As Object = drCopiiCDPLP.Item("NotificareInAvans")
                        Dim CopieConformaNr As Object = drCopiiCDPLP.Item("CopieConformaNr")
                        Dim CopieConformaSeria As Object = drCopiiCDPLP.Item("CopieConformaSeria")
                        Dim CopieConformaReinnoita As Object = drCopiiCDPLP.Item("LicentaReinnoita")
                        ' The end date must convert for every row, renewed or not.
                        dw = ValPanaCopiiCDPLP
                        ' A copy marked renewed is skipped.
                        If Not CBool(CopieConformaReinnoita) Then
                            ' A copy not renewed whose end date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' The message shows series, number and type in one line.
                                nodeAuto.Nodes.Add("copie_conforma_depasita" & CopieConformaID.ToString, "Copia conformă seria " & CopieConformaSeria.ToString & " numărul " & CopieConformaNr.ToString & ", pentru '" & TipCopieConformaL.ToString & "',  a expirat pe data de " & Format(ValPanaCopiiCDPLP, "dd.MM.yyyy") & "!", 7, 7)
                                nodeAuto.Nodes.Item("copie_conforma_depasita" & CopieConformaID.ToString).ForeColor = Color.Red
                                ' One overdue copy adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for copies still valid.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If NtfyCopiiCDPLP.ToString <> "0" Then
                                        ' An end date of 25.09 with 20 days' notice tests 04.09.
                                        If compareDates(dw.AddDays(-1 * CInt(NtfyCopiiCDPLP.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' An end date of 25.09 seen on 18.09 gives 7 days.
                                            Dim WarningLength27 As TimeSpan = dw.Subtract(Today)
                                            ' Same identifiers as the expired text, with the days
                                            ' left appended.
                                            nodeAuto.Nodes.Add("copie_conforma_notificare" & CopieConformaID.ToString, "Copia conformă seria " & CopieConformaSeria.ToString & " numărul " & CopieConformaNr.ToString & ", pentru '" & TipCopieConformaL.ToString & "',  va expira pe data de " & Format(ValPanaCopiiCDPLP, "dd.MM.yyyy") & "! Mai sunt " & WarningLength27.Days.ToString & " zile până expiră!", 7, 7)
                                            nodeAuto.Nodes.Item("copie_conforma_notificare" & CopieConformaID.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per copy in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed on the success path.
                    drCopiiCDPLP.Close()
                Catch exCopiiCDPLP As Exception
                    If bParamStart Then
                        ' The caption names the conformity copies.
                        LogIt("Eroare 'copii conforme': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCopiiCDPLP.Source & vbCrLf & "Mesaj: " & exCopiiCDPLP.Message)
                    Else
                        MsgBox("Eroare 'copii conforme': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exCopiiCDPLP.Source & vbCrLf & "Mesaj: " & exCopiiCDPLP.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Progress call after the conformity copy section.
                GetSecundeRamase(CurrTime)

                'Verificari metrologice
                Dim ItemVM As New TreeNode(VehicleName, 2, 2)
                ' Verificări metrologice: rows with VerificareExecutata set are skipped, and the
                ' equipment name goes into the text.
                conNotificari = New SqlConnection(ConStrNotificari)

                ' The metrological check section opens its own connection.
                Try
                    conNotificari.Open()
                    cmdNotificari = conNotificari.CreateCommand
                    ' VerificarePlanificataPe is the deadline, and VerificareExecutata marks a
                    ' check as done.
                    cmdNotificari.CommandText = "SELECT VerificareMetrologicaID, Echipament, VerificarePlanificataPe, NotificareInAvans, VerificareExecutata FROM Inspectii_VerificariMetrologice WHERE MainID=@MainID"
                    ' Parameter bound to the current MainID.
                    cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                    ' Reader for the metrological checks of this vehicle.
                    Dim drVM As SqlDataReader = cmdNotificari.ExecuteReader
                    ' One pass per planned check. VerificareMetrologicaID keys its nodes.
                    While drVM.Read
                        Dim VM_Id As Object = drVM.Item("VerificareMetrologicaID")
                        Dim VM_Echipament As Object = drVM.Item("Echipament")
                        Dim VM_Planificat As Object = drVM.Item("VerificarePlanificataPe")
                        Dim VM_Ntfy As Object = drVM.Item("NotificareInAvans")
                        Dim VM_Executat As Object = drVM.Item("VerificareExecutata")
                        ' The planned date must convert even for a completed check.
                        dw = VM_Planificat
                        ' A completed check is skipped.
                        If Not CBool(VM_Executat) Then
                            ' A pending check whose date has passed gives a red node.
                            If compareDates(dw, Today) = DateCompareType.Passed Then
                                ' Image index 25 is used only here, and the equipment name is
                                ' quoted in the text.
                                nodeAuto.Nodes.Add("VM_depasita" & VM_Id.ToString, "Data la care a fost planificată verificarea metrologică (" & Format(VM_Planificat, "dd.MM.yyyy") & ") a echipamentului '" & VM_Echipament.ToString & "' a fost depăşită!", 25, 25)
                                nodeAuto.Nodes.Item("VM_depasita" & VM_Id.ToString).ForeColor = Color.Red
                                ' One overdue check adds one.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            Else
                                ' The box holds back warnings for pending checks.
                                If Me.chkDoarAlerteDepasite.CheckState = CheckState.Unchecked Then
                                    If VM_Ntfy.ToString <> "0" Then
                                        ' A planned date of 08.04 with 8 days' notice tests 31.03.
                                        If compareDates(dw.AddDays(-1 * CInt(VM_Ntfy.ToString) - 1), Today) = DateCompareType.Passed Then
                                            ' A planned date of 08.04 seen on 05.04 gives 3 days.
                                            Dim WarningLength28 As TimeSpan = dw.Subtract(Today)
                                            ' The warning puts the equipment name before the
                                            ' planned date.
                                            nodeAuto.Nodes.Add("VM_notificare" & VM_Id.ToString, "Verificarea metrologică a echipamentului '" & VM_Echipament.ToString & "' planificată pe data de " & Format(VM_Planificat, "dd.MM.yyyy") & " se află în perioada de notificare! Mai sunt " & WarningLength28.Days.ToString & " zile!", 25, 25)
                                            nodeAuto.Nodes.Item("VM_notificare" & VM_Id.ToString).ForeColor = Color.DarkOrange
                                            ' Counted once per pending check in its window.
                                            nAuto_AlerteInPerioadaNotificare = nAuto_AlerteInPerioadaNotificare + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ' Reader closed before the Finally.
                    drVM.Close()
                Catch exMetr As Exception
                    If bParamStart Then
                        ' The caption names the metrological checks.
                        LogIt("Eroare 'verificări metrologice': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exMetr.Source & vbCrLf & "Mesaj: " & exMetr.Message)
                    Else
                        MsgBox("Eroare 'verificări metrologice': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exMetr.Source & vbCrLf & "Mesaj: " & exMetr.Message, MsgBoxStyle.Exclamation, "autoMinder")
                    End If
                Finally
                    ' Connection released on both paths.
                    conNotificari.Close()
                    conNotificari.Dispose()
                End Try
                ' Twenty-eighth progress call. It runs before the Service test, so it is made
                ' whatever the vehicle's Status.
                GetSecundeRamase(CurrTime)
                'Dacă autovehiculul este În SERVICE, se va face afișarea perioadei de imobilizare:

                If drAutovehicule.Item("Status").ToString = "Service" Then
                    ' Runs only for a vehicle whose Status text is exactly "Service". Every
                    ' transfer row of the vehicle is tested, not only the latest one. There is no
                    ' notice window, so only overdue stays are reported, whatever the state of the
                    ' filter box.
                    Dim nodeServ As New TreeNode(VehicleName, 2, 2)
                    ' A connection opened only for Service vehicles. With DoarAutoActive set, the
                    ' vehicle query returns only rows with Status 'Activ', so this branch is
                    ' reached only when that filter is off.
                    conNotificari = New SqlConnection(ConStrNotificari)
                    ' The stay check has its own handler, so an error here does not stop the node
                    ' decision below.
                    Try
                        conNotificari.Open()
                        ' Command from the Service connection, like every other section's command.
                        cmdNotificari = conNotificari.CreateCommand
                        ' Reads all transfer rows of the vehicle, with no ORDER BY.
                        cmdNotificari.CommandText = "SELECT TransferID, NrZileImobilizare, DataTransfer FROM Istoric_Transferuri WHERE MainID=@MainID"
                        ' Parameter bound to the current MainID.
                        cmdNotificari.Parameters.AddWithValue("@MainID", drAutovehicule.Item("MainID"))
                        ' Reader for the transfer history of this vehicle.
                        Dim drTransferServ As SqlDataReader = cmdNotificari.ExecuteReader
                        ' One pass per transfer row. TransferID keys its node.
                        While drTransferServ.Read
                            Dim ID As Object = drTransferServ.Item("TransferID")
                            Dim zile As Object = drTransferServ.Item("NrZileImobilizare")
                            Dim DataTransfer As Object = drTransferServ.Item("DataTransfer")

                            ' The stay ends at DataTransfer plus NrZileImobilizare days, so 01.03
                            ' plus 10 gives 11.03. Unlike the other checks, this one compares with
                            ' Now, time of day included. NrZileImobilizare goes through CDbl, so
                            ' fractional days shift the end by hours. A NULL in either column throws.
                            If compareDates(CDate(DataTransfer).AddDays(CDbl(zile)), Now) = DateCompareType.Passed Then
                                ' The message carries no dates, so several overdue transfer rows
                                ' produce identical texts under the vehicle node.
                                nodeAuto.Nodes.Add("imobilizare_depasita" & ID.ToString, "Perioada de imobilizare în service a fost depăşită!", 27, 27)
                                ' Red, like every other overdue item.
                                nodeAuto.Nodes.Item("imobilizare_depasita" & ID.ToString).ForeColor = Color.Red
                                ' Adds to the overdue total. There is no notice counterpart for
                                ' stays.
                                nAuto_AlerteExpirate = nAuto_AlerteExpirate + 1
                            End If

                        End While
                        ' Reader closed on the success path.
                        drTransferServ.Close()
                    Catch exTransf1 As Exception
                        If bParamStart Then
                            ' The caption names the Service stays.
                            LogIt("Eroare 'imobilizări service': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exTransf1.Source & vbCrLf & "Mesaj: " & exTransf1.Message)
                        Else
                            MsgBox("Eroare 'imobilizări service': " & vbCrLf & vbCrLf & VehicleName & vbCrLf & vbCrLf & exTransf1.Source & vbCrLf & "Mesaj: " & exTransf1.Message, MsgBoxStyle.Exclamation, "autoMinder")
                        End If
                    Finally
                        ' Connection released on both paths.
                        conNotificari.Close()
                        conNotificari.Dispose()
                    End Try
                End If

                ' The 29th and last progress call for this vehicle.
                GetSecundeRamase(CurrTime)
                'Adăugarea Autoturismului În colecție se va face doar dacă conține cel puțin un avertisment:
                If nodeAuto.Nodes.Count <> 0 Then
                    ' Vehicles with no overdue or upcoming items are left out of the tree.
                    tvAutovehicule.Nodes.Add(nodeAuto)
                End If
                ' Called whether or not the node was added, so vehicles in the tree show their
                ' alerts already expanded.
                nodeAuto.Expand()
            End While
        Catch exAuto As Exception
            ' Reached for errors outside the per-section handlers, such as the vehicle reader or
            ' the odometer fallback. The remaining vehicles are not scanned, but those already
            ' added stay in the tree.
            If bParamStart Then
                ' The vehicle name is declared inside the loop, so this outer entry cannot name
                ' the vehicle that failed.
                LogIt("Eroare: " & vbCrLf & vbCrLf & "Sursă: " & exAuto.Source & vbCrLf & "Mesaj: " & exAuto.Message)
            Else
                ' The title and icon match the section boxes, but the caption has no section name.
                MsgBox("Eroare: " & vbCrLf & vbCrLf & "Sursă: " & exAuto.Source & vbCrLf & "Mesaj: " & exAuto.Message, MsgBoxStyle.Exclamation, "autoMinder")
            End If
        Finally
            ' After a normal run this is the last section's connection, already closed and
            ' disposed. Closing again is allowed and does nothing.
            conNotificari.Close()
            ' Disposing a second time has no further effect on an already disposed connection.
            conNotificari.Dispose()
            ' Closing the vehicle connection also ends drAutovehicule, which has no Close call of
            ' its own in this method.
            conAutovehicule.Close()
            ' Releases the vehicle connection whether the loop ended normally or through the outer
            ' Catch.
            conAutovehicule.Dispose()
            ' Disposes only the command held last. The section commands before it were tied to
            ' connections already disposed.
            cmdNotificari.Dispose()
        End Try
        ' Runs after the Try whether or not it caught an error, so the progress bar and countdown
        ' label are hidden and the filter box comes back.
        pbNotificari.Visible = False
        ' The filter box comes back only after the scan, so its state cannot change while items
        ' are being tested.
        chkDoarAlerteDepasite.Visible = True
        ' Hidden together with the progress bar shown at the start.
        lblSecundeRamase.Visible = False
        ' Selects the first vehicle when at least one has alerts; with an empty tree nothing is
        ' selected.
        If tvAutovehicule.Nodes.Count <> 0 Then tvAutovehicule.SelectedNode = tvAutovehicule.Nodes(0)
        ' Ends the wait cursor set at the start of the method.
        Me.Cursor = Cursors.Arrow
    End Sub
#End Region

End Class
