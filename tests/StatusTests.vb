Imports autoMinder.Agent

<Collection("UI")>
Public Class StatusTests
    Inherits ProgramTest

    ''' <summary>The alerts under each top node of a tree, as "colour: text".</summary>
    Private Shared Function Alerts(tree As TreeView) As List(Of String)
        ' Only the second level is read, since each top node holds its alerts as children: a red
        ' child "X" under "Dacia Logan (B-01-AAA)" becomes "Red: Dacia Logan (B-01-AAA) / X".
        ' ForeColor.Name gives the colour's name, such as Red or DarkOrange.
        Return tree.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)) _
                   .Select(Function(a) a.ForeColor.Name & ": " & a.Parent.Text & " / " & a.Text).ToList()
    End Function

    <Fact>
    Public Sub StatusWindowListsEachCategoryInRedAndDarkOrangeWithTheCounts()
        Using db As New SqlServerStandIn()
            ' Fleet.Insert fills every category, and all the counts and texts below depend on its
            ' rows.
            Fleet.Insert(db)
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Dim f As frmStatus = Program.frmStatus
                       Dim vehicles = Alerts(f.tvAutovehicule)
                       Assert.Equal(3, vehicles.Count)
                       ' Expired alerts come first, in red; those still inside the notice period
                       ' follow in dark orange and end with the days left.
                       Assert.StartsWith("Red: Dacia Logan (B-01-AAA) / Polița de asigurări 'RCA' - numărul RCA-1", vehicles(0))
                       Assert.StartsWith("DarkOrange: Dacia Logan (B-01-AAA) / Polița de asigurări 'RCA' - numărul RCA-2", vehicles(1))
                       Assert.EndsWith("Mai sunt 5 zile până expiră!", vehicles(1))
                       Assert.StartsWith("DarkOrange: Ford Transit (B-02-BBB) / Certificatul de înmatriculare va expira", vehicles(2))
                       Assert.Equal({"Red", "DarkOrange"}, Alerts(f.tvUtilaje).Select(Function(a) a.Split(":"c)(0)))
                       ' The employee tree has two top nodes, but only the first one's alert is
                       ' checked.
                       Assert.Equal(2, f.tvAngajati.Nodes.Count)
                       Assert.StartsWith("Red: Ion Popescu (Cluj)", Alerts(f.tvAngajati)(0))
                       Assert.Matches("^DarkOrange: Firma SRL / Licen.a 'Licenta transport'.* Mai sunt 16 zile", Alerts(f.tvLicente).Single())
                       Assert.StartsWith("Red: ", Alerts(f.tvContracte).Single())
                       Assert.StartsWith("Red: Remorca  'B-99-REM' / Certificatul de înmatriculare", Alerts(f.tvRemorci).Single())
                       Assert.Contains("• Autovehicule: 1 / 2" & vbCrLf & "• Utilaje: 1 / 1" & vbCrLf & "• Angajați: 1 / 3" & vbCrLf & "• Licențe: 0 / 1" & vbCrLf & "• Contracte: 1 / 0" & vbCrLf & "• Remorci: 1 / 0", f.NotifyIcon1.BalloonTipText)
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' Every connection the check-up opened was closed: none is left once the pool lets go.
            SqlClient.SqlConnection.ClearAllPools()
            Assert.Equal(0, db.OpenConnections())
        End Using
    End Sub

    <Fact>
    Public Sub FiltersNarrowTheLists()
        Using db As New SqlServerStandIn()
            Fleet.Insert(db)
            ' Saved before the login, so the status window starts with one vehicle node only.
            TestEnv.Settings().SaveSetting("DoarAutoActive", "True")
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Dim f As frmStatus = Program.frmStatus
                       Assert.Equal({"Dacia Logan (B-01-AAA)"}, f.tvAutovehicule.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))

                       ' With this box ticked only expired alerts remain, so every alert in both
                       ' trees is red, two in all.
                       f.chkDoarAlerteDepasite.Checked = True
                       Assert.All(Alerts(f.tvAutovehicule).Concat(Alerts(f.tvUtilaje)), Sub(a) Assert.StartsWith("Red: ", a))
                       Assert.Equal(2, Alerts(f.tvAutovehicule).Count + Alerts(f.tvUtilaje).Count)

                       ' The employees' active-only checkbox sits in the status strip as its only
                       ' ToolStripControlHost, so it is reached by type rather than by name.
                       Dim activeOnly As CheckBox = f.StatusStrip1.Items.OfType(Of ToolStripControlHost).Single().Control
                       activeOnly.Checked = True
                       Assert.Equal("Ion Popescu (Cluj) - Sofer - nr. marcă: 1 - CNP:1800101", f.tvAngajati.Nodes.Cast(Of TreeNode).Single().Text)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TrayHidesRestoresRechecksAndExits()
        Using db As New SqlServerStandIn()
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Dim f As frmStatus = Program.frmStatus
                       Assert.Empty(f.tvAutovehicule.Nodes)
                       ' Minimising is expected to hide the window; Pump lets the resize handling
                       ' run before Visible is checked.
                       f.WindowState = FormWindowState.Minimized
                       Ui.Pump(500)
                       Assert.False(f.Visible)
                       ' Under Mono the window, hidden while minimised, stays unmapped when shown again;
                       ' the handler's restore to Normal is what can be seen here.
                       f.ToolStripMenuItem2.PerformClick()
                       Ui.Pump(500)
                       Assert.Equal(FormWindowState.Normal, f.WindowState)
                   End Sub)
            ' The rows arrive while the status window is already open, so only the recheck menu
            ' item can bring them into the trees.
            Fleet.Insert(db)
            Ui.Run(Sub()
                       Dim f As frmStatus = Program.frmStatus
                       f.StatusAlerteAutoMinderToolStripMenuItem.PerformClick()
                       Assert.Equal(2, f.tvAutovehicule.Nodes.Count)
                       Assert.Equal(1, f.tvUtilaje.Nodes.Count)
                       ' The exit item is expected to dispose the status window and leave no login
                       ' window open.
                       f.IeșireToolStripMenuItem.PerformClick()
                       Assert.True(f.IsDisposed)
                       Assert.Empty(Application.OpenForms.OfType(Of frmLogin))
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AServiceStayIsOverdueOnlyOnceItsDaysHavePassed()
        Using db As New SqlServerStandIn()
            Fleet.Vehicle(db, 1, "Service", "B-03-SRV", "Iveco", "Daily", "Ion Popescu")
            Fleet.Vehicle(db, 2, "Service", "B-04-SRV", "MAN", "TGX", "Ana Ionescu")
            ' The two rows differ only in their date, 30 days back against one day back, and only
            ' the first vehicle is expected to show as overdue.
            db.Exec("INSERT INTO Istoric_Transferuri VALUES (1, 1, 10, @p0)", Fleet.Day(-30))
            db.Exec("INSERT INTO Istoric_Transferuri VALUES (2, 2, 10, @p0)", Fleet.Day(-1))
            Ui.Run(Sub()
                       TestEnv.LogIn(db.Server, "admin", "admin")
                       Assert.Equal({"Red: Iveco Daily (B-03-SRV) / Perioada de imobilizare în service a fost depăşită!"}, Alerts(Program.frmStatus.tvAutovehicule))
                   End Sub)
        End Using
    End Sub
End Class
