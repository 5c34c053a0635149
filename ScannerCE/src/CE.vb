' Reads scan bookings from the first device connected to the PC and offers them to the scanner
' interface as rows of one shared DataTable. ReadAll copies booking files from six fixed device
' folders into a local temp folder. It normalises each line with checkAufbau, splits it at ";" and
' fills inhaltAll, which pAnzahlSaetze and pInhaltAll then expose. ClearData walks the same six
' folder and pattern pairs and deletes what it finds, so running it before ReadAll discards
' bookings that were not read. GetFile and SendFile split a path and hand it to get_CeFiles or
' set_CeFiles, and each device operation creates and disposes its own RemoteDeviceManager. The
' serial-port members are empty, return fixed values or throw.
Imports ScannerInterface
Imports Logging
Imports System.Text
Imports System.Data
Imports System.IO
Imports System.Devices
Imports System.Threading

Public Class CE
    Inherits ScannerInterface.TerminalAdapter

    ''' <summary>
    ''' Each instance gets a logger named after its runtime type, and every method logs with the
    ''' type and the current method name as a prefix.
    ''' </summary>
    Private logmanager As IWRLogManager = IWRLogManager.getInstance
    Private logger As ILogAbstract = Me.logmanager.getLogger(Me.GetType())

#Region "Variablen Definition"
    Private debugging As Boolean = False
    ''' <summary>
    ''' -1 is the only value below 1 that the pPollingIntervall setter accepts. The value is only
    ''' stored and read back in this class.
    ''' </summary>
    Private pollingIntervall As Integer = -1
    ''' <summary>
    ''' Created with its fixed columns in the constructor. ReadAll clears and refills it, and the
    ''' properties hand out this same instance.
    ''' </summary>
    Private inhaltAll As DataTable = Nothing
#End Region

#Region "CE Terminal Befehle SIOTYP1"

    '--- CE Files ---
    Const CEBOOKING_PATH = "My Documents\pdaControl\"
    ''' <summary>
    ''' The three base folders, plus an "upload\" subfolder under each, give the six locations used
    ''' by ReadAll and ClearData. In the base folders only this file name is matched, while in the
    ''' upload folders every file is.
    ''' </summary>
    Const CEBOOKING_FILE = "bookings.csv"
    Const CEBOOKING_PATH2 = "Application\pdaControl\"
    Const CEBOOKING_PATH3 = "Backup\my documents\pdaControl\"

    ''' <summary>
    ''' The table gets this many field columns after scan.barcode and scan.timestamp, so 32 columns
    ''' in all. This is why ReadAll caps a split line at 31 parts: one for the timestamp and 30 for
    ''' the fields.
    ''' </summary>
    Const ANZAHL_FELDER = 30

    'SIO Typ 1
    'Aufbau der Rückgabepackete
    'SOH CMD ST P1 P3 P3 ETX LRCC
    'SOH CMD ST P1 P3 ETX LRCC
    'SOH CMD ST P1 STX P1 <Daten> ETX LRCC
    Const STATUS_OK As Integer = &H0                       'Kein Error
    ''' <summary>
    ''' Written in hex, these codes are the negative Integers -1, -2, -3, -4, -7, -8 and -9.
    ''' BestimmeException turns each one into its own message.
    ''' </summary>
    Const COMMUNICATIONS_ERROR As Integer = &HFFFFFFFF     'Communication Error 
    Const BAD_PARAM As Integer = &HFFFFFFFE                'Ungültiger Parameter
    Const SETUP_ERROR As Integer = &HFFFFFFFD              'unbekannter Gerätestatus    
    Const INVALID_COMMAND_NUMBER As Integer = &HFFFFFFFC   'Unbekannter Parameter 
    Const COMMAND_LRC_ERROR As Integer = &HFFFFFFF9        'Prüfsummen- /CRC-Fehler
    Const RECEIVED_CHARACTER_ERROR As Integer = &HFFFFFFF8 'unbekanntes Zeichen empfangen
    Const GENERAL_ERROR As Integer = &HFFFFFFF7            'Allgemeiner Fehler (siehe 6.1)

    ''' <summary>
    ''' Unlike the codes above, these two are small positive numbers. BestimmeException maps them
    ''' the same way.
    ''' </summary>
    Const FILE_NOT_FOUND As Integer = &H2 'Datei nicht gefunden
    Const ACCESS_DENIED As Integer = &H5  'Zugriff verweigert

