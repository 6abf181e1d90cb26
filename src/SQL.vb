Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Windows.Forms

Module SQL

	Public Function GetNumarInregistrari(ByVal sTabel As String, Optional ByVal sConditie As String = "") As Integer

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		' The wait cursor is reset to Arrow separately on the success and error paths, because
		' Finally does not touch it.
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			If sConditie = "" Then
				' sTabel and sConditie are joined into the SQL text verbatim; for example
				' ("Angajati", "Activ=1") runs SELECT COUNT(*) FROM Angajati WHERE Activ=1.
				SQLcmd.CommandText = "SELECT COUNT(*) FROM " & sTabel
			Else
				SQLcmd.CommandText = "SELECT COUNT(*) FROM " & sTabel & " WHERE " & sConditie
			End If
			Dim count As Integer = CInt(SQLcmd.ExecuteScalar())
			frmStatus.Cursor = Cursors.Arrow
			Return count
		Catch ex As Exception
			' Failure returns 0 after a message box, the same value as an empty table.
			GetNumarInregistrari = 0
			frmStatus.Cursor = Cursors.Arrow
			MsgBox("Eroare (GetNumarInregistrari)" & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message,
				   MsgBoxStyle.Exclamation, "autoMinder")
		Finally
			' Finally also runs after the Return inside Try, so each call closes and disposes its
			' own connection and command.
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try

	End Function

	''' <summary>
	''' Runs any scalar query and returns the first column of the first row as text. No rows
	''' (Nothing), a NULL (DBNull) and an error all give an empty string, so callers cannot tell
	''' them apart.
	''' </summary>
	Public Function GetSelectValue_String(ByVal sSQL As String) As String

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			SQLcmd.CommandText = sSQL
			Dim TempValue As Object = SQLcmd.ExecuteScalar()
			If TempValue IsNot Nothing AndAlso TempValue.GetType IsNot GetType(DBNull) Then
				GetSelectValue_String = TempValue.ToString
			Else
				GetSelectValue_String = ""
			End If
			frmStatus.Cursor = Cursors.Arrow

		Catch ex As Exception
			frmStatus.Cursor = Cursors.Arrow
			MsgBox("Eroare (GetSelectValue_String): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message,
				   MsgBoxStyle.Exclamation, "autoMinder")
			GetSelectValue_String = ""
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try

	End Function

	''' <summary>
	''' Integer counterpart of GetSelectValue_String. IsDBNull is False for Nothing, but CInt of
	''' Nothing gives 0, so no rows also returns 0. A value that CInt cannot convert is caught and
	''' likewise returns 0 after a message box.
	''' </summary>
	Public Function GetSelectValue_Integer(ByVal sSQL As String) As Integer

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			SQLcmd.CommandText = sSQL
			Dim TempValue As Object = SQLcmd.ExecuteScalar()
			If Not IsDBNull(TempValue) Then
				GetSelectValue_Integer = CInt(TempValue)
			Else
				GetSelectValue_Integer = 0
			End If
			frmStatus.Cursor = Cursors.Arrow
		Catch ex As Exception
			frmStatus.Cursor = Cursors.Arrow
			MsgBox("Eroare (GetSelectValue_Integer): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, _
				   MsgBoxStyle.Exclamation, "autoMinder")
			GetSelectValue_Integer = 0
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try

	End Function

	''' <summary>
	''' Column and table names are concatenated, while menu and user id are passed as parameters. No
	''' matching row gives Nothing, which CBool turns into False. A NULL cell makes CBool throw,
	''' which is caught and also returns False after a message box.
	''' </summary>
	Public Function GetUserRightValue(ByVal sTabel As String, ByVal nUtilizatorID As Integer, ByVal sMeniu As String, ByVal sCamp As String) As Boolean

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			SQLcmd.CommandText = "SELECT " & sCamp & " FROM " & sTabel & " WHERE Meniu=@Meniu AND UtilizatorID=@UtilizatorID"
			' Nothing is mapped to an empty string, because a parameter with a null value is
			' treated by SqlClient as not supplied and the query fails.
			SQLcmd.Parameters.AddWithValue("@Meniu", If(sMeniu, String.Empty))
			SQLcmd.Parameters.AddWithValue("@UtilizatorID", nUtilizatorID)
			GetUserRightValue = CBool(SQLcmd.ExecuteScalar())
			frmStatus.Cursor = Cursors.Arrow
		Catch ex As Exception
			frmStatus.Cursor = Cursors.Arrow
			MsgBox("Eroare (GetUserRightValue): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, _
				   MsgBoxStyle.Exclamation, "autoMinder")
			GetUserRightValue = False
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try
	End Function

	Public Function GetDetaliuUtilizator(ByVal sNumeUtilizator As String, ByVal sDetaliu As String) As String

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			' ISNULL turns a NULL column into '', but an unknown user returns no row, and CStr of
			' Nothing is Nothing rather than "".
			SQLcmd.CommandText = "SELECT ISNULL(" & sDetaliu & ",'') FROM Utilizatori WHERE Utilizator=@Utilizator"
			SQLcmd.Parameters.AddWithValue("@Utilizator", If(sNumeUtilizator, String.Empty))
			GetDetaliuUtilizator = CStr(SQLcmd.ExecuteScalar())
			frmStatus.Cursor = Cursors.Arrow
		Catch ex As Exception
			frmStatus.Cursor = Cursors.Arrow
			MsgBox("Eroare (GetDetaliuUtilizator): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, _
				   MsgBoxStyle.Exclamation, "autoMinder")
			GetDetaliuUtilizator = ""
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try

	End Function

	'Simplu
	Public Function GetDetaliiAngajatByNume(ByVal sDetaliuAngajat As String, ByVal sNumeAngajat As String) As String

		Dim ConnString As String = My.Settings.autoMinderConnectionString
		Dim SQLConn As SqlConnection
		Dim SQLcmd As New SqlCommand
		frmStatus.Cursor = Cursors.WaitCursor

		SQLConn = New SqlConnection(ConnString)
		Try
			SQLConn.Open()
			SQLcmd = SQLConn.CreateCommand
			' Same pattern as GetDetaliuUtilizator, keyed on the NumePrenume column of
			' Angajati_ListaAngajati.
			SQLcmd.CommandText = "SELECT ISNULL(" & sDetaliuAngajat & ",'') FROM Angajati_ListaAngajati WHERE NumePrenume=@NumePrenume"
			SQLcmd.Parameters.AddWithValue("@NumePrenume", If(sNumeAngajat, String.Empty))
			GetDetaliiAngajatByNume = CStr(SQLcmd.ExecuteScalar())
			frmStatus.Cursor = Cursors.Arrow
		Catch ex As Exception
			frmStatus.Cursor = Cursors.Arrow
			' When General.bParamStart is True, the error goes to General.LogIt instead of a
			' dialog. Either way the result is an empty string.
			If General.bParamStart = True Then
				General.LogIt("Eroare (GetDetaliiAngajatByNume): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message)
			Else
				MsgBox("Eroare (GetDetaliiAngajatByNume): " & vbCrLf & "Sursă: " & ex.Source & vbCrLf & "Mesaj: " & ex.Message, _
						 MsgBoxStyle.Exclamation, "autoMinder")
			End If
			GetDetaliiAngajatByNume = ""
		Finally
			SQLConn.Close()
			SQLConn.Dispose()
			SQLcmd.Dispose()
		End Try

	End Function

End Module
