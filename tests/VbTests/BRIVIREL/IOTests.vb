Imports System.IO
Imports System.Net
Imports BRIVIREL
Imports Xunit

Namespace BRIVIRELTests
    ' IO helpers; FTP (127.0.0.1:2121) and SFTP (127.0.0.1:2222) come from .ci/setup-006.sh.
    Public Class IOTests
        Private Shared Function TempDir(Optional root As String = Nothing) As String
            ' Each call makes a fresh t006_<8 hex> folder under root or the temp path, so tests
            ' never share files.
            Dim d = Path.Combine(If(root, Path.GetTempPath()), "t006_" & Guid.NewGuid().ToString("N").Substring(0, 8))
            Directory.CreateDirectory(d)
            Return d
        End Function

        <Fact>
        Public Sub Ini_WriteReadListDelete()
            Dim ini = Path.Combine(TempDir(), "t.ini")
            IWR_WIN.IO.INIWrite(ini, "COUNTER", "DAILY", "5")
            IWR_WIN.IO.INIWrite(ini, "misc", "a", "1")
            IWR_WIN.IO.INIWrite(ini, "COUNTER", "DATE", " x")
            ' Section and key are matched regardless of case.
            Assert.Equal("5", IWR_WIN.IO.INIRead(ini, "counter", "daily", "0"))
            ' A leading space in the value survives the round trip.
            Assert.Equal(" x", IWR_WIN.IO.INIRead(ini, "COUNTER", "DATE", ""))
            ' Without a key, the section's key names come back in write order, each ended by a
            ' null char.
            Assert.Equal("DAILY" & vbNullChar & "DATE" & vbNullChar, IWR_WIN.IO.INIRead(ini, "COUNTER"))
            Assert.True(IWR_WIN.IO.INIDelete(ini, "COUNTER", "DAILY"))
            Assert.Equal("0", IWR_WIN.IO.INIRead(ini, "COUNTER", "DAILY", "0"))
            Assert.True(IWR_WIN.IO.INIDelete(ini, "COUNTER"))
            ' Without a section, the section names come back the same way, and only misc is left.
            Assert.Equal("misc" & vbNullChar, IWR_WIN.IO.INIRead(ini))
        End Sub

        <Fact>
        Public Sub Ini_ReadsAndWritesAnsiWithCrLf()
            ' Code page 1252 is the Western European ANSI encoding. Süd is written in it as a
            ' single byte per umlaut.
            Dim ini = Path.Combine(TempDir(), "w.ini"), ansi = Text.Encoding.GetEncoding(1252)
            File.WriteAllText(ini, "[Lager]" & vbCrLf & "Name=Süd" & vbCrLf, ansi)
            Assert.Equal("Süd", IWR_WIN.IO.INIRead(ini, "Lager", "Name", ""))
            IWR_WIN.IO.INIWrite(ini, "Lager", "Ort", "Köln")
            ' The write must keep ANSI bytes and CRLF endings and append Ort=Köln after the
            ' existing lines, byte for byte.
            Assert.Equal(ansi.GetBytes("[Lager]" & vbCrLf & "Name=Süd" & vbCrLf & "Ort=Köln" & vbCrLf), File.ReadAllBytes(ini))
        End Sub

        <Fact>
        Public Sub FileHelpers_WriteCopyCountDeleteOld()
            Dim src = TempDir(), dst = TempDir()
            Dim msg As String = Nothing
            Assert.True(IWR_WIN.IO.WriteFile(src, "a.txt", "1" & vbCrLf & "2", msg))
            Assert.True(IWR_WIN.IO.WriteFile(Path.Combine(src, "sub"), "b.txt", "x", msg))
            ' The source is given with a trailing backslash, and the sub folder must be copied
            ' along with it.
            IWR_WIN.IO.CopyFolder(src & "\", dst)
            ' "1" CRLF "2" counts as 2 lines.
            Assert.Equal(2, IWR_WIN.IO.get_FileCountLines(Path.Combine(dst, "a.txt")))
            Assert.True(File.Exists(Path.Combine(dst, "sub", "b.txt")))
            ' Mono gives the older of ctime and mtime as creation time.
            File.SetLastWriteTime(Path.Combine(dst, "a.txt"), Now.AddDays(-10))
            File.WriteAllText(Path.Combine(dst, "new.txt"), "")
            ' With 5 days, a.txt (backdated 10 days) is deleted and new.txt is kept.
            Assert.True(IWR_WIN.IO.DeleteOldFiles(dst, "*.txt", 5, msg))
            Assert.False(File.Exists(Path.Combine(dst, "a.txt")))
            Assert.True(File.Exists(Path.Combine(dst, "new.txt")))
        End Sub

        <Fact>
        Public Sub UnzipFiles_ExtractsButSkipsEntriesOutsideDest()
            Dim src = TempDir(), dest = TempDir()
            Using z As New Ionic.Zip.ZipFile()
                z.AddEntry("d/a.txt", "A")
                ' An entry named ../evil.txt would land in the parent of dest if it were extracted
                ' by its path.
                z.AddEntry("../evil.txt", "B")
                z.Save(Path.Combine(src, "x.zip"))
            End Using
            IWR_WIN.IO.UnzipFiles(src, dest, "*.zip")
            Assert.Equal("A", File.ReadAllText(Path.Combine(dest, "d", "a.txt")))
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(dest), "evil.txt")))
        End Sub

        <Fact>
        Public Sub DownloadFtpDirectory_FetchesFilesAndSubfolders()
            ' The remote folder is created under the FTP root, so its name is the URL path.
            Dim remote = TempDir("/tmp/ftproot"), local = TempDir()
            File.WriteAllText(Path.Combine(remote, "a.txt"), "A")
            Directory.CreateDirectory(Path.Combine(remote, "sub"))
            File.WriteAllText(Path.Combine(remote, "sub", "b.txt"), "B")
            ' The URL ends in a slash to name a directory. Its sub folders must arrive in local as
            ' well.
            Dim msg = IWR_WIN.IO.DownloadFtpDirectory($"ftp://127.0.0.1:2121/{Path.GetFileName(remote)}/",
                                                      New NetworkCredential("ftpuser", "ftppass"), local, "")
            Assert.Equal("A", File.ReadAllText(Path.Combine(local, "a.txt")))
            Assert.Equal("B", File.ReadAllText(Path.Combine(local, "sub", "b.txt")))
        End Sub

        <Fact>
        Public Sub SFtp_DeletesOldFilesAndDownloadsMatching()
            ' /tmp/sftproot (sftpuser's, writable by all) is the remote folder; names made unique.
            Dim id = Guid.NewGuid().ToString("N").Substring(0, 8), local = TempDir() & "/"
            ' r builds remote paths under /tmp/sftproot whose names start with id.
            Dim r = Function(n As String) $"/tmp/sftproot/{id}{n}"
            File.WriteAllText(r("old.txt"), "O")
            File.SetLastWriteTime(r("old.txt"), Now.AddDays(-10))
            File.WriteAllText(r("new.txt"), "N")
            ' Files starting with id and older than 5 days are removed: old.txt (10 days) goes and
            ' new.txt stays.
            IWR_WIN.IO.DeleteSFtpFiles("127.0.0.1", 2222, "sftpuser", "sftppass", "/tmp/sftproot", local, id, 5)
            Assert.False(File.Exists(r("old.txt")))
            ' The filter is given in upper case and still matches the lower-case names. The return
            ' lists each downloaded name followed by CRLF.
            Assert.Equal(id & "new.txt" & vbCrLf, IWR_WIN.IO.DownloadSFtpDirectory("127.0.0.1", 2222, "sftpuser", "sftppass", "/tmp/sftproot", local, id.ToUpper()))
            Assert.Equal("N", File.ReadAllText(local & id & "new.txt"))
        End Sub
    End Class
End Namespace