#End Region

    ''' <summary>
    ''' ReadAll writes cells by position, so the column order set here matters: barcode (the whole
    ''' line) is 0, timestamp is 1 and field1 to field30 are 2 to 31.
    ''' </summary>
    Sub New()
        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "NEW START")
        Me.inhaltAll = New DataTable
        Me.inhaltAll.Columns.Add("scan.barcode", GetType(String))
        Me.inhaltAll.Columns.Add("scan.timestamp", GetType(DateTime))
        For index = 1 To CE.ANZAHL_FELDER
            Me.inhaltAll.Columns.Add("scan.field" + index.ToString, GetType(String))
        Next
        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "NEW ENDE")
    End Sub

#Region "CE Befehle SIOTYP1 Helper"

    ''' <summary>
    ''' Only builds the exception and hands it back, and callers throw it themselves. A code not
    ''' listed here, zero included, falls to Case Else and gets the generic message.
    ''' </summary>
    Private Function BestimmeException(ByVal errorCode As Integer) As ApplicationException
        Dim exeption As ScannerException

        Select Case (errorCode)
            Case CE.COMMUNICATIONS_ERROR
                exeption = New ScannerException("Communication error.")
            Case CE.BAD_PARAM
                exeption = New ScannerException("Wrong parameter.")
            Case CE.SETUP_ERROR
                exeption = New ScannerException("Unknown device status.")
            Case CE.INVALID_COMMAND_NUMBER
                exeption = New ScannerException("Unknown parameter.")
            Case CE.COMMAND_LRC_ERROR
                exeption = New ScannerException("CRC Check failed.")
            Case CE.RECEIVED_CHARACTER_ERROR
                exeption = New ScannerException("Unknown character received.")
            Case CE.GENERAL_ERROR
                exeption = New ScannerException("Unknown error.")
            Case CE.FILE_NOT_FOUND
                exeption = New ScannerException("File not found.")
            Case CE.ACCESS_DENIED
                exeption = New ScannerException("Access denied.")
            Case Else
                'ansonsten allgemeiner Fehler
                exeption = New ScannerException("Unknown error")
        End Select
        Return exeption
    End Function

#End Region

