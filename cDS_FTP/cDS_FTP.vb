' cDS_FTP: uploads one file (pPfad, pDateiname) to pZielPfad on an FTP/FTPS server (FtpWebRequest)
' or, with pSFTP, on an SFTP server (SSH.NET).
Imports System.IO
Imports System.Net

Public Class cDS_FTP
    Public Property pServer As String
    ''' <summary>0 takes the protocol's port: 22 with pSFTP, else 21.</summary>
    Public Property pPort As Integer
    Public Property pSSL As Boolean
    Public Property pSFTP As Boolean
    Public Property pModusAktiv As Boolean
    Public Property pBinaer As Boolean = True
    Public Property pBenutzername As String = "anonymous"
    Public Property pPasswort As String = ""
    Public Property pZielPfad As String = ""
    ''' <summary>False sends without the system's proxy.</summary>
    Public Property pProxy As Boolean
    Public Property pPfad As String
    Public Property pDateiname As String

    ''' <summary>Uploads the file and returns when it is on the server; failures throw.</summary>
    Public Sub SendSync()
        Dim sFile As String = Path.Combine(pPfad, pDateiname)
        Dim sZiel As String = (pZielPfad & "").Trim("/"c, "\"c)
        If sZiel <> "" Then sZiel &= "/"
        If pSFTP Then
            Using client As New Renci.SshNet.SftpClient(pServer, If(pPort = 0, 22, pPort), pBenutzername, pPasswort), fs As FileStream = File.OpenRead(sFile)
                client.Connect()
                client.UploadFile(fs, sZiel & pDateiname)
            End Using
            Return
        End If
        Dim req As FtpWebRequest = CType(WebRequest.Create("ftp://" & pServer & ":" & If(pPort = 0, 21, pPort) & "/" & sZiel & pDateiname), FtpWebRequest)
        req.Method = WebRequestMethods.Ftp.UploadFile
        req.Credentials = New NetworkCredential(pBenutzername, pPasswort)
        req.EnableSsl = pSSL
        req.UsePassive = Not pModusAktiv
        req.UseBinary = pBinaer
        If Not pProxy Then req.Proxy = Nothing
        Using rs As Stream = req.GetRequestStream()
            Dim data As Byte() = File.ReadAllBytes(sFile)
            rs.Write(data, 0, data.Length)
        End Using
        req.GetResponse().Close()
    End Sub
End Class
