' Keeps program-wide state in public module fields, which every form reads and writes directly,
' and provides UI, date, export and logging helpers built on that state. The fields start empty,
' zero or False, and the module itself only declares them, so other code must fill them before
' they are used. The two flash routines briefly recolour a control to draw the eye. The three
' export routines each write a DataGridView to a new file and then report the row count in a
' message box. LogIt appends timestamped lines to a text file beside the executable.
Option Explicit On

Imports System.IO

Public Module General
    ''' <summary>
    ''' These are module-level so every form sees the same value; the empty-string default means
    ''' nothing has been set yet.
    ''' </summary>
    Public sUtilizatorCurent As String = ""
    Public sTipUtilizator As String = ""
    Public sListaLocatii As String = ""

    ''' <summary>
    ''' Counters come in pairs per category, one for expired items and one for items inside the
    ''' notification period; nothing in this module updates them.
    ''' </summary>
    Public nAuto_AlerteExpirate As Integer = 0
    Public nAuto_AlerteInPerioadaNotificare As Integer = 0
    Public nUtilaje_AlerteExpirate As Integer = 0
    Public nUtilaje_AlerteInPerioadaNotificare As Integer = 0
    Public nAngajati_AlerteExpirate As Integer = 0
    Public nAngajati_AlerteInPerioadaNotificare As Integer = 0
    Public nLicente_AlerteExpirate As Integer = 0
    Public nLicente_AlerteInPerioadaNotificare As Integer = 0
    Public nContracte_AlerteExpirate As Integer = 0
    Public nContracte_AlerteInPerioadaNotificare As Integer = 0
    Public nRemorci_AlerteExpirate As Integer = 0
    Public nRemorci_AlerteInPerioadaNotificare As Integer = 0

    ''' <summary>
    ''' LogIt writes whether or not this flag is set, so any check against it must happen in the
    ''' caller.
    ''' </summary>
    Public bFolosesteLOG As Boolean = False

    Public bParamStart As Boolean = False

    Public sTipNotificari As String = ""
    Public sModTrimitereNotificari As String = ""

    ''' <summary>
    ''' All connection and mail settings are plain strings; sSMTPPort included, so code that uses it
    ''' must convert it to a number.
    ''' </summary>
    Public sServer As String = ""
    Public sDatabase As String = ""
    Public connString As String = ""
    Public sUsername As String = ""
    Public sPassword As String = ""
    Public sFROM_Name As String = ""
    Public sFROM_Email As String = ""
    Public sCC_Name As String = ""
    Public sCC_Email As String = ""
    Public sSMTPHost As String = ""
    Public sSMTPPort As String = ""
    ''asta cu autentificare e nou
    Public bAuthSMTP As Boolean = False
    ''' <summary>
    ''' Kept separate from bAuthSMTP, so authentication and SSL can be switched independently.
    ''' </summary>
    Public bSMTPServerSSLAuthenitification As Boolean = False
    Public sSMTPUser As String = ""
    Public sSMTPPass As String = ""

    ''' <summary>
    ''' The flag and its name/email pair are read elsewhere; this module only holds them.
    ''' </summary>
    Public bOnlyOne As Boolean = False
    Public sOnlyOne_Name As String = ""
    Public sOnlyOne_Email As String = ""

    ''' <summary>
    ''' Produces orange, default, orange, default, each phase held about 200 ms, so the call blocks
    ''' for roughly 600 ms. DoEvents keeps the window painting and processing input meanwhile, so
    ''' other event handlers can run before this returns. Color.Empty restores the control's default
    ''' back colour rather than any custom colour it had before.
    ''' </summary>
    Sub FlashTextBox(theTextBox As TextBox)

        theTextBox.BackColor = Color.Orange
        ' The loop ends on the first check after the deadline, so each phase lasts at least 200
        ' ms, longer if DoEvents is slow.
        Dim dtSfarsit As Date = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theTextBox.BackColor = Color.Empty
        dtSfarsit = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theTextBox.BackColor = Color.Orange
        dtSfarsit = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theTextBox.BackColor = Color.Empty

    End Sub

    ''' <summary>
    ''' Same timing and colour sequence as FlashTextBox; change both together to keep the two
    ''' controls consistent.
    ''' </summary>
    Sub FlashComboBox(theComboBox As ComboBox)

        theComboBox.BackColor = Color.Orange
        Dim dtSfarsit As Date = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theComboBox.BackColor = Color.Empty
        dtSfarsit = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theComboBox.BackColor = Color.Orange
        dtSfarsit = Now.AddMilliseconds(200)
        Do
            Application.DoEvents()
        Loop Until Now > dtSfarsit
        theComboBox.BackColor = Color.Empty

    End Sub

    ''' <summary>
    ''' The values compareDates returns.
    ''' </summary>
    Public Enum DateCompareType
        Equal = 0
        Later = 1
        Passed = 2
    End Enum

    ''' <summary>
    ''' Returns Later (1) when Date1 is later, Passed (2) when Date1 is earlier and Equal (0) when the
    ''' dates are equal. An earlier date gives 2, not -1, so the result cannot be used as the sign of
    ''' a comparison.
    ''' </summary>
    Function compareDates(Date1 As Date, Date2 As Date) As Integer
        'date1 = data mai mare = 1
        'date1 = data mai mica = 2
        'date1 = data egala = 0
        Select Case Date1
            ' The comparison includes time of day, so two values on the same day with different
            ' times are Later or Passed, never Equal.
            Case Is > Date2
                compareDates = DateCompareType.Later
                Exit Function
            Case Is < Date2
                compareDates = DateCompareType.Passed
                Exit Function
            Case Else
                compareDates = DateCompareType.Equal
        End Select

    End Function

    ''' <summary>
    ''' Writes an XHTML page whose title is sTitluTabel, with one header row of the visible column
    ''' names and one table row per grid row. StreamWriter's default encoding is UTF-8, which
    ''' matches the meta tag.
    ''' </summary>
    Public Sub ExportaHTML(sFileName As String, dgvDataGridView As DataGridView, sTitluTabel As String)
        Using theText As StreamWriter = New StreamWriter(sFileName)

            theText.WriteLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">")
            theText.WriteLine("<html xmlns=""http://www.w3.org/1999/xhtml"">")
            theText.WriteLine("<head>")
            theText.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"">")
            theText.WriteLine("<title>" & sTitluTabel & "</title>")
            theText.WriteLine("</head>")
            theText.WriteLine("")
            theText.WriteLine("<body>")
            theText.WriteLine("<table width=""100%"" border=""1"">")

            'Scriu header-ul tabelului
            theText.WriteLine("  <tr bgcolor=""#CCCCCC"">")

            ' Columns are taken in Columns collection index order, not in the order the user may
            ' have dragged them to on screen.
            For intDGVColumn As Integer = 0 To dgvDataGridView.Columns.Count - 1
                If dgvDataGridView.Columns(intDGVColumn).Visible = True Then
                    theText.WriteLine("    <th scope=""col"">" & dgvDataGridView.Columns(intDGVColumn).HeaderText.ToString() & "</th>")
                End If

            Next

            theText.WriteLine("  </tr>")

            'Scriu continutul randurilor
            For intDataGridRow As Integer = 0 To dgvDataGridView.Rows.Count - 1
                theText.WriteLine("  <tr>")
                For intDGVColumn As Integer = 0 To dgvDataGridView.Columns.Count - 1
                    If dgvDataGridView.Columns(intDGVColumn).Visible = True Then
                        ' This visibility test must stay identical to the header loop's, or cells
                        ' would shift under the wrong headings.
                        theText.WriteLine("    <td>" & dgvDataGridView.Rows(intDataGridRow).Cells(intDGVColumn).Value.ToString() & "</td>")
                    End If
                Next

                theText.WriteLine("  </tr>")
            Next

            theText.WriteLine("  </table>")
            theText.WriteLine("<p> Document generat de autoMinder</p>")
            ' Now is written in the current culture's default date-time format.
            theText.WriteLine("<p>" & Now & "</p>")
            theText.WriteLine("</body>")

            theText.Close()

            ' The reported count is Rows.Count, the same number of rows written above.
            MsgBox("Exportul parcului auto a fost finalizat cu succes!" & vbNewLine & "Au fost exportate " & dgvDataGridView.Rows.Count.ToString & " autovehicule!", vbInformation, "autoMinder")

        End Using

    End Sub

    ''' <summary>
    ''' Writes one block per grid row, each visible column as a "Header:Value" line followed by a
    ''' blank line. With visible columns A and B and two rows the file is: title, blank, A:…, B:…,
    ''' blank, A:…, B:…, blank, footer, timestamp.
    ''' </summary>
    Public Sub ExportaTXT(sFileName As String, dgvDataGridView As DataGridView, sTitluTabel As String)
        Using theText As StreamWriter = New StreamWriter(sFileName)
            theText.WriteLine(sTitluTabel)
            theText.WriteLine("")

            For intDataGridRows As Integer = 0 To dgvDataGridView.Rows.Count - 1
                For intDGVColumn As Integer = 0 To dgvDataGridView.Columns.Count - 1
                    If dgvDataGridView.Columns(intDGVColumn).Visible = True Then
                        theText.WriteLine(dgvDataGridView.Columns(intDGVColumn).HeaderText.ToString() & ":" & dgvDataGridView.Rows(intDataGridRows).Cells(intDGVColumn).Value.ToString())
                    End If
                Next
                theText.WriteLine("")
            Next

            ' The footer comes after the last row's blank line, so it is separated from the data.
            theText.WriteLine("Document generat de autoMinder")
            theText.WriteLine(Now)

            theText.Close()

            MsgBox("Exportul parcului auto a fost finalizat cu succes!" & vbNewLine & "Au fost exportate " & dgvDataGridView.Rows.Count.ToString & " autovehicule!", vbInformation, "autoMinder")

        End Using

    End Sub

    ''' <summary>
    ''' Unlike the HTML and text exports, this writes every column, including hidden ones. Every
    ''' cell is typed String, and headers and values are escaped as XML text; an empty value is
    ''' written as an empty cell.
    ''' </summary>
    Public Sub ExportXML(sFileName As String, theDGV As DataGridView)
        ' Passing False overwrites any existing file rather than appending to it.
        Dim vFileWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sFileName, False)

        vFileWriter.Write("<?xml version=""1.0""?>")
        vFileWriter.Write("<?mso-application progid=""Excel.Sheet""?>")
        vFileWriter.Write("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet""")
        vFileWriter.Write(" xmlns:o=""urn:schemas-microsoft-com:office:office""")
        vFileWriter.Write(" xmlns:x=""urn:schemas-microsoft-com:office:excel""")
        vFileWriter.Write(" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""")
        vFileWriter.Write(" xmlns:html=""http://www.w3.org/TR/REC-html40"">")
        vFileWriter.Write(" <DocumentProperties xmlns=""urn:schemas-microsoft-com:office:office"">")
        vFileWriter.Write("  <Author>autoMinder</Author>")
        vFileWriter.Write("  <LastAuthor>autoMinder</LastAuthor>")
        vFileWriter.Write("  <Created>" & Format(Now, "yyyy-MM-dd") & "T" & Format(Now, "HH:mm:ss") & "Z</Created>")
        vFileWriter.Write("  <Version>12.00</Version>")
        vFileWriter.Write(" </DocumentProperties>")
        vFileWriter.Write(" <ExcelWorkbook xmlns=""urn:schemas-microsoft-com:office:excel"">")
        vFileWriter.Write("  <WindowHeight>10005</WindowHeight>")
        vFileWriter.Write("  <WindowWidth>10005</WindowWidth>")
        vFileWriter.Write("  <WindowTopX>120</WindowTopX>")
        vFileWriter.Write("  <WindowTopY>135</WindowTopY>")
        vFileWriter.Write("  <ProtectStructure>False</ProtectStructure>")
        vFileWriter.Write("  <ProtectWindows>False</ProtectWindows>")
        vFileWriter.Write(" </ExcelWorkbook>")
        vFileWriter.Write(" <Styles>")
        vFileWriter.Write("  <Style ss:ID=""Default"" ss:Name=""Normal"">")
        vFileWriter.Write("   <Alignment ss:Vertical=""Bottom""/>")
        vFileWriter.Write("   <Borders/>")
        vFileWriter.Write("   <Font ss:FontName=""Arial""/>")
        vFileWriter.Write("   <Interior/>")
        vFileWriter.Write("   <NumberFormat/>")
        vFileWriter.Write("   <Protection/>")
        vFileWriter.Write("  </Style>")
        ' Style s62 sets the "@" number format, which makes the spreadsheet treat values as text,
        ' so values that look like numbers or dates keep their exact characters.
        vFileWriter.Write("  <Style ss:ID=""s62"">")
        vFileWriter.Write("   <NumberFormat ss:Format=""@""/>")
        vFileWriter.Write("  </Style>")
        vFileWriter.Write(" </Styles>")
        vFileWriter.Write(" <Worksheet ss:Name=""Sheet1"">")
        vFileWriter.Write("  <Table>")
        ' The single Column element has no index, so it applies s62 to the first column only;
        ' other columns use the Default style.
        vFileWriter.Write("   <Column ss:StyleID=""s62""/>")
        ' The header row is written before any data row so it becomes the sheet's first row;
        ' whitespace between elements does not matter, which is why Write is used without line
        ' breaks.
        vFileWriter.Write("<Row>")
        For intDGVColumn As Integer = 0 To theDGV.Columns.Count - 1
            vFileWriter.Write("<Cell><Data ss:Type=""String"">" & System.Security.SecurityElement.Escape(theDGV.Columns(intDGVColumn).HeaderText) & "</Data></Cell>")
        Next
        vFileWriter.Write("</Row>")
        For intDGVRow As Integer = 0 To theDGV.Rows.Count - 1
            vFileWriter.Write("<Row>")
            For intDGVColumn As Integer = 0 To theDGV.Columns.Count - 1
                vFileWriter.Write("<Cell><Data ss:Type=""String"">" & System.Security.SecurityElement.Escape(Convert.ToString(theDGV.Rows(intDGVRow).Cells(intDGVColumn).Value)) & "</Data></Cell>")
            Next
            vFileWriter.Write("</Row>")
        Next
        vFileWriter.Write("  </Table>")
        vFileWriter.Write("<WorksheetOptions xmlns=""urn:schemas-microsoft-com:office:excel"">")
        vFileWriter.Write("   <Selected/>")
        vFileWriter.Write("   <ProtectObjects>False</ProtectObjects>")
        vFileWriter.Write("   <ProtectScenarios>False</ProtectScenarios>")
        vFileWriter.Write("  </WorksheetOptions>")
        vFileWriter.Write(" </Worksheet>")
        vFileWriter.Write("</Workbook>")

        vFileWriter.Close()

        ' The count excludes the header row, because it is the grid's Rows.Count.
        MsgBox("Au fost exportate " & theDGV.Rows.Count & " înregistrări!", vbInformation, "autoMinder")


    End Sub

    ''' <summary>
    ''' File.AppendText creates log.txt in the startup folder if it is missing. Each entry starts
    ''' with a newline, then the time as dd.MM.yyyy HH:mm:ss, ": " and the message. As a result the
    ''' file begins with an empty line and the last entry has no trailing newline.
    ''' </summary>
    Public Sub LogIt(sMesaj As String)

        Using sw As StreamWriter = File.AppendText(Application.StartupPath() & "\log.txt")

            sw.Write(vbNewLine & Format(Now, "dd.MM.yyyy HH:mm:ss") & ": " & sMesaj)
            ' Flushing here makes each entry reach the file immediately.
            sw.Flush()
            sw.Close()
        End Using

    End Sub


End Module
