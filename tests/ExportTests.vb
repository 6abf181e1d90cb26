Imports System.Xml.Linq
Imports autoMinder.Agent

<Collection("UI")>
Public Class ExportTests
    Inherits ProgramTest

    <Fact>
    Public Sub SpreadsheetExportKeepsAmpersandsAndAngleBrackets()
        Dim file As String = Path.Combine(TestEnv.NewFolder(), "export.xml")
        Ui.Run(Sub()
                   Using grid As New DataGridView()
                       ' Both the header and the cell contain '&', and the cell also has '<' and
                       ' '>'. The export must escape them for the file to load as XML at all.
                       grid.Columns.Add("Firma", "Firmă & asociați")
                       grid.Rows.Add("Popescu & Fiii <SRL>")
                       General.ExportXML(file, grid)
                   End Using
               End Sub)
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        ' Header Data comes first and then the cell, so Take(2) compares exactly these two.
        ' XElement.Value returns unescaped text, so the values should match the originals
        ' character for character.
        Assert.Equal({"Firmă & asociați", "Popescu & Fiii <SRL>"}, XDocument.Load(file).Descendants(ss + "Data").Select(Function(d) d.Value).Take(2))
    End Sub
End Class
