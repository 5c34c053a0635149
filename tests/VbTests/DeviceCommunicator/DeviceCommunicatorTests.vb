Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports DeviceCommunicator_Service
Imports DeviceCommunicator_Service.IdcFunc
Imports Xunit

Namespace DeviceCommunicator
    ' Each test loads the shipped sample profile, keeps only the targets it checks, drops a scan file
    ' into its own import folder and runs one poll of the service.
    Public Class DeviceCommunicatorTests
        Implements IDisposable
        ''' <summary>
        ''' Each test instance gets its own folder, with a trailing slash because every path below
        ''' is built by plain concatenation.
        ''' </summary>
        Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "dc013_" & Guid.NewGuid.ToString("N")) & "/"
        ''' <summary>
        ''' The last 13 digits of the current tick count, padded to 13 characters. The database
        ''' tests filter their counts by it, so rows left from earlier runs are not counted.
        ''' </summary>
        Private ReadOnly art As String = (DateTime.Now.Ticks Mod 10000000000000L).ToString("0000000000000")

        ''' <summary>
        ''' xUnit builds a new instance for every test. So each test starts from a freshly loaded
        ''' "Scans" profile with every output switched off, and turns on only the output it checks.
        ''' </summary>
        Public Sub New()
            Proj.PathProfile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "profile/")
            Proj.PathApp = AppDomain.CurrentDomain.BaseDirectory
            ProfileFunc.load_Profile("Scans")
            profile.ImportPath = dir & "import"
            profile.FilePath = dir & "out/"
            profile.ExcelPath = dir & "out/"
            profile.FileEnabled = False : profile.ExcelEnabled = False : profile.dbEnabled = False
            profile.MailEnabled = False : profile.FtpEnabled = False : profile.PrintEnabled = False
            ' Status reads serviceStatus.ini from this folder, and the import folder itself is
            ' created along with it.
            Directory.CreateDirectory(dir & "import/status")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Deletes the folder recursively, including outputs, backups and error copies.
            Directory.Delete(dir, True)
        End Sub

        Private Sub Import(ByVal rows As String)
            ' The header matches the profile's fields. Callers pass rows that already end in vbLf.
            File.WriteAllText(dir & "import/scan.csv", "Artikel;Menge;Lager" & vbLf & rows)
            Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE") ' the sample's number format reads "," as decimal mark
            Try
                ' Runs one poll over the import folder, using the shared profile set up by the
                ' constructor and the test.
                DeviceCommunicatorService.PollImport()
            Finally
                ' Restored in Finally, so a failing poll does not leave later tests under de-DE.
                Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Sub

        Private Function Status() As String
            Return File.ReadAllText(dir & "import/status/serviceStatus.ini")
        End Function

        <Fact>
        Public Sub LoadProfile_ReadsFieldsTargetsAndConditionProfile()
            Assert.Equal(4, profile.FieldCount)
            Assert.True(profile.bGroup And profile.bCheck And profile.bConditions)
            ' Four profile settings are joined with "|" so one assertion checks them all.
            Assert.Equal("*.csv|;|PostgreSQL|127.0.0.1", String.Join("|", profile.ImportFile, profile.ImportTrenner, profile.dbType, profile.FtpServer))
            Assert.Equal("Lager_B|MariaDB", profile_Condition1.sProfileName & "|" & profile_Condition1.dbType)
        End Sub

        <Fact>
        Public Sub Import_ExtractsChecksGroupsFormatsSortsAndBacksUp()
            profile.FileEnabled = True
            ' Traced: the 14-digit article ends up grouped with the 13-digit one, giving 2 + 1,5 =
            ' 3,50 in a single row. "X12" fails the check and is marked "Fehler". Rows come out
            ' sorted, with two decimals and a comma as the mark.
            Import("X12;1;A" & vbLf & "40063813339310;2;A" & vbLf & "4006381333931;1,5;A" & vbLf)
            Assert.Equal("4006381333931;3,50;A;OK|X12;1,00;A;Fehler", String.Join("|", File.ReadAllLines(dir & "out/scans.csv")))
            ' After a successful import the source file is moved into import_backup.
            Assert.True(File.Exists(dir & "import/import_backup/scan.csv"))
            Assert.Contains("Success=", Status())
        End Sub

        <Fact>
        Public Sub BadField_LandsInImportError()
            profile.FileEnabled = True
            ' "viel" is not a quantity, so the whole file goes to import_error and no export file
            ' is written.
            Import("4006381333931;viel;A" & vbLf)
            Assert.True(File.Exists(dir & "import/import_error/scan.csv"))
            Assert.False(File.Exists(dir & "out/scans.csv"))
            Assert.Contains("Error=", Status())
        End Sub

        <Fact>
        Public Sub ConditionProfile_TakesTheRowsOfLagerB()
            profile.FileEnabled = True
            ' The condition profile is still loaded with its own settings, so the test redirects
            ' its output here and disables its database.
            profile_Condition1.FilePath = dir & "out/"
            profile_Condition1.dbEnabled = False
            Import("1;1;A" & vbLf & "2;4;B" & vbLf)
            ' Only the row from warehouse A stays in the main export. The row from warehouse B is
            ' taken by the condition profile.
            Assert.Equal("1;1,00;A;OK", File.ReadAllText(dir & "out/scans.csv").Trim())
            ' The condition profile writes its own layout: a header line, one line per row with
            ' its index, article and formatted quantity, and a closing line.
            Assert.Equal("Lager B|1: 2 x 4,00|Ende", String.Join("|", File.ReadAllLines(dir & "out/B_scans.txt")))
        End Sub

        <Fact>
        Public Sub Quantity_KeepsItsDecimalMarkUnderEnglishCulture()
            Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Try
                ' Under en-US the dot is read as the decimal mark and written back with two
                ' places.
                Assert.Equal("1.50", HelpFunc.GetValueFormated(1, "1.5"))
            Finally
                Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Sub

        <Fact>
        Public Sub LoadProfile_TakesFieldsWithoutConditions()
            File.Copy(Proj.PathProfile & "Scans.ini", dir & "Short.ini")
            ' Overwrites Field3 with only two parts, so the field carries no condition part.
            BRIVIREL.IWR_WIN.IO.INIWrite(dir & "Short.ini", "receiving_Fields", "Field3", "OK|Status")
            ' load_Profile also accepts a full file path instead of a profile name.
            ProfileFunc.load_Profile(dir & "Short.ini")
            Assert.Equal(4, profile.FieldCount)
        End Sub

        ' Rows of the table with this test's article number.
        Private Function Count(ByVal con As Data.Common.DbConnection, ByVal table As String) As Long
            ' Using disposes the connection it is given, so each call needs a new connection
            ' object.
            Using con
                con.Open()
                Dim cmd = con.CreateCommand()
                ' The table name is concatenated from the test's own constants, while the article
                ' number is bound as a parameter.
                cmd.CommandText = "SELECT COUNT(*) FROM " & table & " WHERE artikel = @a"
                Dim p = cmd.CreateParameter()
                p.ParameterName = "@a" : p.Value = art
                cmd.Parameters.Add(p)
                ' CLng accepts whichever numeric type each provider returns for COUNT(*).
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Function

        <Fact>
        Public Sub Database_PostgreSQL_InsertsRowsAndCallsProcedurePerRow()
            profile.dbEnabled = True
            Import(art & ";2;A" & vbLf & art & ";3;C" & vbLf)
            Const cs As String = "Host=127.0.0.1;Database=dc013;Username=dc013;Password=dc013pass"
            ' Two rows are inserted, and calling the procedure once per row leaves two rows in
            ' scans_done.
            Assert.Equal(2L, Count(New Npgsql.NpgsqlConnection(cs), "scans"))
            Assert.Equal(2L, Count(New Npgsql.NpgsqlConnection(cs), "scans_done"))
        End Sub

        <Fact>
        Public Sub Database_MariaDB_InsertsRowsAndCallsProcedureOnce()
            profile.dbEnabled = True
            ' Single mode calls the procedure once per import, so scans_done gets one row although
            ' two rows were inserted.
            profile.dbType = "MariaDB" : profile.dbPort = "3306" : profile.dbStoredProcSingleMode = True
            Import(art & ";2;A" & vbLf & art & ";3;C" & vbLf)
            Const cs As String = "Server=127.0.0.1;Database=dc013;User ID=dc013;Password=dc013pass"
            Assert.Equal(2L, Count(New MySqlConnector.MySqlConnection(cs), "scans"))
            Assert.Equal(1L, Count(New MySqlConnector.MySqlConnection(cs), "scans_done"))
        End Sub

        <Fact>
        Public Sub Excel_WritesSheetAndAppendsNextImport()
            profile.ExcelEnabled = True
            Import("1;1;A" & vbLf)
            ' The second import must append below the first instead of replacing the workbook.
            Import("2;2;A" & vbLf)
            Using wb As New ClosedXML.Excel.XLWorkbook(dir & "out/scans.xlsx")
                Dim ws = wb.Worksheet(1)
                ' Row 1 holds the header, followed by one row per import.
                Assert.Equal("Artikel|1|2", ws.Cell(1, 1).GetString() & "|" & ws.Cell(2, 1).GetString() & "|" & ws.Cell(3, 1).GetString())
                Assert.Equal("2,00", ws.Cell(3, 2).GetString())
            End Using
        End Sub

        <Fact>
        Public Sub Mail_SendsRowsAndExportFileToSmtpServer()
            profile.FileEnabled = True : profile.MailEnabled = True
            ' The sink collects every mail sent during the import. Assert.Single then demands
            ' exactly one.
            Using sink As New TestSupport.SmtpSink()
                Import("4006381333931;1;A" & vbLf)
                Dim raw As String = Assert.Single(sink.Messages)
                Assert.Contains("Subject: Scans 4006381333931", raw)
                ' The mail body carries the formatted row, and the export file is attached as
                ' scans.csv.
                Assert.Contains("4006381333931;1,00;A;OK;", raw)
                Assert.Contains("filename=scans.csv", raw)
            End Using
        End Sub

        <Fact>
        Public Sub Print_ReportOfTheRowsGoesToThePrinter()
            ' No printer "Lager" here: the report engine stand-in writes the job into its printer folder.
            Environment.SetEnvironmentVariable("REPORTENGINE_PRINTER_FOLDER", dir & "printer")
            ' The printer name becomes the prefix of the job file that is looked for below.
            profile.PrintEnabled = True : profile.PrintPrinter = "Lager"
            Import("4006381333931;2;A" & vbLf)
            ' Exactly one job file must appear for the one import.
            Dim job As String = Assert.Single(Directory.GetFiles(dir & "printer", "Lager_*.pdf"))
            Assert.Contains("4006381333931", File.ReadAllText(job))
            Assert.Contains("Success=", Status())
        End Sub

        <Fact>
        Public Sub Ftp_UploadsExportFile()
            profile.FileEnabled = True : profile.FtpEnabled = True
            ' The article number in the file name keeps runs from reading each other's uploads.
            profile.FileName = "dc013_" & art & ".csv"
            Import("4006381333931;1;A" & vbLf)
            ' The uploaded file is read back from the FTP server's root folder on this machine.
            Assert.Equal("4006381333931;1,00;A;OK", File.ReadAllText("/tmp/ftproot/" & profile.FileName).Trim())
        End Sub
    End Class
End Namespace
