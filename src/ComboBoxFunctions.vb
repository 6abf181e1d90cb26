Imports System.Data.SqlClient

''' <summary>
''' Fills the contact combo boxes of the e-mail forms with the names and e-mail addresses of the
''' employees in Angajati_ListaAngajati, and draws their items. Each box gets its own view of the
''' rows, so choosing in one box does not move the other; every item is a DataRowView with the
''' columns NumePrenume and Email.
''' </summary>
Module ComboBoxFunctions

	Private Function GetContacte() As DataView

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As New SqlConnection(ConnString)
		Dim SQLda As New SqlDataAdapter("SELECT NumePrenume, Email FROM Angajati_ListaAngajati ORDER BY NumePrenume", SQLConn)
		Dim dtContacte As New DataTable

		Try
			SQLda.Fill(dtContacte)
			GetContacte = New DataView(dtContacte)
		Catch ex As Exception
			MsgBox("Eroare (GetContacte): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message,
				   MsgBoxStyle.Exclamation, "autoMinder")
			GetContacte = Nothing
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLda.Dispose()
		End Try

	End Function

	Private Sub Populeaza(ByVal cb As ComboBox, ByVal sCamp As String)
		Dim dvContacte As DataView = GetContacte()
		If dvContacte Is Nothing Then Exit Sub
		cb.DrawMode = DrawMode.OwnerDrawFixed
		cb.DisplayMember = sCamp
		cb.DataSource = dvContacte
	End Sub

	Public Sub PopuleazaComboBoxCuContacte(ByVal cbNume As ComboBox, ByVal cbEmail As ComboBox)
		Populeaza(cbNume, "NumePrenume")
	End Sub

	Public Sub PopuleazaComboBoxCuEmail(ByVal cbEmail As ComboBox, ByVal cbNume As ComboBox)
		Populeaza(cbEmail, "Email")
	End Sub

	Private Sub DeseneazaContact(ByVal sender As Object, ByVal e As DrawItemEventArgs, ByVal sCamp As String, ByVal sCampSecundar As String)
		If e.Index = -1 Then Exit Sub
		Dim row As DataRowView = sender.Items(e.Index)
		e.DrawBackground()
		Using brText As New SolidBrush(e.ForeColor)
			e.Graphics.DrawString(row.Item(sCamp).ToString & " (" & row.Item(sCampSecundar).ToString & ")", sender.Font, brText, e.Bounds)
		End Using
		e.DrawFocusRectangle()
	End Sub

	Public Sub cbDrawItemNumeEmail(ByVal sender As Object, ByVal e As DrawItemEventArgs)
		DeseneazaContact(sender, e, "NumePrenume", "Email")
	End Sub

	Public Sub cbDrawItemEmailNume(ByVal sender As Object, ByVal e As DrawItemEventArgs)
		DeseneazaContact(sender, e, "Email", "NumePrenume")
	End Sub

End Module
