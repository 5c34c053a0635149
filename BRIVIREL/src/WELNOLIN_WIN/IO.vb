' Shared helpers for reading and writing INI settings files, copying, counting and pruning local
' files, starting processes, fetching and pruning files over SFTP and FTP, unpacking zip archives,
' and waiting for the logon server to resolve. The INIRead, INIWrite and INIDelete overloads are
' the public face of the managed GetPrivateProfileString and WritePrivateProfileString bodies, and
' they add two value markers: "<null>" and "[blank]". The download routines filter names with
' IsPlainFileName and match the wildcard as a case-insensitive substring. UnzipFiles checks each
' entry with IsInsideFolder. SendMessage runs through LocateMsgExe and ExecShell. The class keeps
' no state between calls, so the methods can be called in any order.
Imports System.Collections.Generic
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports System.Net
Imports System.Threading
Imports System.Net.Sockets
Imports Ionic.Zip
Imports System.Diagnostics

Namespace WELNOLIN_WIN
Public Class IO
    Const SPI_GETPLATFORMTYPE As Integer = 257
    ''' <summary>
    ''' Bound to coredll.dll; where that library cannot be loaded, calling it throws, and
    ''' GetPlatformName turns that into its fallback result.
    ''' </summary>
    Private Declare Ansi Function SystemParametersInfoString Lib "coredll.dll" Alias "SystemParametersInfo" _
 (ByVal uiAction As Integer, ByVal uiParam As Integer, _
       ByVal pvParam As StringBuilder, ByVal fWinIni As Integer) As Integer


    ' API-Deklarationen -------------------------------------------------------------------------------------------------------------
    ' Managed bodies of the profile API (kernel32 is not there under Mono), with its results: a key
    ' list (or section list) separated by Chr(0) when the key (or section) is Nothing, the default
    ' when the key is missing, and Nothing as key or value deleting the section or key; the file in the
    ' ANSI code page (Windows-1252) with CRLF lines and no BOM.
    Private Shared Function GetPrivateProfileString(ByVal sApplication As String, ByVal sKey As String, ByVal sDefault As String, _
                ByRef sRetString As String, ByVal iSize As Integer, ByVal sIniName As String) As Integer
        ' sSection tracks the most recent header, so any keys above the first header belong to no
        ' section and never match.
        Dim sRet As String = Nothing, sSection As String = Nothing, sList As String = ""
        If File.Exists(sIniName) Then
            For Each sLine As String In File.ReadAllLines(sIniName, Encoding.GetEncoding(1252))
                sLine = sLine.Trim()
                If sLine.StartsWith("[") AndAlso sLine.Contains("]") Then
                    ' The section name is the text between "[" and the first "]", trimmed; for
                    ' example "[ Main ] ;note" gives "Main".
                    sSection = sLine.Substring(1, sLine.IndexOf("]") - 1).Trim()
                    If sApplication Is Nothing Then sList &= sSection & vbNullChar
                ElseIf sApplication IsNot Nothing AndAlso String.Equals(sSection, sApplication, StringComparison.OrdinalIgnoreCase) _
                        AndAlso sLine.Contains("=") AndAlso Not sLine.StartsWith(";") Then
                    Dim sName As String = sLine.Substring(0, sLine.IndexOf("=")).Trim()
                    If sKey Is Nothing Then
                        sList &= sName & vbNullChar
                    ElseIf sRet Is Nothing AndAlso String.Equals(sName, sKey, StringComparison.OrdinalIgnoreCase) Then
                        sRet = sLine.Substring(sLine.IndexOf("=") + 1).Trim()
                        ' One pair of enclosing double quotes is removed and the inner spaces are
                        ' kept, so the value "" a "" reads as " a ". The Length > 1 test leaves a
                        ' lone quote character untouched.
                        If sRet.Length > 1 AndAlso sRet.StartsWith("""") AndAlso sRet.EndsWith("""") Then sRet = sRet.Substring(1, sRet.Length - 2)
                    End If
                End If
            Next
        End If
        ' If either name is Nothing, the result is the list, even when that list is empty (length
        ' 0).
        If sApplication Is Nothing OrElse sKey Is Nothing Then sRet = sList
        ' The default applies only when the key was not found; a key written as "key=" yields ""
        ' and not the default.
        If sRet Is Nothing Then sRet = If(sDefault, "").TrimEnd()
        ' The result is capped at iSize - 1 characters, as with a native buffer that needs a
        ' terminator; INIRead passes 4096, so at most 4095 characters come back.
        If sRet.Length > iSize - 1 Then sRet = sRet.Substring(0, iSize - 1)
        sRetString = sRet
        Return sRet.Length
    End Function

    Private Shared Function WritePrivateProfileString(ByVal sApplication As String, ByVal sKey As String, ByVal sValue As String, _
                ByVal sIniName As String) As Integer
        Try
            Dim lines As New List(Of String)
            If File.Exists(sIniName) Then lines.AddRange(File.ReadAllLines(sIniName, Encoding.GetEncoding(1252)))
            ' iEnd starts at the line count, so a matching section that is last in the file runs
            ' to the end of the file.
            Dim iSection As Integer = -1, iEnd As Integer = lines.Count, iKey As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim sLine As String = lines(i).Trim()
                If sLine.StartsWith("[") AndAlso sLine.Contains("]") Then
                    ' The first header after the matched one closes the section and ends the scan,
                    ' so only the first section with this name is ever edited.
                    If iSection >= 0 Then iEnd = i : Exit For
                    If String.Equals(sLine.Substring(1, sLine.IndexOf("]") - 1).Trim(), sApplication, StringComparison.OrdinalIgnoreCase) Then iSection = i
                ElseIf iSection >= 0 AndAlso iKey < 0 AndAlso sKey IsNot Nothing AndAlso sLine.Contains("=") AndAlso _
                        String.Equals(sLine.Substring(0, sLine.IndexOf("=")).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then
                    iKey = i
                End If
            Next
            If sKey Is Nothing Then
                ' Deleting a section removes its header and every line up to the next header,
                ' including blank and comment lines.
                If iSection >= 0 Then lines.RemoveRange(iSection, iEnd - iSection)
            ElseIf sValue Is Nothing Then
                If iKey >= 0 Then lines.RemoveAt(iKey)
            ElseIf iKey >= 0 Then
                ' The entire line is replaced with the caller's spelling of the key and no spaces
                ' around "=".
                lines(iKey) = sKey & "=" & sValue
            ElseIf iSection >= 0 Then
                ' A new key goes above the section's trailing blank lines; for example, with
                ' ["[A]","x=1","","[B]"], writing A/y=2 moves iEnd from 3 to 2 and gives
                ' ["[A]","x=1","y=2","","[B]"].
                Do While iEnd > iSection + 1 AndAlso lines(iEnd - 1).Trim() = ""
                    iEnd -= 1
                Loop
                lines.Insert(iEnd, sKey & "=" & sValue)
            Else
                ' A section not yet in the file is appended at the end, with no blank separator
                ' line.
                lines.Add("[" & sApplication & "]")
                lines.Add(sKey & "=" & sValue)
            End If
            ' The whole file is rewritten, with CRLF after every line including the last.
            File.WriteAllText(sIniName, String.Concat(lines.ConvertAll(Function(l) l & vbCrLf)), Encoding.GetEncoding(1252))
            Return 1
        Catch ex As Exception
            ' Any I/O or encoding error is reported as 0 and not thrown.
            Return 0
        End Try
    End Function

    Private Shared Function WritePrivateProfileSection(ByVal lpAppName As String, _
                    ByVal lpString As String, _
                    ByVal lpFileName As String) As Integer
        ' Only called with lpString = Nothing, which removes the section.
        Return WritePrivateProfileString(lpAppName, Nothing, Nothing, lpFileName)
    End Function



    Public Shared Function INIRead(ByVal sINIPfad As String, ByVal sINISection As String, _
                       ByVal sINIKey As String, ByVal sINIDefault As String) As String
        ' Liest aus einer INI-Datei eine Information aus
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        '     sINISection...Sektion, aus der gelesen werden soll
        '     sINIKey.......Bezeichnung der Information
        '     sINIDefault...Defaultwert
        ' Out: Rückgabe....information oder Defaultwert
        Dim sRetString As String
        Dim iRes As Integer
        Dim sTemp As String

        ' The 4096-character buffer only supplies the size limit; GetPrivateProfileString replaces
        ' sTemp entirely.
        sTemp = Space(4096)
        iRes = GetPrivateProfileString(sINISection, sINIKey, sINIDefault, sTemp, sTemp.Length, sINIPfad)

        ' A result length of 0 (missing section, empty list or empty stored value) returns
        ' sINIDefault untrimmed; for example, "k=" with default "x" reads as "x".
        If iRes > 0 Then
            sRetString = sTemp.Substring(0, iRes)
            ' "<null>" is read back as an empty string, which matches INIWrite treating "<null>"
            ' as a delete.
            If sRetString = "<null>" Then sRetString = ""
            ' This removes the marker INIWrite adds to keep leading spaces that the reader's Trim
            ' would otherwise drop.
            If sRetString.StartsWith("[blank]") Then sRetString = sRetString.Substring(7)
        Else
            sRetString = sINIDefault
        End If

        INIRead = sRetString
    End Function

    ''' <summary>
    ''' Passing a Nothing key makes the reader return every key name in the section, each followed
    ''' by Chr(0); with the default "", a missing section gives "".
    ''' </summary>
    Public Shared Function INIRead(ByVal sINIPfad As String, ByVal sINISection As String) As String
        ' Liest alle Informationen aus einer INI-ESction
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        '     sINISection...Sektion, aus der gelesen werden soll
        ' Rückgabe: Keys der Sektion, getrennt durch Nullzeichen
        INIRead = INIRead(sINIPfad, sINISection, Nothing, "")
    End Function

    ''' <summary>
    ''' With both the section and the key set to Nothing, the reader lists section names instead of
    ''' keys.
    ''' </summary>
    Public Shared Function INIRead(ByVal sINIPfad As String) As String
        ' Liest alle Sektionen aus einer INI-ESction
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        ' Rückgabe: Namen aller Sektionen, getrennt durch Nullzeichen
        INIRead = INIRead(sINIPfad, Nothing, Nothing, "")
    End Function

    Public Shared Sub INIWrite(ByVal sINIPfad As String, ByVal sINISection As String, _
                            ByVal sINIKey As String, ByVal sINIValue As String)
        ' Schreibt eine Information in eine INI-Datei
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        '     sINISection...Sektion, aus der gelesen werden soll
        '     sINIKey.......Bezeichnung der Information
        '     sINIValue....der zu speichernde Wert
        Dim iRes As Integer

        ' For example, " x" is stored as "[blank] x", and INIRead strips the seven marker
        ' characters to give back " x".
        If sINIValue IsNot Nothing AndAlso sINIValue.StartsWith(" ") Then
            sINIValue = "[blank]" & sINIValue
        End If

        ' The literal value "<null>" deletes the key instead of being stored.
        If sINIValue = "<null>" Then
            iRes = WritePrivateProfileString(sINISection, sINIKey, Nothing, sINIPfad)
        Else
            iRes = WritePrivateProfileString(sINISection, sINIKey, sINIValue, sINIPfad)
        End If
    End Sub

    Public Shared Function INIDelete(ByVal sIniFilePath As String, ByVal sSection As String) As Boolean
        ' Löscht eine Section aus einer INI-Datei
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        '     sINISection...Sektion, die gelöscht werden soll
        ' Rückgabe: True, wenn kein Fehler
        On Error GoTo L0

        ' The helper reports failure as 0 instead of throwing, so this comparison gives False on
        ' failure; if an exception does escape, the jump to L0 leaves the default result, False.
        INIDelete = WritePrivateProfileSection(sSection, Nothing, sIniFilePath) <> 0

L0:
        On Error GoTo 0
    End Function

    Public Shared Function INIDelete(ByVal sIniFilePath As String, ByVal sSection As String, ByVal sINIKey As String) As Boolean
        ' Löscht einen Key aus einer INI-Datei
        ' IN: sINIPfad......gesamter Pfad zur INI-Datei (inkl. Namen)
        '     sINISection...Sektion, in der gelöscht werden soll
        '     sIniKey..........Key, der gelöscht werden soll
        ' Rückgabe: True, wenn kein Fehler
        INIDelete = True
        ' The result turns False only if the call throws; the helper's 0/1 return value is not
        ' checked here.
        Try
            WritePrivateProfileString(sSection, sINIKey, Nothing, sIniFilePath)
        Catch ex As Exception
            INIDelete = False
        End Try
    End Function


    Public Shared Sub ExecShell(ByVal exeName As String, cmdLine As String, _
                                Optional ByVal windowsstyle As ProcessWindowStyle = ProcessWindowStyle.Normal)
        Dim process As System.Diagnostics.Process
        ' The process starts and this method returns at once, without waiting; the Process object
        ' is not kept.
        process = System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(exeName) With {.Arguments = cmdLine, .WindowStyle = windowsstyle})
    End Sub

    Public Shared Sub SendMessage(ByVal Text As String, ByVal SendTo As String)

        ' msg.exe takes the recipient first and the message text after it.
        Dim Param As String = SendTo & " " & Text
        ExecShell(LocateMsgExe, Param)
    End Sub

    Private Shared Function LocateMsgExe() As String
        Dim msgExePath As String = Nothing
        Const MsgExe As String = "msg.exe"
        Dim System32 As String = Environment.ExpandEnvironmentVariables("%windir%\system32\" & MsgExe)
        Dim SysNative As String = Environment.ExpandEnvironmentVariables("%windir%\sysnative\" & MsgExe)
        ' Both locations are checked and the last one that exists wins, so sysnative takes
        ' priority when both exist; if neither exists, the result is Nothing.
        For Each path As String In New String() {System32, SysNative}
            If File.Exists(path) Then msgExePath = path
        Next
        Return msgExePath
    End Function

    Public Shared Function Get_CurrentDirectory() As String
        ' This is the folder of the executing assembly file, not the process's working directory.
        Return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    End Function

    Public Shared Function Get_WinDirectory() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows)
    End Function

    Public Shared Function get_FileCountLines(ByVal fileToCount As String) As Integer
        Dim countedLines As Integer = 0
        ' ReadLine splits on CR, LF or CRLF and counts a final line that has no newline; an empty
        ' file gives 0.
        Dim theFileReader As New StreamReader(fileToCount)
        Do
            Dim theLineOfText = theFileReader.ReadLine()
            If theLineOfText Is Nothing Then
                Exit Do
            End If
            countedLines += 1
        Loop
        theFileReader.Close()

        Return countedLines
    End Function

    Public Shared Function get_PfadAusString(ByVal strString As String) As String
        ' A backslash takes priority, and a forward slash is used only when there is no backslash:
        ' "C:\a\b.txt" gives "C:\a", "a/b/c" gives "a/b", and "x/y\z" gives "x/y".
        Dim iSlash As Integer = strString.LastIndexOf("\")
        If iSlash = -1 Then iSlash = strString.LastIndexOf("/")
        If iSlash <> -1 Then
            Return strString.Substring(0, iSlash)
        Else
            Return ""
        End If
    End Function

    Public Shared Function GetPlatformName() As String
        Try
            Dim oBufferSB As New StringBuilder(256)

            ' A nonzero Integer return value converts to True here; a zero return falls through to
            ' "<Unknown platform>".
            If SystemParametersInfoString(SPI_GETPLATFORMTYPE, oBufferSB.Capacity, oBufferSB, 0) Then
                Return oBufferSB.ToString
            End If
        Catch ex As Exception
            ' A failed native call, such as the DLL not being found, is taken to mean a desktop
            ' Windows system.
            Return "Win"
        End Try

        Return "<Unknown platform>"
    End Function

    Public Shared Sub CopyFolder(ByVal sSrcPath As String, ByVal sDestPath As String, Optional ByVal bSubFolder As Boolean = True, Optional ByVal bOverWrite As Boolean = True)
        ' Copies a directory and all its contents to a new location.

        Dim sPath As String = System.IO.Path.GetDirectoryName(sSrcPath)
        ' sSrcPath carries the folder and the file pattern together; for example, "C:\src\*.txt"
        ' searches C:\src for *.txt, and a path ending in "\" falls back to "*.*".
        Dim sFile As String = System.IO.Path.GetFileName(sSrcPath)
        Dim sTmp As String

        ' Just in case we can't parse the file name; default to everything.
        If sFile = String.Empty Then sFile = "*.*"

        ' Create the destination if it does not exist.
        If Not System.IO.Directory.Exists(sDestPath) Then System.IO.Directory.CreateDirectory(sDestPath)

        ' Collect everything at this directory level, and copy it.
        Dim aryFiles() As String = System.IO.Directory.GetFiles(sPath, sFile)
        For Each sCurrent As String In aryFiles
            sTmp = System.IO.Path.GetFileName(sCurrent)

            ' With bOverWrite False, files that already exist are skipped; files that pass this
            ' check are copied with overwrite on, and a failed copy is skipped silently.
            If bOverWrite Or Not System.IO.File.Exists(sDestPath & "\" & sTmp) Then
                Try
                    System.IO.File.Copy(sCurrent, sDestPath & "\" & sTmp, True)
                Catch exc As Exception
                End Try
            End If
        Next

        If bSubFolder Then
            ' Pick up the subdirectories using the recursive element.
            Dim aryDirectories() As String = System.IO.Directory.GetDirectories(sPath)
            For Each sCurrent As String In aryDirectories
                ' A subfolder equal to the destination is skipped, so copying into a folder inside
                ' the source does not copy itself again.
                If sCurrent <> sDestPath Then
                    sTmp = System.IO.Path.GetFileName(sCurrent)

                    Try
                        ' The recursion always passes True for subfolders and reuses the same file
                        ' pattern at every level.
                        CopyFolder(sCurrent & "\" & sFile, sDestPath & "\" & sTmp, True, bOverWrite)
                    Catch exc As Exception
                    End Try

                End If
            Next
        End If
    End Sub

    Public Shared Function DeleteOldFiles(ByVal path As String, ByVal wildcard As String, ByVal days As Integer, ByRef retMsg As String) As Boolean
        DeleteOldFiles = True
        ' The cutoff is days before now; with days = 7, files created 7 or more days ago qualify.
        ' The test uses creation time, not the last write time.
        Dim delDate As DateTime = Now.AddDays(days * -1)
        For Each filePath As String In Directory.GetFiles(path, wildcard)
            If File.GetCreationTime(filePath) <= delDate Then
                Try
                    File.Delete(filePath)
                Catch ex As Exception
                    ' Each failure is added to retMsg and the loop continues, so one locked file
                    ' does not stop the others from being deleted.
                    retMsg &= filePath & " konnte nicht gelöscht werden (" & ex.Message & ")." & vbCrLf
                    DeleteOldFiles = False
                End Try
            End If
        Next

    End Function


    Public Shared Function DownloadSFtpDirectory(ByVal url As String, ByVal iPort As Integer, ByVal user As String, ByVal pw As String, ByVal remotePath As String, _
                                                 ByVal localPath As String, ByVal wildCard As String) As String
        Dim msg As String = ""
        Dim sftpClient As SftpClient

        ' A port of -1 selects the constructor without a port, which uses the SSH.NET default
        ' port.
        If iPort <> -1 Then
            sftpClient = New SftpClient(url, iPort, user, pw)
        Else
            sftpClient = New SftpClient(url, user, pw)
        End If
        Try
        sftpClient.Connect()
        Dim files = sftpClient.ListDirectory(remotePath)

        ' Return only files with same wildcard


        For Each remoteFile As SftpFile In files

            ' The wildcard is matched as a case-insensitive substring of the name, not as a glob;
            ' "" or "*" matches every file. localPath is joined by plain concatenation, so it must
            ' end with a separator.
            If remoteFile.IsRegularFile AndAlso IsPlainFileName(remoteFile.Name) AndAlso (remoteFile.Name.ToLower.Contains(wildCard.ToLower) Or wildCard = "" Or wildCard = "*") Then
                'file already exists on filesystem?
                If (File.Exists(localPath & remoteFile.Name)) Then File.Delete(localPath & remoteFile.Name)
                ' Each file is buffered completely in memory before the local copy is created; the
                ' result lists the downloaded names separated by CRLF.
                Using ms = New MemoryStream()
                    sftpClient.DownloadFile(remoteFile.FullName, ms)
                    Using fs As New FileStream(localPath & remoteFile.Name, FileMode.Create, FileAccess.Write)
                        ms.WriteTo(fs)
                        fs.Close()
                    End Using
                    ms.Close()
                    msg &= remoteFile.Name & vbCrLf
                End Using

            End If

        Next

        sftpClient.Disconnect()
        Finally
        ' The Finally block disposes the client even when the connection, listing or a download
        ' throws; the exception still reaches the caller.
        sftpClient.Dispose()
        End Try
        Return msg
    End Function

    Public Shared Function DeleteSFtpFiles(ByVal url As String, ByVal iPort As Integer, ByVal user As String, ByVal pw As String, ByVal remotePath As String, _
                                           ByVal localPath As String, ByVal wildCard As String, ByVal deleteDays As Integer) As String
        Dim msg As String = ""
        Dim sftpClient As SftpClient
        Dim delDate As DateTime = Now.AddDays(deleteDays * -1)

        If iPort <> -1 Then
            sftpClient = New SftpClient(url, iPort, user, pw)
        Else
            sftpClient = New SftpClient(url, user, pw)
        End If
        Try
        sftpClient.Connect()
        Dim files = sftpClient.ListDirectory(remotePath)

        ' Return only files with same wildcard


        For Each file As SftpFile In files

            ' A file is deleted when its last write time is at or before now minus deleteDays, and
            ' its name passes the same substring wildcard test.
            If file.IsRegularFile AndAlso (file.Name.ToLower.Contains(wildCard.ToLower) Or wildCard = "" Or wildCard = "*") AndAlso file.LastWriteTime <= delDate Then
                sftpClient.DeleteFile(file.FullName)
            End If

        Next

        sftpClient.Disconnect()
        Finally
        sftpClient.Dispose()
        End Try
        Return msg
    End Function

    Public Shared Function DownloadFtpDirectory(ByVal url As String, ByVal credentials As NetworkCredential, ByVal localPath As String, ByVal wildCard As String) As String
        Dim msg As String = ""
        Dim request As FtpWebRequest = CType(WebRequest.Create(url), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
        request.Credentials = credentials

        Dim lines As New List(Of String)()

        Using listResponse As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
            Using listStream As Stream = listResponse.GetResponseStream()
                Using listReader As New StreamReader(listStream)
                    While Not listReader.EndOfStream
                        lines.Add(listReader.ReadLine())
                    End While
                End Using
            End Using
        End Using

        For Each line As String In lines
            ' The line is split into at most four fields, so the name (the fourth field) keeps any
            ' spaces it contains; each listing line needs at least four fields.
            Dim tokens As String() = line.Split(New Char() {" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
            Dim name As String = tokens(3)
            Dim permissions As String = tokens(2)

            If Not IsPlainFileName(name) Then Continue For

            Dim localFilePath As String = Path.Combine(localPath, name)
            ' The file URL is formed by plain concatenation, so url must end with "/".
            Dim fileUrl As String = url & name

            ' The third field of a DOS-style listing is "<DIR>" for folders and a size for files,
            ' so a leading "<" marks a subfolder.
            If permissions(0) = "<" Then
                If Not Directory.Exists(localFilePath) Then
                    Directory.CreateDirectory(localFilePath)
                End If

                ' Every subfolder is created locally and walked whatever the wildcard, and the
                ' names it downloads are added to this result.
                msg &= DownloadFtpDirectory(fileUrl + "/", credentials, localFilePath, wildCard)

            ElseIf name.ToLower.Contains(wildCard.ToLower) Or wildCard = "" Or wildCard = "*" Then
                Dim fileDownloadRequest As FtpWebRequest = CType(WebRequest.Create(fileUrl), FtpWebRequest)
                fileDownloadRequest.Method = WebRequestMethods.Ftp.DownloadFile
                fileDownloadRequest.Credentials = credentials

                Using fileResponse As FtpWebResponse = CType(fileDownloadRequest.GetResponse(), FtpWebResponse)
                    Using sourceStream As Stream = fileResponse.GetResponseStream()
                        Using targetStream As Stream = File.Create(localFilePath)
                            ' The file is streamed in 10240-byte chunks, so it is never held in
                            ' memory whole.
                            Dim buffer As Byte() = New Byte(10239) {}
                            Dim readCount As Integer
                            Do
                                readCount = sourceStream.Read(buffer, 0, buffer.Length)
                                If readCount > 0 Then
                                    targetStream.Write(buffer, 0, readCount)
                                End If
                            Loop While readCount > 0
                        End Using
                    End Using
                End Using
                msg &= name & vbCrLf
            End If
        Next
        Return msg
    End Function


    Public Shared Sub UnzipFiles(ByVal SourcePath As String, ByVal DestPath As String, ByVal wildCard As String)
        ' Here the wildcard is a Directory.GetFiles glob pattern such as "*.zip", unlike the
        ' substring match the download routines use.
        For Each FilePath As String In Directory.GetFiles(SourcePath, wildCard)
            Using z As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(FilePath)
                For Each entry As ZipEntry In z
                    Dim entryName As String = entry.FileName.Replace("/"c, Path.DirectorySeparatorChar)
                    ' Each entry's path is resolved against the destination ("." when DestPath is
                    ' empty) so it can be checked before extraction.
                    Dim targetPath As String = Path.Combine(If(String.IsNullOrEmpty(DestPath), ".", DestPath), entryName)
                    ' Entries whose resolved path falls outside the destination, for example
                    ' through "..\" segments, are skipped; the others are extracted with their
                    ' folder structure, replacing existing files.
                    If IsInsideFolder(DestPath, targetPath) Then
                        entry.Extract(DestPath, ExtractExistingFileAction.OverwriteSilently)
                    End If
                Next
            End Using
        Next
    End Sub

    Private Shared Function IsPlainFileName(ByVal name As String) As Boolean
        ' The name must be a single path component: not empty, not "." or "..", and free of any
        ' character that is invalid in a file name, which includes the directory separator.
        Return Not String.IsNullOrEmpty(name) AndAlso name <> "." AndAlso name <> ".." AndAlso _
               name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function

    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal targetPath As String) As Boolean
        Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        ' The trailing separator stops sibling folders from matching by prefix: "C:\out\" does not
        ' prefix "C:\output\x".
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath &= Path.DirectorySeparatorChar
        Dim fullTarget As String = Path.GetFullPath(targetPath)
        Return fullTarget.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Overloads Function CheckForNetworkConnectivity(ByVal timeOutSeconds As Integer, ByRef retMsg As String) As Boolean
        Dim timeOut As Integer
        Do
            ' The check is retried once a second; with timeOutSeconds = 3, a host that never
            ' resolves is tried 4 times, and with 0 it is tried once, then sleeps once.
            CheckForNetworkConnectivity = CheckForNetworkConnectivity(retMsg)
            If Not CheckForNetworkConnectivity Then
                timeOut += 1
                Thread.Sleep(1000)
            End If
        Loop Until CheckForNetworkConnectivity Or timeOut > timeOutSeconds
    End Function

    Public Shared Overloads Function CheckForNetworkConnectivity(ByRef retMsg As String) As Boolean
        Dim AuthServer As String = System.Environment.GetEnvironmentVariable("LOGONSERVER")

        Try
            ' LOGONSERVER has the form "\\NAME", and Substring(2) removes the leading backslashes.
            ' If the variable is missing, the call throws and retMsg starts with ":".
            Dim hostEntry As IPHostEntry = Dns.GetHostEntry(AuthServer.Substring(2))
            Return True
        Catch ex As Exception
            retMsg = AuthServer & ":" & ex.Message
            Return False
        End Try
    End Function

    Public Shared Function WriteFile(ByVal FilePath As String, ByVal FileName As String, ByVal Data As String, ByRef RetMessage As String) As Boolean
        Try
            ' A backslash is added if missing, so FilePath and FileName are joined correctly.
            If Not FilePath.EndsWith("\") Then FilePath &= "\"
            If Not Directory.Exists(FilePath) Then
                Directory.CreateDirectory(FilePath)
            End If
            Dim file As String = FilePath & FileName
            ' StreamWriter replaces any existing file with the same name.
            Using writer As StreamWriter = New StreamWriter(file)
                writer.Write(Data)
            End Using
            RetMessage = ""
            Return True
        Catch ex As Exception
            ' On failure, the message is returned through RetMessage and the function ends without
            ' a Return, which gives the default result, False.
            RetMessage = ex.Message
        End Try

    End Function
End Class
End Namespace
