Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Module RC4

    ''' <summary>
    ''' Encrypts strText with DES, using the UTF-8 bytes of the first eight characters of strEncrKey
    ''' as the key and byKey as the IV, and returns the ciphertext as Base64. A key whose UTF-8 form
    ''' is not eight bytes makes the provider throw. On any failure the exception message is
    ''' returned instead, so a caller cannot tell ciphertext from an error by type alone.
    ''' </summary>
    Public Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim inputByteArray() As Byte

        Try
            Dim byteKey() As Byte = Encoding.UTF8.GetBytes(Left(strEncrKey, 8))
            inputByteArray = Encoding.UTF8.GetBytes(strText)
            Dim des As New DESCryptoServiceProvider
            Dim ms As New System.IO.MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(byteKey, byKey), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock pads and writes the last block into ms; without it the output would
            ' miss its final block.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray)
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Reverses Encrypt and needs the same first eight key characters. Bad Base64, a wrong key
    ''' (which usually fails on padding) or any other error all yield an empty string.
    ''' </summary>
    Public Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim byKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim inputByteArray(strText.Length) As Byte

        Try
            Dim byteKey() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))
            Dim des As New DESCryptoServiceProvider
            inputByteArray = Convert.FromBase64String(strText)
            Dim ms As New System.IO.MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(byteKey, byKey), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Return encoding.GetString(ms.ToArray)
        Catch ex As Exception
            Return ""
        End Try

    End Function

End Module
