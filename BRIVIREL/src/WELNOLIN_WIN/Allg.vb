Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace WELNOLIN_WIN
''' <summary>Allgemeine Hilfsfunktionen: 3DES-Verschlüsselung von Einträgen, Schreibrechte.</summary>
Public Class Allg
    ''' <summary>Verschlüsselt sText mit 3DES (Schlüssel = MD5 von sKey), Rückgabe als Base64.</summary>
    Public Shared Function cryptStringWith3Des(ByVal sText As String, ByVal sKey As String) As String
        ' The text is encoded as UTF-8 before encryption, and the Base64 result is what
        ' deCryptStringWith3Des expects back with the same sKey.
        Dim b As Byte() = Encoding.UTF8.GetBytes(sText)
        Return Convert.ToBase64String(TripleDes(sKey).CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
    End Function

    ''' <summary>
    ''' Reverses cryptStringWith3Des: Base64 decode, decrypt with the key derived from sKey, then
    ''' UTF-8 decode. Text that is not valid Base64 throws FormatException.
    ''' </summary>
    Public Shared Function deCryptStringWith3Des(ByVal sText As String, ByVal sKey As String) As String
        Dim b As Byte() = Convert.FromBase64String(sText)
        Return Encoding.UTF8.GetString(TripleDes(sKey).CreateDecryptor().TransformFinalBlock(b, 0, b.Length))
    End Function

    Private Shared Function TripleDes(ByVal sKey As String) As TripleDESCryptoServiceProvider
        Using md5 As New MD5CryptoServiceProvider
            ' The 16-byte MD5 hash of sKey becomes the key. ECB uses no IV, so the same text and
            ' key always give the same output.
            Return New TripleDESCryptoServiceProvider With {.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(sKey)), .Mode = CipherMode.ECB}
        End Using
    End Function

    ''' <summary>True, wenn die Datei zum Schreiben geöffnet werden kann.</summary>
    Public Shared Function check_Rights(ByVal sFile As String) As Boolean
        Try
            ' FileMode.Open with write access leaves the content untouched, and a missing file
            ' fails as well, so it yields False.
            Using fs As New FileStream(sFile, FileMode.Open, FileAccess.Write)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
