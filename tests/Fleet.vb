''' <summary>
''' A small fleet, dated from today, with one overdue (red) and one upcoming (dark orange) alert in
''' each category: vehicles, machinery, employees, licences, contracts and trailers.
''' </summary>
Public Module Fleet
    Public Function Day(offset As Integer) As Date
        Return Date.Today.AddDays(offset)
    End Function

    Public Sub Insert(db As SqlServerStandIn)
        ' Dacia (active): RCA expired 5 days ago, RCA expiring in 5 days with 10 days' notice.
        ' Ford (inactive): registration certificate expiring in 20 days with 30 days' notice.
        Vehicle(db, 1, "Activ", "B-01-AAA", "Dacia", "Logan", "Ion Popescu")
        Vehicle(db, 2, "Inactiv", "B-02-BBB", "Ford", "Transit", "Ana Ionescu")
        db.Exec("UPDATE MainTable SET ChkDataExpirareCertInmatriculare = 1, DataExpirareCertificatInmatriculare = @p0, NotificareInAvansExpirareCertificatInmatriculare = 30 WHERE MainID = 2", Day(20))
        db.Exec("INSERT INTO Asigurari_RCA VALUES (1, 1, 'Allianz', @p0, @p1, 10, 'RCA-1', 0)", Day(-370), Day(-5))
        db.Exec("INSERT INTO Asigurari_RCA VALUES (2, 1, 'Omniasig', @p0, @p1, 10, 'RCA-2', 0)", Day(-360), Day(5))
        ' Employees: Ion (active) with an expired identity card, Ana (inactive) with one expiring.
        Employee(db, 1, "Activ", "Cluj", "Ion Popescu", Day(-14), "ion@example.com")
        Employee(db, 2, "Inactiv", "Iasi", "Ana Ionescu", Day(10), Nothing)
        ' Machinery: an insurance expired 3 days ago and one expiring in 4 days.
        db.Exec("INSERT INTO Utilaje VALUES (1, 'Caterpillar', '320', 'CAT-320', 1200, 0)")
        db.Exec("INSERT INTO Utilaje_Asigurari VALUES (1, 1, 'CASCO utilaj', 'Groupama', @p0, @p1, 10, 'U-1', 0)", Day(-368), Day(-3))
        db.Exec("INSERT INTO Utilaje_Asigurari VALUES (2, 1, 'RCA utilaj', 'Groupama', @p0, @p1, 10, 'U-2', 0)", Day(-361), Day(4))
        db.Exec("INSERT INTO Administrare_Licente VALUES (1, 'Licenta transport', 'Firma SRL', 'LT', '100', @p0, @p1, 30, 0)", Day(-1800), Day(16))
        db.Exec("INSERT INTO Administrare_Contracte VALUES (1, 'C-7', @p0, 'Petrom', @p1, 10, 0)", Day(-700), Day(-2))
        db.Exec("INSERT INTO Remorci VALUES (1, 'B-99-REM')")
        db.Exec("INSERT INTO RemorciDetalii VALUES (1, 1, 0, @p0, @p1, 10, NULL, NULL, NULL, 10, 'RAR', @p0, @p2, 10, 'Allianz', 'R-1', @p0, @p2, 10)", Day(-2000), Day(-1), Day(200))
    End Sub

    ''' <summary>Renault (active) with an RCA expired 5 days ago, whose driver's address is mistyped.</summary>
    Public Sub VehicleWithMistypedDriverAddress(db As SqlServerStandIn)
        Vehicle(db, 3, "Activ", "B-03-CCC", "Renault", "Master", "Dan Pop")
        Employee(db, 3, "Activ", "Cluj", "Dan Pop", Day(100), "dan.example.com")
        db.Exec("INSERT INTO Asigurari_RCA VALUES (3, 3, 'Allianz', @p0, @p1, 10, 'RCA-3', 0)", Day(-370), Day(-5))
    End Sub

    Public Sub Vehicle(db As SqlServerStandIn, id As Integer, status As String, plate As String, make As String, model As String, driver As String)
        db.Exec("INSERT INTO MainTable VALUES (@p0, @p1, @p2, @p3, @p4, 100000, 0, 10000, 0, NULL, 0, 0, NULL, NULL, 0, @p5)", id, status, plate, make, model, driver)
    End Sub

    Public Sub Employee(db As SqlServerStandIn, id As Integer, status As String, place As String, name As String, cardExpires As Date, email As String)
        db.Exec("INSERT INTO Angajati_ListaAngajati VALUES (@p0, @p1, @p2, @p3, 'Sofer', @p0, 'CJ', '123456', '1800101', @p4, 1, @p5, 30, 0, NULL, NULL, NULL, NULL, NULL, @p6)",
                id, status, place, name, Day(-3650), cardExpires, email)
    End Sub

    Public Sub User(db As SqlServerStandIn, id As Integer, name As String, password As String, type As String, mustChange As Boolean)
        db.Exec("INSERT INTO Utilizatori VALUES (@p0, @p1, @p2, @p3, @p4)", id, name, autoMinder.Agent.RC4.Encrypt(password, "ENCRYPTION_KEY_PLACEHOLDER"), type, mustChange)
    End Sub
End Module
