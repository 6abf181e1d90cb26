Imports autoMinder.Agent

<Collection("UI")>
Public Class SqlModuleTests
    Inherits ProgramTest

    <Fact>
    Public Sub SqlModuleReadsTheSchemaAndRowsThroughTheServer()
        Using db As New SqlServerStandIn()
            db.Exec("INSERT INTO MainTable (MainID, Status, NumarInmatriculare, Marca, Model) VALUES (1, 'Activ', 'B-01-AAA', 'Dacia', 'Logan')")
            db.Exec("INSERT INTO MainTable (MainID, Status, NumarInmatriculare, Marca, Model) VALUES (2, 'Vandut', 'B-02-BBB', 'Ford', 'Transit')")
            ' Exec binds "ion" to @p0 and "Administrator" to @p1; the other values are literals in
            ' the statement.
            db.Exec("INSERT INTO Utilizatori (UtilizatorID, Utilizator, Parola, TipUtilizator, SchimbaParola) VALUES (1, @p0, 'x', @p1, 0)", "ion", "Administrator")
            TestEnv.UseDatabase(db)
            Ui.Run(Sub()
                       Assert.Equal(2, SQL.GetNumarInregistrari("MainTable"))
                       Assert.Equal(1, SQL.GetNumarInregistrari("MainTable", "Status=N'Activ'"))
                       Assert.Equal("Administrator", SQL.GetSelectValue_String("SELECT TipUtilizator FROM Utilizatori WHERE Utilizator='ion'"))
                       ' A query that matches no row is expected to give an empty string rather
                       ' than Nothing or an error.
                       Assert.Equal("", SQL.GetSelectValue_String("SELECT TipUtilizator FROM Utilizatori WHERE Utilizator='nimeni'"))
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub
End Class