#Region "CE Befehle SIOTYP1"


    ''' <summary>
    ''' No connection is kept between calls, because each device operation opens and disposes its
    ''' own manager. So this just reports success.
    ''' </summary>
    Public Overrides Function CloseConn() As Boolean
        Try
            Return True
        Catch ex As Exception
            Throw New ScannerException("Error while close connection", ex)
        End Try
    End Function

    ''' <summary>
    ''' Kommando SIOTYP1
    ''' Diese Funktion ist nicht realisiert!
    ''' </summary>
    ''' <returns></returns>
    ''' 
    Public Overrides Function DataAvailable() As Boolean
        Throw New ScannerException("Function DataAvailable not available.")
    End Function

    ''' <summary>
    ''' Befehl SIOTYP1
    ''' PDAGetParameter Parameter anfragen und abspeichern (DAT Datei oder alto Kommando 218)
    ''' </summary>
    ''' <param name="param">Zu setzender Parameter</param>
    ''' <returns>Rückgabewert des Kommandos (alter Wert)</returns>
    ''' 
    Public Overrides Function GetParam(param As Integer) As String

        ' 0 means success. Any other value is passed to BestimmeException and thrown.
        Dim intErr As Integer = 0

        Dim strBuf As String = Nothing
        ' Only LOCAL_ID is answered, with a fixed string. Every other parameter becomes BAD_PARAM,
        ' so the caller gets a ScannerException with "Wrong parameter.".
        Select Case param
            Case ScannerInterface.SerialParameters.LOCAL_ID
                strBuf = "000000000000CETE"
            Case Else
                intErr = BAD_PARAM
        End Select

        If intErr = 0 Then
            Return strBuf
        Else
            Throw BestimmeException(intErr)
        End If

    End Function

    Public Overrides Function GetTime() As DateTime
        ' Throws NotSupportedException rather than ScannerException, so a caller that catches only
        ' ScannerException does not catch this one.
        Throw New NotSupportedException("Function not supported!")
    End Function

    ''' <summary>
    ''' Öffnen der seriellen Schnittstelle
    ''' </summary>
    ''' <returns></returns>
    ''' 
    Public Overrides Function OpenConn() As Boolean
        ' Does not contact the device. Each operation checks for itself whether a device is
        ' connected.
        Return True
    End Function

    Public Overrides ReadOnly Property pAnzahlSaetze As Integer
        Get
            ' Rows from the last ReadAll. It is 0 before the first ReadAll and right after a
            ' ReadAll that found no connected device.
            Return Me.inhaltAll.Rows.Count
        End Get
    End Property

    Public Overrides Property pDebugging As Boolean
        Get
            Return Me.debugging
        End Get

        Set(value As Boolean)
            Dim intErr As Integer
            If intErr < 0 Then
                Throw BestimmeException(intErr)
            End If
            Me.debugging = value
        End Set
    End Property

    Public Overrides ReadOnly Property pInhaltAll As DataTable
        Get
            ' Hands out the live table, not a copy. A later ReadAll clears and refills the very
            ' object a caller already holds.
            Return Me.inhaltAll
        End Get
    End Property

    ''' <summary>
    ''' Kommando SIOTYP1
    ''' Diese Funktion ist nicht realisiert!
    ''' </summary>
    ''' <returns></returns>
    ''' 
    Public Overrides Function Polling(switch As Boolean) As Boolean
        Throw New ScannerException("Function not available.")
    End Function

    Public Overrides Property pPollingIntervall As Integer
        Get
            Return pollingIntervall
        End Get
        Set(value As Integer)
            ' Accepts any positive value or -1. For example, 500 is stored, while 0 or -5 first
            ' resets the interval to -1 and then throws, so the old value is not kept.
            If value > 0 Or value = -1 Then
                pollingIntervall = value
            Else
                pollingIntervall = -1
                Throw New WrongParameterException("Intervall to short.")
            End If

        End Set
    End Property

    Public Overrides ReadOnly Property pRawData As Byte()
        Get
            Throw New ScannerException("Function not available.")
        End Get
    End Property

    ''' <summary>
    ''' Zu Beginn - ARINIT
    ''' </summary>
    ''' <returns></returns>
    ''' 
    Public Overrides Function ReadAll() As Boolean
        ' ReadAll.
        Dim rd As DataRow
        Dim rdevice As System.Devices.RemoteDevice = Nothing
        Dim rdMang As RemoteDeviceManager = Nothing
        'my/documents/pdacontrol/
        Dim ergebnis As String
        Dim line As String
        Dim sr As StreamReader
        ' Becomes True only after at least one file has been read to its end. A connected device
        ' with no matching files therefore still returns False.
        Dim ret_ERGEBNIS As Boolean = False
        ' Records the current stage so that the error logs in the handlers below show where the
        ' failure happened.
        Dim MyStep As String = "Start"
        Dim strErrMessage As String

        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL")

        Try
            ' Local folder under the user's local application data where device files are copied
            ' before they are parsed.
            Dim tempdir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ixsaNia\IDC\tmp\"
            MyStep = "INIT"
            Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL " + MyStep)

            ' Emptied before any device access. After a failure the table is empty or holds only
            ' the rows added before the error.
            Me.inhaltAll.Clear()

            '----- Temporäres Verzeichnis anlegen -----------
            If Not Directory.Exists(tempdir) Then
                Directory.CreateDirectory(tempdir)
            End If

            MyStep = "CONNECT"
            rdMang = New System.Devices.RemoteDeviceManager
            MyStep = "FIRST CONNECTED"
            ' Returns Nothing when no device is attached. In that case the check below skips the
            ' transfer and the method returns False without an exception.
            rdevice = rdMang.Devices.FirstConnectedDevice

            If Not rdevice Is Nothing AndAlso (rdevice.Status = DeviceStatus.Connected) Then

                ' ---------------- Transfer Files -----------------
                For index = 1 To 6

                    ' Choose counts from 1, so indexes 1 to 3 pick the base folders and 4 to 6
                    ' their upload subfolders. It returns an Object, hence the ToString.
                    Dim CE_Path As String = Choose(index, Me.CEBOOKING_PATH, Me.CEBOOKING_PATH2, Me.CEBOOKING_PATH3,
                                                   Me.CEBOOKING_PATH + "upload\", Me.CEBOOKING_PATH2 + "upload\", Me.CEBOOKING_PATH3 + "upload\").ToString
                    Dim CE_File As String = Choose(index, Me.CEBOOKING_FILE, Me.CEBOOKING_FILE, Me.CEBOOKING_FILE, "*.*", "*.*", "*.*").ToString

                    MyStep = "STATUS"

                    ' Checked again on each pass because the device can disconnect during the
                    ' loop. The EndWhile label sits just before Next, so the GoTo skips only this
                    ' folder and the loop goes on with the next index.
                    If Not rdevice.Status = DeviceStatus.Connected Then
                        GoTo EndWhile
                    End If

                    MyStep = "READALL ENUM"
                    Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL ENUM " + CE_Path + CE_File)
                    If RemoteDirectory.Exists(rdevice, CE_Path) Then
                        Dim files As String() = RemoteDirectory.GetFiles(rdevice, CE_Path, CE_File)

                        For i = 0 To files.Length - 1
                            MyStep = "READ " + files(i)
                            Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READ " + files(i))
                            ' In a base folder only the exact booking file name is accepted,
                            ' ignoring case. In an upload folder every listed file is accepted.
                            If files(i).ToLower = Me.CEBOOKING_FILE.ToLower Or CE_Path.IndexOf("upload\") <> -1 Then

                                ' Multiple Files
                                Dim ceFile As String = files(i)

                                MyStep = "COPY"
                                Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL " & MyStep)
                                ' Overwrites an older copy in the temp folder. The same name, such
                                ' as bookings.csv from two base folders, reuses one temp file,
                                ' which is fully read before the next copy.
                                RemoteFile.CopyFileFromDevice(rdevice, CE_Path + "\" + ceFile, tempdir + ceFile, True)

                                ' Decoded with the system's default ANSI code page.
                                sr = New StreamReader(tempdir + ceFile, System.Text.Encoding.Default)
                                Try
                                    MyStep = "FILE READLine"
                                    ' The first line is only logged and does not become a row. A
                                    ' file with three lines yields two rows.
                                    ergebnis = sr.ReadLine
                                    Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL DATA:<" + ergebnis + "<")
                                    Do
                                        ' ReadLine returns Nothing at the end of the file. That
                                        ' last value is still logged before the loop ends.
                                        ergebnis = sr.ReadLine
                                        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "READALL DATA:<" + ergebnis + "<")

                                        If Not ergebnis Is Nothing Then
                                            MyStep = "FILE READ Check"
                                            rd = Me.inhaltAll.NewRow

                                            ' Puts the line into the "date;value;value" form, so
                                            ' that part 0 of the split is always a date string.
                                            line = Me.checkAufbau(ergebnis)

                                            Dim elements As String() = line.Split(";")
                                            Dim anzElements As Integer = elements.Length
                                            ' 31 parts fill columns 1 to 31 (timestamp plus field1
                                            ' to field30). Any further parts are dropped.
                                            If anzElements > 31 Then
                                                anzElements = 31
                                            End If
                                            rd.Item(0) = line
                                            For j = 0 To anzElements - 1
                                                ' Column 1 is the DateTime column, so part 0 is
                                                ' converted on assignment, and a failed conversion
                                                ' lands in the Catch below. For "26.05.2016
                                                ' 11:12:10;ABC;12", the timestamp gets the date,
                                                ' field1 "ABC" and field2 "12".
                                                rd.Item(j + 1) = elements(j)
                                            Next

                                            Me.inhaltAll.Rows.Add(rd)
                                        End If
                                    Loop While Not ergebnis Is Nothing

                                    sr.Close()
                                    ' OK - es muss gelesen worden sein
                                    ret_ERGEBNIS = True
                                Catch ex As Exception
                                    strErrMessage = ex.Message
                                    If Not ex.InnerException Is Nothing Then
                                        strErrMessage = strErrMessage + "," + ex.InnerException.Message
                                    End If
                                    Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR***" + MyStep + ":" + strErrMessage)
                                    Try
                                        MyStep = "Close FILE"
                                        sr.Close()
                                    Catch exe As Exception
                                        strErrMessage = exe.Message
                                        If Not exe.InnerException Is Nothing Then
                                            strErrMessage = strErrMessage + "," + exe.InnerException.Message
                                        End If
                                        Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR***" + MyStep + ":" + strErrMessage)
                                    End Try
                                    ' Leaves the method at once, but the Finally below still
                                    ' disposes the device objects. Rows already added stay in the
                                    ' table.
                                    Return False
                                End Try
                            End If
                        Next
                    End If

EndWhile:
                Next
            End If
        Catch rapiEx As RapiException
            strErrMessage = rapiEx.Message
            If Not rapiEx.InnerException Is Nothing Then
                strErrMessage = strErrMessage + "," + rapiEx.InnerException.Message
            End If
            Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR***" + MyStep + ":" + strErrMessage)
            ret_ERGEBNIS = False

        Catch ex As Exception
            strErrMessage = ex.Message
            If Not ex.InnerException Is Nothing Then
                strErrMessage = strErrMessage + "," + ex.InnerException.Message
            End If
            Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR***" + MyStep + ":" + strErrMessage)
            ret_ERGEBNIS = False

        Finally
            If Not rdevice Is Nothing Then
                rdevice.Dispose()
                rdevice = Nothing
            End If
            If Not rdMang Is Nothing Then
                rdMang.Dispose()
                rdMang = Nothing
            End If
        End Try

        Return ret_ERGEBNIS
    End Function

    ''' <summary>
    ''' Deletes, without reading them, the files in the same six locations that ReadAll reads. When
    ''' no device is connected nothing is deleted and the method still returns True.
    ''' </summary>
    Public Overrides Function ClearData() As Boolean
        Dim rdevice As System.Devices.RemoteDevice = Nothing
        Dim rdMang As RemoteDeviceManager = Nothing
        Dim strErrMessage As String

        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "CLEARDATA START")

        Try
            rdMang = New System.Devices.RemoteDeviceManager
            rdevice = rdMang.Devices.FirstConnectedDevice

            If Not rdevice Is Nothing AndAlso (rdevice.Status = DeviceStatus.Connected) Then

                For index = 1 To 6

                    Dim CE_Path As String = Choose(index, Me.CEBOOKING_PATH, Me.CEBOOKING_PATH2, Me.CEBOOKING_PATH3,
                                                   Me.CEBOOKING_PATH + "upload\", Me.CEBOOKING_PATH2 + "upload\", Me.CEBOOKING_PATH3 + "upload\").ToString
                    Dim CE_File As String = Choose(index, Me.CEBOOKING_FILE, Me.CEBOOKING_FILE, Me.CEBOOKING_FILE, "*.*", "*.*", "*.*").ToString


                    Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "CLEARDATA ENUM " + CE_Path + CE_File)
                    If RemoteDirectory.Exists(rdevice, CE_Path) Then
                        Dim files As String() = RemoteDirectory.GetFiles(rdevice, CE_Path, CE_File)

                        For i = 0 To files.Length - 1
                            Dim ceFile As String = files(i)
                            'Single File
                            Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "CLEARDATA DELETE " + CE_Path + "\" + ceFile)
                            ' The first failed delete ends the whole loop, so the remaining files
                            ' stay on the device and the method returns False.
                            RemoteFile.Delete(rdevice, CE_Path + "\" + ceFile)
                        Next
                    End If
                Next
            End If
        Catch rapiEx As RapiException
            strErrMessage = rapiEx.Message
            If Not rapiEx.InnerException Is Nothing Then
                strErrMessage = strErrMessage + "," + rapiEx.InnerException.Message
            End If
            Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR*** CLEARDATA:" + strErrMessage)
            Thread.Sleep(500)
            Return False
        Catch ex As Exception
            strErrMessage = ex.Message
            If Not ex.InnerException Is Nothing Then
                strErrMessage = strErrMessage + "," + ex.InnerException.Message
            End If
            Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "***ERROR*** CLEARDATA:" + strErrMessage)
            Thread.Sleep(500)
            Return False
        Finally
            If Not rdevice Is Nothing Then
                rdevice.Dispose()
                rdevice = Nothing
            End If
            If Not rdMang Is Nothing Then
                rdMang.Dispose()
                rdMang = Nothing
            End If
        End Try

        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "CLEARDATA END")
        Return True
    End Function

    ''' <summary>
    ''' Turns a raw booking line into the "date;rest" form. When the line has no ";" and is longer
    ''' than 20 characters, runs of spaces after the date also become ";".
    ''' </summary>
    Private Function checkAufbau(ByVal sValue As String) As String
        'Hier checken die von uns gebrauchten Scantermianl betriebsystem (win32)
        'In das neue Format umzuwandeln, sprich start mit Datum, gefolgt von ";"

        Dim strChar As String
        ' True when the character just looked at in the loop below was a space.
        Dim bBlank As Boolean
        ' Set only when the first 19 characters parse as a date and the line is longer than 19.
        Dim bDatumOk As Boolean = False
        Dim ergebnis As String = sValue
        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "CHECK>" + sValue + "<")

        ' 19 is the length of "dd.MM.yyyy HH:mm:ss". A shorter line cannot start with a date, so
        ' the default date is put in front, for example "12345" becomes "01.01.2000
        ' 00:00:00;12345".
        If sValue.Length >= 19 Then
            'SO könnte es aussehen: 01.01.2000 00:00:00;11111111111
        Else
            sValue = "01.01.2000 00:00:00;" + sValue
        End If

        Try
            Dim strDatum As String = sValue.Substring(0, 19)
            If strDatum.Contains("/") Then
                ' Swaps the first two number groups, for example "05/26/2016 11:12:10" becomes
                ' "26.05.2016 11:12:10".
                strDatum = strDatum.Substring(3, 2) + "." + strDatum.Substring(0, 2) + "." + strDatum.Substring(6)
            End If
            ' CDate parses by the current culture and throws if it cannot, which sends control to
            ' the Catch.
            Dim dateTest As Date = CDate(strDatum)
            ' The character at index 19, the separator after the date, is replaced by ";". A line
            ' of exactly 19 characters makes Substring(20) throw, and the Catch then gives the
            ' default date.
            ergebnis = strDatum + ";" + sValue.Substring(20)
            bDatumOk = True
        Catch ex As Exception
            ' Any failure keeps the line whole behind the default date, for example
            ' "ABCDEFGHIJKLMNOPQRSTUV" becomes "01.01.2000 00:00:00;ABCDEFGHIJKLMNOPQRSTUV".
            ergebnis = "01.01.2000 00:00:00;" + sValue
        End Try

        'Check nur wenn nicht schon ; enthalten ist und Länge größer 20
        If sValue.IndexOf(";") = -1 AndAlso sValue.Length > 20 Then
            'SO könnte es aussehen: 2016/05/26 11:12:10 Barcode
            If Not bDatumOk AndAlso IsDate(sValue.Substring(0, 19)) Then
                ' Reached only when the parse above failed but IsDate accepts the first 19
                ' characters as they are. The separator at index 19 becomes ";".
                sValue = sValue.Substring(0, 19) + ";" + sValue.Substring(20)
            Else
                ' Otherwise the rebuilding starts from the result computed above.
                sValue = ergebnis
            End If
            ' Reset because the loop rebuilds the result character by character.
            ergebnis = ""
            ' The first 20 characters (date, time and the new ";") are copied as they are. After
            ' them, spaces are dropped and any run of spaces becomes a single ";". Example:
            ' "26.05.2016 11:12:10 ABC  12" gives "26.05.2016 11:12:10;ABC;12". When this block
            ' runs, it starts from the result computed above, unless only the default date was
            ' found there and the line itself starts with a readable date.
            For i = 0 To sValue.Length - 1
                strChar = sValue.Substring(i, 1)
                If i < 20 Then
                    ergebnis = ergebnis + strChar
                Else
                    If Not strChar = " " Then
                        If bBlank = True Then
                            strChar = ";" + strChar
                        End If
                        ergebnis = ergebnis + strChar
                    End If
                End If
                ' The flag comes from the unchanged character, so the space at index 19 of the
                ' input counts for index 20.
                If sValue.Substring(i, 1) = " " Then
                    bBlank = True
                Else
                    bBlank = False
                End If
            Next
        End If

        Return ergebnis
    End Function

    ''' <summary>
    ''' No parameter is handled, so every call ends in INVALID_COMMAND_NUMBER and throws "Unknown
    ''' parameter.".
    ''' </summary>
    Public Overrides Function SetParam(param As Integer, wert As String) As Boolean

        Dim intErr As Integer = 0
        Select Case param
            Case Else
                intErr = INVALID_COMMAND_NUMBER
        End Select

        If intErr = 0 Then
            Return True
        Else
            Throw BestimmeException(intErr)
        End If

    End Function

#End Region

    ''' <summary>
    ''' The last path segment is passed on as the search pattern for RemoteDirectory.GetFiles. It
    ''' can be one file name or a pattern, and the rest of the path is the device folder.
    ''' </summary>
    Public Overrides Function GetFile(ByVal quellPfad As String, ByVal zielPfad As String, Delete As Boolean) As Boolean
        Dim ceFile As String = System.IO.Path.GetFileName(quellPfad)
        Dim cePath As String = System.IO.Path.GetDirectoryName(quellPfad)
        Return Me.get_CeFiles(cePath, ceFile, zielPfad, Delete)
    End Function

    ''' <summary>
    ''' The local source is split the same way. zielPfad is the device folder or, when it ends in a
    ''' short extension, the target file name.
    ''' </summary>
    Public Overrides Function SendFile(ByVal quellPfad As String, ByVal zielPfad As String, Delete As Boolean) As Boolean
        Dim quellFile As String = System.IO.Path.GetFileName(quellPfad)
        Dim quellPath As String = System.IO.Path.GetDirectoryName(quellPfad)
        Return Me.set_CeFiles(quellPath, quellFile, zielPfad, Delete)
    End Function

    ''' <summary>
    ''' Reports failure without contacting the device.
    ''' </summary>
    Public Overrides Function SetTime(datum As Date) As Boolean
        Return False
    End Function

