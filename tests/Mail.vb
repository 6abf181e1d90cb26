Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Reads a message as the mailbox stores it: headers, and the body decoded from base64 or quoted-printable.</summary>
Public Module Mail
    ''' <summary>
    ''' The text is split at the first blank line written as LF LF, so CRLF headers are not
    ''' expected; with no blank line IndexOf gives -1 and Substring throws.
    ''' </summary>
    Public Function Text(raw As String) As String
        Dim split As Integer = raw.IndexOf(vbLf & vbLf)
        Dim headers As String = raw.Substring(0, split), body As String = raw.Substring(split + 2)
        If Regex.IsMatch(headers, "Content-Transfer-Encoding: base64", RegexOptions.IgnoreCase) Then
            body = Encoding.UTF8.GetString(Convert.FromBase64String(body.Trim()))
        ElseIf Regex.IsMatch(headers, "Content-Transfer-Encoding: quoted-printable", RegexOptions.IgnoreCase) Then
            ' Soft line breaks, an "=" at a line end, go first; then each "=XX" becomes byte 0xXX,
            ' so "=C8=9B" gives bytes C8 9B, read back as UTF-8.
            Dim bytes = Encoding.ASCII.GetBytes(Regex.Replace(body, "=\r?\n", ""))
            Dim decoded As New List(Of Byte)
            Dim i As Integer = 0
            While i < bytes.Length
                ' An "=" in the last two bytes has no full hex pair after it and is kept as it is.
                If bytes(i) = AscW("="c) AndAlso i + 2 < bytes.Length Then
                    decoded.Add(Convert.ToByte(Encoding.ASCII.GetString(bytes, i + 1, 2), 16))
                    i += 3
                Else
                    decoded.Add(bytes(i))
                    i += 1
                End If
            End While
            body = Encoding.UTF8.GetString(decoded.ToArray())
        End If
        Return headers & vbLf & vbLf & body
    End Function
End Module
