' Implements the TerminalAdapter contract for a scanner whose storage shows up as a drive, so
' reading data and settings becomes file work: barcodes come from a text file, settings go through
' INI-style files, and files are copied to and from the drive. Init fixes the drive path and opens
' the identity INI. OpenConn then checks the drive, creates missing folders and files, parses
' Config.ini into scannerConfig and builds the barcode parser. Most later calls use that state, so
' Init must run first and OpenConn before parameter or data calls. A parameter number reaches
' Config.ini through two static tables: parameterMap turns it into a config key, and
' parameterMatchers checks the value allowed for that key.
Imports System.IO
Imports ScannerInterface
Imports System.Text.RegularExpressions
Imports CS3000.Utilities
Imports CS3000.Configuration
Imports CS3000.Data
Imports Nini.Config
Imports System.Data.Odbc
Imports System.Data

''' <summary>
''' Driver for a scanner mounted as a removable drive. Settings live in Parameters\Config.ini on the
''' device, and name, user, group and location live in the IDC section of Parameters\ixsaNia.ini.
''' </summary>
Public Class CS4070 : Inherits TerminalAdapter
    ''' <summary>
    ''' Folder on the drive that holds Config.ini and ixsaNia.ini; both Init and OpenConn build
    ''' their paths from it.
    ''' </summary>
    Private Const PARAMDIR = "Parameters"
    Private Const CONFIGFILE = "Config.ini"
    Private Const IWRCONFIG = "ixsaNia.ini"
    ''' <summary>
    ''' Fixed identity that GetParam returns for SerialParameters.LOCAL_ID, whatever is on the
    ''' drive.
    ''' </summary>
    Private Const ID = "0000000000CS4070"

    ''' <summary>
    ''' Maps each external parameter number to the key it has in Config.ini. A key is either a short
    ''' code, two codes joined by "|", or a plain name. Numbers 705 and 758 both map to "2D", so
    ''' they read and write the same entry.
    ''' </summary>
    Private Shared parameterMap As IDictionary(Of Integer, String)

    ''' <summary>
    ''' Allowed values for each config key, as a fixed list or a regular expression. GetParam and
    ''' SetParamInternal look up the matcher through the key from parameterMap, so any key added
    ''' there needs an entry here as well.
    ''' </summary>
    Private Shared parameterMatchers As IDictionary(Of String, Matcher)

    ''' <summary>
    ''' Entries parsed from Config.ini by OpenConn, keyed like parameterMatchers. It also holds keys
    ''' that no parameter number reaches, such as BarcodeFile, CodeID, TimeFormat, DateFormat and
    ''' Separator. It stays Nothing until OpenConn succeeds.
    ''' </summary>
    Private scannerConfig As IDictionary(Of String, Parameter)

    ''' <summary>
    ''' Holds the comPort string from Init, or driveRoot combined with it. Every path here adds the
    ''' volume separator to this value, so for a real drive it must be a bare letter such as "E".
    ''' </summary>
    Private driveLetter As String

    ''' <summary>
    ''' Setting CS4070_DRIVEROOT (environment): a folder standing for the drives, one subfolder per
    ''' letter: "E" is its subfolder E. Unset, the letter names a real removable drive.
    ''' </summary>
    Private driveRoot As String

    ''' <summary>
    ''' Drive path plus PARAMDIR, for example "E:\Parameters"; OpenConn creates the folder when it
    ''' is missing.
    ''' </summary>
    Private parametersPath As String

    ''' <summary>
    ''' Drive letter plus colon only, for example "E:". ClearData and OpenConn resolve the
    ''' configured barcode file name against it.
    ''' </summary>
    Private barcodesPath As String

    ''' <summary>
    ''' Rewrites Config.ini from the whole scannerConfig collection after each SetParam or
    ''' SetMultParam.
    ''' </summary>
    Private cfgWriter As ConfigWriter

    ''' <summary>
    ''' Built by OpenConn from the CodeID, TimeFormat, DateFormat and Separator settings. ReadAll
    ''' calls it to read the barcode file again.
    ''' </summary>
    Private bcParser As BarcodeParser

    ''' <summary>
    ''' Identity settings (name, user, group, location) from the IDC section of ixsaNia.ini, opened
    ''' by Init.
    ''' </summary>
    Private iwrCfg As IConfigSource

    ''' <summary>
    ''' Barcode rows from the last ReadAll. It stays Nothing until the first read, and pInhaltAll
    ''' hands it out directly.
    ''' </summary>
    Private bc As DataTable

    ''' <summary>
    ''' Fills both lookup tables once per process, before any instance uses them. Example: parameter
    ''' 2 maps to key "8C", whose matcher accepts only "00", "01" or "02". The hex regexes accept
    ''' exactly two characters from 0-9 and lower-case a-f, so "0a" passes and "0A" fails.
    ''' </summary>
    Shared Sub New()
        Try
            parameterMap = New Dictionary(Of Integer, String)()
            parameterMap.Add(2, "8C")
            parameterMap.Add(700, "91")
            parameterMap.Add(701, "BF")
            parameterMap.Add(702, "5E")
            parameterMap.Add(703, "4E")
            parameterMap.Add(704, "43")
            parameterMap.Add(705, "2D")
            parameterMap.Add(706, "69")
            parameterMap.Add(707, "68")
            parameterMap.Add(708, "6A")
            parameterMap.Add(709, "EB")
            parameterMap.Add(558, "01")
            parameterMap.Add(560, "02")
            parameterMap.Add(710, "0C")
            parameterMap.Add(562, "04")
            parameterMap.Add(555, "03")
            parameterMap.Add(711, "53")
            parameterMap.Add(712, "10")
            parameterMap.Add(713, "F1|43")
            parameterMap.Add(714, "F1|44")
            parameterMap.Add(48, "50")
            parameterMap.Add(559, "28")
            parameterMap.Add(561, "29")
            parameterMap.Add(716, "2A")
            parameterMap.Add(36, "22")
            parameterMap.Add(37, "23")
            parameterMap.Add(717, "24")
            parameterMap.Add(41, "25")
            parameterMap.Add(718, "26")
            parameterMap.Add(715, "27")
            parameterMap.Add(719, "F1|40")
            parameterMap.Add(47, "4D")
            parameterMap.Add(720, "55")
            parameterMap.Add(8, "08")
            parameterMap.Add(52, "0E")
            parameterMap.Add(721, "54")
            parameterMap.Add(31, "00")
            parameterMap.Add(722, "0D")
            parameterMap.Add(723, "56")
            parameterMap.Add(724, "E7")
            parameterMap.Add(551, "12")
            parameterMap.Add(552, "13")
            parameterMap.Add(46, "30")
            parameterMap.Add(45, "2B")
            parameterMap.Add(54, "11")
            parameterMap.Add(576, "09")
            parameterMap.Add(725, "1A")
            parameterMap.Add(726, "1B")
            parameterMap.Add(727, "0A")
            parameterMap.Add(728, "1C")
            parameterMap.Add(729, "1D")
            parameterMap.Add(730, "34")
            parameterMap.Add(731, "2F")
            parameterMap.Add(58, "06")
            parameterMap.Add(59, "16")
            parameterMap.Add(60, "17")
            parameterMap.Add(65, "31")
            parameterMap.Add(64, "2C")
            parameterMap.Add(746, "52")
            parameterMap.Add(57, "05")
            parameterMap.Add(61, "14")
            parameterMap.Add(62, "15")
            parameterMap.Add(569, "F0|98")
            parameterMap.Add(564, "07")
            parameterMap.Add(732, "18")
            parameterMap.Add(733, "19")
            parameterMap.Add(734, "36")
            parameterMap.Add(735, "37")
            parameterMap.Add(736, "0B")
            parameterMap.Add(737, "1E")
            parameterMap.Add(738, "1F")
            parameterMap.Add(739, "32")
            parameterMap.Add(740, "2E")
            parameterMap.Add(741, "33")
            parameterMap.Add(742, "F0|52")
            parameterMap.Add(743, "F0|53")
            parameterMap.Add(744, "F0|54")
            parameterMap.Add(745, "F0|8D")
            parameterMap.Add(747, "0F")
            parameterMap.Add(750, "F0|15")
            parameterMap.Add(752, "F0|24")
            parameterMap.Add(748, "F0|25")
            parameterMap.Add(751, "F1|3D")
            parameterMap.Add(753, "38")
            parameterMap.Add(755, "PagerMotor")
            parameterMap.Add(756, "F0|92")
            parameterMap.Add(757, "F1|CC")
            parameterMap.Add(758, "2D")
            parameterMap.Add(760, "ButtonBT")
            parameterMap.Add(759, "ButtonMinus")
            parameterMap.Add(761, "ButtonPlus")
            parameterMap.Add(762, "ScanLED")
            parameterMatchers = New Dictionary(Of String, Matcher)()
            With parameterMatchers
                .Add("8C", New Matcher(New String() {"00", "01", "02"}))
                .Add("91", New Matcher(New String() {"00", "01", "02"}))
                .Add("BF", New Matcher(New String() {"05", "06"}))
                .Add("5E", New Matcher(New String() {"00", "01"}))
                .Add("4E", New Matcher(New String() {"01", "02", "03", "04"}))
                .Add("43", New Matcher(New String() {"00", "01"}))
                .Add("69", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("68", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("6A", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("EB", New Matcher(New String() {"00", "01", "02", "03", "04", "05", "06", "07"}))
                .Add("01", New Matcher(New String() {"00", "01"}))
                .Add("02", New Matcher(New String() {"00", "01"}))
                .Add("0C", New Matcher(New String() {"00", "01"}))
                .Add("04", New Matcher(New String() {"00", "01"}))
                .Add("03", New Matcher(New String() {"00", "01"}))
                .Add("53", New Matcher(New String() {"00", "01"}))
                .Add("10", New Matcher(New String() {"00", "01", "02", "03", "04", "05", "06", "07", "08"}))
                .Add("F1|43", New Matcher(False))
                .Add("F1|44", New Matcher(False))
                ' First character 0 or 1, second 0-9 or a-e: "1e" passes, "1f" and "20" fail.
                .Add("50", New Matcher(New Regex("^[0-1]([0-9]|[a-e]){1}$")))
                .Add("28", New Matcher(New String() {"00", "01"}))
                .Add("29", New Matcher(New String() {"00", "01"}))
                .Add("2A", New Matcher(New String() {"00", "01"}))
                .Add("22", New Matcher(New String() {"00", "01", "02"}))
                .Add("23", New Matcher(New String() {"00", "01", "02"}))
                .Add("24", New Matcher(New String() {"00", "01", "02"}))
                .Add("25", New Matcher(New String() {"00", "01"}))
                .Add("26", New Matcher(New String() {"00", "01"}))
                .Add("27", New Matcher(New String() {"00", "01"}))
                .Add("F1|40", New Matcher(New String() {"00", "01"}))
                .Add("4D", New Matcher(New String() {"00", "01", "02"}))
                .Add("55", New Matcher(New String() {"00", "01"}))
                .Add("08", New Matcher(New String() {"00", "01"}))
                .Add("0E", New Matcher(New String() {"00", "01"}))
                .Add("54", New Matcher(New String() {"00", "01"}))
                .Add("00", New Matcher(New String() {"00", "01"}))
                .Add("0D", New Matcher(New String() {"00", "01"}))
                .Add("56", New Matcher(New String() {"00", "01"}))
                .Add("E7", New Matcher(New String() {"00", "01"}))
                .Add("12", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("13", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("30", New Matcher(New String() {"00", "01"}))
                .Add("2B", New Matcher(New String() {"00", "01"}))
                .Add("11", New Matcher(New String() {"00", "01"}))
                .Add("09", New Matcher(New String() {"00", "01"}))
                .Add("1A", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("1B", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("0A", New Matcher(New String() {"00", "01"}))
                .Add("1C", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("1D", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("34", New Matcher(New String() {"00", "01"}))
                .Add("2F", New Matcher(New String() {"00", "01"}))
                .Add("06", New Matcher(New String() {"00", "01"}))
                .Add("16", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("17", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("31", New Matcher(New String() {"00", "01"}))
                .Add("2C", New Matcher(New String() {"00", "01"}))
                .Add("52", New Matcher(New String() {"00", "01"}))
                .Add("05", New Matcher(New String() {"00", "01"}))
                .Add("14", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("15", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("F0|98", New Matcher(New String() {"00", "01"}))
                .Add("07", New Matcher(New String() {"00", "01"}))
                .Add("18", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("19", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("36", New Matcher(New String() {"00", "01"}))
                .Add("37", New Matcher(New String() {"00", "01"}))
                .Add("0B", New Matcher(New String() {"00", "01"}))
                .Add("1E", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("1F", New Matcher(New Regex("^(\d|[a-f]){2}$")))
                .Add("32", New Matcher(New String() {"00", "01"}))
                .Add("2E", New Matcher(New String() {"00", "01"}))
                .Add("33", New Matcher(New String() {"00", "01"}))
                .Add("F0|52", New Matcher(New String() {"00", "01"}))
                .Add("F0|53", New Matcher(New String() {"00", "01"}))
                .Add("F0|54", New Matcher(New String() {"00", "01"}))
                .Add("F0|8D", New Matcher(New String() {"00", "01"}))
                .Add("0F", New Matcher(New String() {"00", "01"}))
                .Add("F0|15", New Matcher(New String() {"00", "01"}))
                .Add("F0|24", New Matcher(New String() {"00", "01"}))
                .Add("F0|25", New Matcher(New String() {"00", "01"}))
                .Add("F1|3D", New Matcher(New String() {"00", "01"}))
                .Add("38", New Matcher(New String() {"01", "00"}))
                .Add("PagerMotor", New Matcher(New String() {"Enabled", "Disabled"}))
                .Add("F0|92", New Matcher(New String() {"00", "02"}))
                .Add("F1|CC", New Matcher(New String() {"00", "03"}))
                .Add("2D", New Matcher(New String() {"00", "01", "02"}))
                .Add("ButtonBT", New Matcher(New String() {"Enabled", "Disabled"}))
                .Add("ButtonMinus", New Matcher(New String() {"Enabled", "Disabled"}))
                .Add("ButtonPlus", New Matcher(New String() {"Enabled", "Disabled"}))
                .Add("ScanLED", New Matcher(New String() {"Enabled", "Disabled"}))
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the configured barcode file and empties the in-memory rows. Reads scannerConfig, so
    ''' OpenConn must have run first.
    ''' </summary>
    Public Overrides Function ClearData() As Boolean
        Dim bRet As Boolean = False

        ' Each condition guards the next: without a BarcodeFile value there is nothing to delete,
        ' and the result stays False.
        If scannerConfig.ContainsKey("BarcodeFile") AndAlso Not scannerConfig("BarcodeFile") Is Nothing AndAlso Not String.IsNullOrEmpty(scannerConfig("BarcodeFile").Value) Then
            ' Only a leading backslash is trimmed here, so "\bc.txt" and "bc.txt" both resolve
            ' under barcodesPath rather than being treated as a rooted path.
            Dim fiBarcodeFile = New FileInfo(Path.Combine(barcodesPath, scannerConfig("BarcodeFile").Value.TrimStart("\"c)))

            If fiBarcodeFile.Exists Then
                Try
                    fiBarcodeFile.Delete()
                    ' True only when the file existed and was deleted. A missing file or a failed
                    ' delete both give False.
                    bRet = True
                Catch ex As Exception
                    bRet = False
                End Try
            End If
        End If

        ' Rows are cleared whether or not the file was deleted, so a caller holding the table from
        ' pInhaltAll sees it empty.
        If Not Me.bc Is Nothing Then
            bc.Rows.Clear()
        End If

        Return bRet
    End Function

    Public Overrides Function CloseConn() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Rereads the whole barcode file on every call, then reports whether the read produced any
    ''' rows.
    ''' </summary>
    Public Overrides Function DataAvailable() As Boolean
        ReadAll()
        Return (Me.pAnzahlSaetze > 0)
    End Function

    Public Overrides Function GetDriverName() As String

    End Function

    ''' <summary>
    ''' Returns the constant ID for LOCAL_ID, identity numbers 1100-1103 from ixsaNia.ini, and any
    ''' other known number from Config.ini. Example: GetParam(2) looks up key "8C"; if Config.ini
    ''' has no "8C" entry, the matcher for "8C" supplies the default value.
    ''' </summary>
    Public Overrides Function GetParam(ByVal param As Integer) As String
        Dim getStr As String

        If param = SerialParameters.LOCAL_ID Then  ' getID
            Return ID
        ElseIf param = 1100 Or param = 1101 Or param = 1102 Or param = 1103 Then
            If param = 1100 Then
                getStr = iwrCfg.Configs("IDC").Get("Scannername")
            End If
            If param = 1101 Then
                getStr = iwrCfg.Configs("IDC").Get("User")
            End If
            If param = 1102 Then
                getStr = iwrCfg.Configs("IDC").Get("Group")
            End If
            If param = 1103 Then
                getStr = iwrCfg.Configs("IDC").Get("Location")
            End If
            Return getStr
        End If

        ' Numbers missing from parameterMap are rejected. Numbers that are present need
        ' scannerConfig, which OpenConn fills.
        If Not parameterMap.ContainsKey(param) Then
            Throw New ArgumentException("Der übergebene Parameter exisitert nicht für diesen Scanner!")
        End If

        If Not scannerConfig.ContainsKey(parameterMap(param)) Then
            Return parameterMatchers(parameterMap(param)).getDefault()
        Else
            Return scannerConfig(parameterMap(param)).Value
        End If
    End Function


    Public Overrides Function GetPortNames() As String()
        Throw New NotSupportedException("Dieses Funktion wird von dem Scanner nicht unterstützt!")
    End Function

    Public Overrides Function GetTime() As Date
        Throw New NotSupportedException("Dieses Funktion wird von dem Scanner nicht unterstützt!")
    End Function

    ''' <summary>
    ''' Copies from the scanner drive to a local folder. The file name part is used as a search
    ''' pattern, so GetFile("\Data\*.txt", "C:\In", False) copies every .txt file in "E:\Data\" to
    ''' "C:\In\".
    ''' </summary>
    Public Overrides Function GetFile(ByVal quellPfad As String, ByVal zielPfad As String, ByVal Delete As Boolean) As Boolean
        Dim Filename As String = IO.Path.GetFileName(quellPfad)
        Dim quellVerzeichnis As String = IO.Path.GetDirectoryName(quellPfad)

        Return get_Files(quellVerzeichnis, Filename, zielPfad, Delete)
    End Function

    ''' <summary>
    ''' Reverse of GetFile: the local source path is split into folder and pattern, and the target
    ''' folder on the scanner drive gets the drive prefix.
    ''' </summary>
    Public Overrides Function SendFile(ByVal quellPfad As String, ByVal zielPfad As String, ByVal Delete As Boolean) As Boolean
        Dim Filename As String = IO.Path.GetFileName(quellPfad)
        Dim quellVerzeichnis As String = IO.Path.GetDirectoryName(quellPfad)

        Return set_Files(quellVerzeichnis, Filename, zielPfad, Delete)
    End Function

    ''' <summary>
    ''' Only comPort is used. Baud rate, delegates and serial parameters are ignored by a
    ''' drive-based device. Must run before OpenConn, which reads driveLetter.
    ''' </summary>
    Public Overrides Sub Init(ByVal comPort As String, ByVal baudRate As Integer, Optional ByVal delegates As IDelegates = Nothing, Optional ByVal serialPrameters As SerialParameters = Nothing)
        driveLetter = comPort
        driveRoot = Environment.GetEnvironmentVariable("CS4070_DRIVEROOT")
        ' With the variable set, "E" becomes driveRoot combined with "E", which stands in for the
        ' drive.
        If Not String.IsNullOrEmpty(driveRoot) Then driveLetter = Path.Combine(driveRoot, comPort)

        ' comPort carries a bare drive letter. "E" gives "E:\Parameters\ixsaNia.ini".
        Dim iwrCfgPath = Path.Combine(driveLetter + Path.VolumeSeparatorChar + Path.DirectorySeparatorChar + PARAMDIR, IWRCONFIG)

        ' A missing identity file is created with an empty IDC section, so GetParam and SetParam
        ' for 1100-1103 always find the section.
        If Not File.Exists(iwrCfgPath) Then
            iwrCfg = New IniConfigSource()
            iwrCfg.AddConfig("IDC")
            CType(iwrCfg, IniConfigSource).Save(iwrCfgPath)
        Else
            iwrCfg = New IniConfigSource(iwrCfgPath)
        End If

        ' Makes every IDC Set in SetParam write to the file immediately, without a separate save
        ' call.
        iwrCfg.AutoSave = True
    End Sub

    ''' <summary>
    ''' Checks the drive, creates any missing folders and files, and loads the settings and barcode
    ''' parser. Each failure throws instead of returning False, so a True result means the instance
    ''' is ready for parameter and data calls.
    ''' </summary>
    Public Overrides Function OpenConn() As Boolean
        If String.IsNullOrEmpty(driveLetter) Then
            Throw New ArgumentException("Das Laufwerk, das dem Scanner zugeordnet ist, wurde nicht definiert!")
        End If

        If Not Directory.Exists(driveLetter + Path.VolumeSeparatorChar + Path.DirectorySeparatorChar) Then
            Throw New IOException($"Der Laufwerksbuchstabe {driveLetter} existiert nicht!")
        End If

        ' The removable-drive check applies only to real drives. With driveRoot set, a plain
        ' folder is accepted.
        If String.IsNullOrEmpty(driveRoot) Then
            Dim driveInfo = New DriveInfo(driveLetter)

            If Not (driveInfo.DriveType = DriveType.Removable And driveInfo.IsReady) Then
                Throw New IOException($"Das Laufwerk mit dem Buchstaben {driveLetter} ist kein Wechsellaufwerk oder nicht bereit!")
            End If
        End If

        parametersPath = driveLetter + Path.VolumeSeparatorChar + Path.DirectorySeparatorChar + PARAMDIR

        barcodesPath = driveLetter + Path.VolumeSeparatorChar

        Dim parameter = New DirectoryInfo(parametersPath)

        If Not parameter.Exists Then
            parameter.Create()
        End If

        Dim barcodes = New DirectoryInfo(barcodesPath)

        If barcodes.Exists = False Then
            barcodes.Create()
        End If

        Dim fiConfig = New FileInfo(Path.Combine(parameter.FullName, CONFIGFILE))

        If Not fiConfig.Exists Then
            ' Create returns an open stream. Disposing it at once releases the file before the
            ' parser and writer open it.
            fiConfig.Create().Dispose()
        End If

        Dim cfgParser = New ConfigParser(New LineReader(fiConfig.FullName))
        Me.scannerConfig = cfgParser.Parse()
        ' The writer targets the same file that was just parsed, so each later write replaces
        ' Config.ini with the in-memory entries.
        cfgWriter = New ConfigWriter(New LineWriter(fiConfig.FullName))
        Dim fiBarcodeFile As FileInfo

        ' A barcode file name is required. Without one, fiBarcodeFile stays Nothing and the
        ' IOException below is thrown.
        If scannerConfig.ContainsKey("BarcodeFile") AndAlso Not scannerConfig("BarcodeFile") Is Nothing AndAlso Not String.IsNullOrEmpty(scannerConfig("BarcodeFile").Value) Then
            fiBarcodeFile = New FileInfo(Path.Combine(barcodes.FullName, scannerConfig("BarcodeFile").Value.Trim("\"c)))
        End If

        If Not fiBarcodeFile Is Nothing Then
            If Not fiBarcodeFile.Exists Then
                ' An empty barcode file is created so the first ReadAll finds a file with no rows.
                fiBarcodeFile.Create().Dispose()
            End If
        Else
            Throw New IOException("Es ist keine Barcode Datei konfiguriert oder auf sie kann nicht zugegriffen werden!")
        End If

        ' Expects CodeID, TimeFormat, DateFormat and Separator to be present in Config.ini. An
        ' empty TimeFormat or DateFormat turns that field off through the flag passed with it.
        ' Separator contributes only its first character.
        bcParser = New BarcodeParser(
            IIf(scannerConfig("CodeID").Value = "Enabled", True, False),
            IIf(String.IsNullOrEmpty(scannerConfig("TimeFormat").Value), False, True),
            scannerConfig("TimeFormat").Value.ToCharArray,
            IIf(String.IsNullOrEmpty(scannerConfig("DateFormat").Value), False, True),
            scannerConfig("DateFormat").Value.ToCharArray,
            CChar(scannerConfig("Separator").Value),
            New LineReader(fiBarcodeFile.FullName)
        )

        Return True
    End Function

    ''' <summary>
    ''' Folder paths get a trailing backslash so each file name can be appended directly. Example:
    ''' scPath "\Data" becomes "\Data\", then "E:\Data\".
    ''' </summary>
    Private Function get_Files(ByVal scPath As String, ByVal scFiles As String, ByVal pcPath As String, ByVal bDelete As Boolean) As Boolean
        If pcPath.EndsWith("\") = False Then
            pcPath = pcPath & "\"
        End If

        If scPath.EndsWith("\") = False Then
            scPath = scPath & "\"
        End If

        ' The drive letter is stored without a colon, so the volume separator is added here.
        scPath = driveLetter + Path.VolumeSeparatorChar + scPath

        Try
            Dim Dir As New DirectoryInfo(scPath)

            For Each Files As FileInfo In Dir.GetFiles(scFiles)

                Try
                    ' Searches again by exact name so that a file removed after the folder was
                    ' listed is skipped.
                    If Dir.GetFiles(Files.Name).Length > 0 Then
                        If Not Directory.Exists(pcPath) Then
                            Directory.CreateDirectory(pcPath)
                        End If

                        ' Overwrites an existing target. The source is deleted only after the
                        ' copy, so a failed copy leaves the source in place.
                        File.Copy(Files.FullName, pcPath & Files.Name, True)
                        If bDelete = True Then
                            File.Delete(Files.FullName)
                        End If
                    End If
                Catch ex As Exception
                    ' The outer Catch also catches this ScannerException. The caller sees no
                    ' exception, only the message box and False, and files handled before the
                    ' failing one remain copied.
                    Throw New ScannerInterface.ScannerException("Ausnahme bei Datei '" + Files.FullName + "' aufgetreten. Ev. ist die Datei im Zugriff.", ex)
                End Try
            Next
        Catch ex As Exception
            MsgBox("Fehler '" + ex.Message + "'" & vbCrLf & vbCrLf & "Prüfen Sie bitte ob eine Verbindung zum Scanner besteht!")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Mirror of get_Files with the roles swapped: the local folder is listed, and the drive folder
    ''' is the target. It is created when missing, and existing files there are overwritten.
    ''' </summary>
    Private Function set_Files(ByVal pcPath As String, ByVal pcFiles As String, ByVal scPath As String, ByVal bDelete As Boolean) As Boolean
        If pcPath.EndsWith("\") = False Then
            pcPath = pcPath & "\"
        End If

        If scPath.EndsWith("\") = False Then
            scPath = scPath & "\"
        End If

        ' The volume separator is added here because the drive letter is stored without one.
        scPath = driveLetter + Path.VolumeSeparatorChar + scPath

        Try
            Dim Dir As New DirectoryInfo(pcPath)

            For Each Files As FileInfo In Dir.GetFiles(pcFiles)
                Try
                    If Dir.GetFiles(Files.Name).Length > 0 Then
                        If Not Directory.Exists(scPath) Then
                            Directory.CreateDirectory(scPath)
                        End If

                        File.Copy(Files.FullName, scPath & Files.Name, True)
                        If bDelete = True Then
                            File.Delete(Files.FullName)
                        End If
                    End If
                Catch ex As Exception
                    Throw New ScannerInterface.ScannerException("Ausnahme bei Datei '" + Files.FullName + "' aufgetreten. Ev. ist die Datei im Zugriff.", ex)
                End Try
            Next
        Catch ex As Exception
            MsgBox("Fehler '" + ex.Message + "'" & vbCrLf & vbCrLf & "Prüfen Sie bitte ob eine Verbindung zum Scanner besteht!")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Row count of the last parsed table, or 0 before the first ReadAll.
    ''' </summary>
    Public Overrides ReadOnly Property pAnzahlSaetze() As Integer
        Get
            If Me.bc Is Nothing Then
                Return 0
            Else
                Return Me.bc.Rows.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' pComBaud, pComParameter, pComPort and pDebugging do nothing on this device: the getters
    ''' return fixed values and the setters discard the input.
    ''' </summary>
    Public Overrides Property pComBaud() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overrides Property pComParameter() As SerialParameters
        Get
            Return Nothing
        End Get
        Set(ByVal Value As SerialParameters)

        End Set
    End Property

    Public Overrides Property pComPort() As String
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Overrides Property pDebugging() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Returns the live table, not a copy. A later ReadAll clears its rows before replacing it, so
    ''' an old reference ends up empty.
    ''' </summary>
    Public Overrides ReadOnly Property pInhaltAll() As System.Data.DataTable
        Get
            Return Me.bc
        End Get
    End Property

    Public Overrides Function Polling(ByVal [switch] As Boolean) As Boolean
        Throw New NotSupportedException("Dieses Funktion wird von dem Scanner nicht unterstützt!")
    End Function

    Public Overrides Property pPollingIntervall() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Overrides ReadOnly Property pRawData As Byte()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Parses the whole barcode file again into a new table. Requires OpenConn, which builds
    ''' bcParser.
    ''' </summary>
    Public Overrides Function ReadAll() As Boolean
        If Not Me.bc Is Nothing Then
            Me.bc.Rows.Clear()
        End If

        Me.bc = Me.bcParser.Parse()

        Return True
    End Function

    ''' <summary>
    ''' Validates and applies every entry in memory before a single write to Config.ini. If an entry
    ''' fails, the exception stops the loop before the write, but earlier entries stay changed in
    ''' scannerConfig and are written by the next successful write. Identity numbers 1100-1103 are
    ''' not in parameterMap, so here they throw.
    ''' </summary>
    Public Overrides Function SetMultParam(paramValues As Dictionary(Of Integer, String)) As Boolean
        For Each entry As KeyValuePair(Of Integer, String) In paramValues
            SetParamInternal(entry.Key, entry.Value)
        Next

        cfgWriter.Configuration = Me.scannerConfig.Values
        cfgWriter.WriteConfig()

        Return True
    End Function

    Public Overrides Function SetParam(ByVal param As Integer, ByVal wert As String) As Boolean

        ' Identity values skip validation and Config.ini. AutoSave, set in Init, writes each one
        ' to ixsaNia.ini straight away.
        If param = 1100 Then
            iwrCfg.Configs("IDC").Set("Scannername", wert)
            Return True
        End If
        If param = 1101 Then
            iwrCfg.Configs("IDC").Set("User", wert)
            Return True
        End If
        If param = 1102 Then
            iwrCfg.Configs("IDC").Set("Group", wert)
            Return True
        End If
        If param = 1103 Then
            iwrCfg.Configs("IDC").Set("Location", wert)
            Return True
        End If

        SetParamInternal(param, wert)

        ' The whole collection is written, not just the changed entry.
        cfgWriter.Configuration = Me.scannerConfig.Values
        cfgWriter.WriteConfig()

        Return True
    End Function

    ''' <summary>
    ''' Checks in order: OpenConn has run, the number is known, and the value passes the key's
    ''' matcher. Only then is scannerConfig changed. Example: SetParamInternal(2, "03") maps to
    ''' "8C", whose list allows only "00" to "02", so an ArgumentException is thrown and nothing
    ''' changes.
    ''' </summary>
    Private Sub SetParamInternal(ByVal param As Integer, ByVal wert As String)
        If Me.scannerConfig Is Nothing Then
            Throw New InvalidOperationException("Open() wurde nicht erfolgreich ausgeführt!")
        End If

        If Not parameterMap.ContainsKey(param) Then
            Throw New ArgumentException($"Der Parameter mit der Nummer {param} ist nicht vorhanden!")
        End If

        If Not parameterMatchers(parameterMap(param)).Match(wert) Then
            Throw New ArgumentException($"Der Parameter {param} akzeptiert den Wert {wert} nicht!")
        End If

        If Not scannerConfig.ContainsKey(parameterMap(param)) Then
            ' A new entry gets an identifier made from the key, with "|" replaced by "," and a
            ' trailing comma: "F1|43" becomes "F1,43,", and "8C" becomes "8C,".
            scannerConfig.Add(parameterMap(param), New Parameter("ScanParam", wert, parameterMap(param).Replace("|"c, ","c) & ","))
        Else
            scannerConfig(parameterMap(param)).Value = wert
        End If
    End Sub

    ''' <summary>
    ''' The device has no settable clock, so SetTime, GetTime, GetPortNames and Polling all throw
    ''' NotSupportedException.
    ''' </summary>
    Public Overrides Function SetTime(ByVal datum As Date) As Boolean
        Throw New NotSupportedException("Dieses Funktion wird von dem Scanner nicht unterstützt!")
    End Function
End Class