#Region "Interne Hilfsmethoden"
    ''' <summary>
    ''' Does nothing, because the device is not reached through a COM port.
    ''' </summary>
    Public Overrides Sub Init(ByVal comPort As String, ByVal baudRate As Integer, Optional ByVal delegates As IDelegates = Nothing, Optional ByVal serialPrameters As SerialParameters = Nothing)
    End Sub

    ''' <summary>
    ''' The getter has no Return, so it yields 0, and the setter ignores the value.
    ''' </summary>
    Public Overrides Property pComBaud As Integer
        Get
        End Get
        Set(value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' The getter has no Return, so it yields Nothing.
    ''' </summary>
    Public Overrides Property pComParameter As SerialParameters
        Get
        End Get
        Set(value As SerialParameters)
        End Set
    End Property

    ''' <summary>
    ''' The getter has no Return, so it yields Nothing.
    ''' </summary>
    Public Overrides Property pComPort As String
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    Private Sub ceConnected()
    End Sub

    Private Sub ceDisconnected()
    End Sub

    Private Sub activeSyncConnected()
        ' Only logs.
        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "activeSyncConnected")
    End Sub

    ''' <summary>
    ''' Copies every device file in cePath that matches ceFiles into pcPath, overwriting local
    ''' files, and deletes each one on the device right after its copy when bDelete is set.
    ''' </summary>
    Private Function get_CeFiles(ByVal cePath As String, ByVal ceFiles As String, ByVal pcPath As String, bDelete As Boolean) As Boolean
        Dim rdevice As System.Devices.RemoteDevice
        Dim rdMang As RemoteDeviceManager = Nothing
        Dim ceFile As String = ""

        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "GET_CEFILES")

        ' The paths are joined with file names by plain concatenation, so both must end in a
        ' backslash.
        If Not pcPath.EndsWith("\") Then
            pcPath = pcPath + "\"
        End If
        If Not cePath.EndsWith("\") Then
            cePath = cePath + "\"
        End If

        rdMang = New System.Devices.RemoteDeviceManager

        rdevice = rdMang.Devices.FirstConnectedDevice

        ' With no connected device the objects are disposed and the method returns False.
        If Not rdevice Is Nothing AndAlso (rdevice.Status = DeviceStatus.Connected) Then
            Try
                ' A missing device folder is not an error: nothing is copied and the method
                ' returns True.
                If RemoteDirectory.Exists(rdevice, cePath) Then
                    If Not Directory.Exists(pcPath) Then
                        Directory.CreateDirectory(pcPath)
                    End If
                    Dim files As String() = RemoteDirectory.GetFiles(rdevice, cePath, ceFiles)
                    For i = 0 To files.Length - 1
                        ceFile = files(i)
                        RemoteFile.CopyFileFromDevice(rdevice, cePath + ceFile, pcPath + ceFile, True)
                        ' The delete happens per file, so a later failure leaves the earlier files
                        ' already moved off the device.
                        If bDelete Then
                            RemoteFile.Delete(rdevice, cePath + ceFile)
                        End If
                    Next
                End If
            Catch rapiEx As System.Devices.RapiException
                Dim rapiMessage As String = rapiEx.Message
                If Not rapiEx.InnerException Is Nothing Then
                    rapiMessage = rapiMessage + "." + rapiEx.InnerException.Message
                End If
                Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "[ERROR]" + rapiMessage)
                ' The device error is wrapped with the name of the file last attempted, or an
                ' empty name if listing failed. Other exceptions only give False.
                Throw New ScannerException("Ausnahme bei Datei '" + ceFile + "' aufgetreten. Ev. ist die Datei im Zugriff.", rapiEx)
            Catch ex As Exception
                Dim exMessage As String = ex.Message
                If Not ex.InnerException Is Nothing Then
                    exMessage = exMessage + "." + ex.InnerException.Message
                End If
                Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "[ERROR]" + exMessage)
                Return False
            Finally
                If Not rdevice Is Nothing Then
                    rdevice.Dispose()
                    rdevice = Nothing
                End If
                If Not rdMang Is Nothing Then
                    rdMang.Dispose()
                    rdMang = Nothing
                End If
            End Try

        Else
            If Not rdevice Is Nothing Then
                rdevice.Dispose()
            End If
            ' The manager is always set here, because it was created before the check.
            rdMang.Dispose()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies every local file in pcPath that matches pcFiles to the device, creating the device
    ''' folder when needed. It clears and then restores a read-only flag and deletes the local file
    ''' afterwards when bDelete is set.
    ''' </summary>
    Private Function set_CeFiles(ByVal pcPath As String, ByVal pcFiles As String, ByVal cePath As String, bDelete As Boolean) As Boolean
        Dim blCopyFileASsingle As Boolean
        Dim fileNameCeFile As String
        Dim rdevice As System.Devices.RemoteDevice
        Dim rdMang As RemoteDeviceManager = Nothing
        'Test auf Dateiname tm-03072015-214944.csv
        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "SET_CEFILES")
        ' A target without a trailing backslash whose last "." falls within its last four
        ' characters counts as a file name. For example
        ' "\Application\pdaControl\tm-03072015-214944.csv" gives the folder
        ' "\Application\pdaControl" and that file name.
        If (Not cePath.EndsWith("\")) And cePath.Length - 4 <= cePath.LastIndexOf(".") Then
            blCopyFileASsingle = True
            fileNameCeFile = cePath
            cePath = IO.Path.GetDirectoryName(cePath)
        End If

        If Not cePath.EndsWith("\") Then
            cePath = cePath + "\"
        End If
        If Not pcPath.EndsWith("\") Then
            pcPath = pcPath + "\"
        End If

        Dim myStep As String = "Check Status"

        rdMang = New System.Devices.RemoteDeviceManager

        rdevice = rdMang.Devices.FirstConnectedDevice

        If Not rdevice Is Nothing AndAlso (rdevice.Status = DeviceStatus.Connected) Then
            Try
                myStep = "Get Files"

                ' Directory.GetFiles returns full local paths, which is why only Path.GetFileName
                ' of the destination is added to cePath.
                Dim files As String() = Directory.GetFiles(pcPath, pcFiles)
                For Each fileName As String In files
                    Try
                        myStep = "Check Remotedirectory"
                        ' Tried for each file. A failure is only logged at debug level, and the
                        ' copy is then attempted anyway.
                        If Not RemoteDirectory.Exists(rdevice, cePath) Then
                            RemoteDirectory.CreateDirectory(rdevice, cePath)
                        End If
                    Catch ex As Exception
                        Me.logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "[ERROR]" + ex.Message)
                    End Try

                    Try
                        myStep = "Get Fileattributes"
                        File.GetAttributes(fileName)
                        Dim readonlyfleag As Boolean = False
                        ' The read-only flag is cleared before the copy and set again only after
                        ' the copy succeeds.
                        If (File.GetAttributes(fileName) And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                            readonlyfleag = True
                            myStep = "Set Fileattribute"
                            File.SetAttributes(fileName, IO.FileAttributes.Normal)
                        End If
                        Dim fileNameDest As String = fileName
                        If blCopyFileASsingle Then
                            ' In single-file mode every matching local file is written to this one
                            ' device name, so with several matches the last copy remains.
                            fileNameDest = fileNameCeFile
                        End If


                        myStep = "Copy file: " + fileName + " nach " + cePath + System.IO.Path.GetFileName(fileNameDest)
                        RemoteFile.CopyFileToDevice(rdevice, fileName, cePath + System.IO.Path.GetFileName(fileNameDest), True)

                        myStep = "Set Readonly"
                        If readonlyfleag Then
                            File.SetAttributes(fileName, IO.FileAttributes.ReadOnly)
                        End If
                        If bDelete Then
                            File.Delete(fileName)
                        End If

                    Catch ex As Exception
                        Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, myStep + " [ERROR]" + ex.Message)
                        ' The outer handlers catch this wrapper, log it and return False, so the
                        ' caller sees False instead of the exception.
                        Throw New ScannerException("Ausnahme bei Datei '" + fileName + "' aufgetreten. Ev. ist die Datei im Zugriff.", ex)
                    End Try

                Next
            Catch rapiEx As System.Devices.RapiException
                ' The failing stage and the messages are joined into one log entry.
                myStep = myStep + ":" + rapiEx.Message
                If Not rapiEx.InnerException Is Nothing Then
                    myStep = myStep + "." + rapiEx.InnerException.Message
                End If
                Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "[ERROR]" + myStep)
                Thread.Sleep(500)
                Return False
            Catch ex As Exception
                myStep = myStep + ":" + ex.Message
                If Not ex.InnerException Is Nothing Then
                    myStep = myStep + "." + ex.InnerException.Message
                End If
                Me.logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), System.Reflection.MethodBase.GetCurrentMethod, "[ERROR]" + myStep)
                Thread.Sleep(500)
                Return False
            Finally
                If Not rdevice Is Nothing Then
                    rdevice.Dispose()
                    rdevice = Nothing
                End If
                If Not rdMang Is Nothing Then
                    rdMang.Dispose()
                    rdMang = Nothing
                End If
            End Try

        Else
            If Not rdevice Is Nothing Then
                rdevice.Dispose()
            End If
            ' The manager is always set here, because it was created before the check.
            rdMang.Dispose()
            Return False
        End If

        Return True
    End Function

    Public Overrides Function SetMultParam(paramValues As System.Collections.Generic.Dictionary(Of Integer, String)) As Boolean
        ' Reports failure without setting any parameter.
        Return False
    End Function

    Public Overrides Function GetDriverName() As String
        Return ""
    End Function

    Public Overrides Function GetPortNames() As String()
        ' Throws a plain Exception, so it is not caught by a handler that catches only
        ' ScannerException.
        Throw New Exception("CE Geräte werden nicht über einen Port angesprochen!")
    End Function

#End Region
End Class
