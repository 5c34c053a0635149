' Drives a barcode terminal on a serial port behind a CP210x USB-to-UART bridge and exposes it
' through the TerminalAdapter members. Init applies line settings, sends a baud-rate command and
' then leaves the port closed, so OpenConn must run before ReadAll, ClearData or SendFile, and
' CloseConn afterwards. ReadAll sends READ and collects frames ending in &HD until a 5-byte OVER
' reply. It checks each frame's two checksum bytes, answers ACK or NAK, and ConvertData turns each
' accepted payload into a row of the shared DataTable. SendFile uploads text lines with the same
' checksum framing, and it and ReadAll go through sendAndWait, which needs an Ack from the shared
' ByteParser. Members the device does not offer throw NotSupportedException.
Imports ScannerInterface
Imports System.Management
Imports System.IO.Ports
Imports System.Threading
Imports System.Text
Imports Logging
Imports System.Reflection

Public Class CIPHERLAB
    Inherits TerminalAdapter

    ''' <summary>
    ''' Returned by GetDriverName; GetPortNames repeats the same text literally in its WMI filter,
    ''' so both have to change together.
    ''' </summary>
    Const DRIVER_NAME = "Silicon Labs CP210x USB to UART Bridge"

    'Logmanager
    Private logmanager As Logging.WELNOLINLogManager = Logging.WELNOLINLogManager.getInstance()

    ''' <summary>
    ''' Logger keyed by the runtime type; ReadAll traces every frame and checksum comparison through
    ''' DebugFormat.
    ''' </summary>
    Private logger As Logging.ILogAbstract = logmanager.getLogger(Me.GetType())
    Private debugging As Boolean = False
    Private pollingIntervall As Integer = -1
    '———————————————————————————————————————————————————————————————————————————
    Const ANZAHL_FELDER = 40

#Region "Fields"

    ''' <summary>
    ''' Single SerialPort shared by every member. Init and pComParameter configure it, OpenConn and
    ''' CloseConn open and close it, and all reads and writes go through it.
    ''' </summary>
    Private port As New SerialPort
    Private params As SerialParameters
    Private data As DataTable
    ''' <summary>
    ''' Bytes of every non-control frame from the last ReadAll, including frames refused with NAK.
    ''' It stays Nothing until ReadAll runs, so pRawData throws NullReferenceException before that.
    ''' </summary>
    Private rawData As List(Of Byte)
    ''' <summary>
    ''' Parser whose Response is read by ClearData, ReadAll and sendAndWait. ClearData and ReadAll
    ''' call Reset after each evaluated reply, sendAndWait only after an Ack.
    ''' </summary>
    Private parser As New ByteParser
    ''' <summary>
    ''' Set by DataReceivedHandler, which only SendFile attaches; sendAndWait resets it before each
    ''' write and then waits on it.
    ''' </summary>
    Private wait As New ManualResetEvent(False)
#End Region
    ''' <summary>
    ''' Requested baud rate, written by the pComBaud setter and used by Init and setBaudRate;
    ''' pComBaud itself returns the port's actual BaudRate.
    ''' </summary>
    Private _pComBaud As Integer
    ''' <summary>
    ''' Maps a numeric result code to a ScannerException with a German message; any code not listed
    ''' gets the generic unknown-code message. GetParam passes -2 for an unsupported parameter.
    ''' </summary>
    Private Function BestimmeException(ByVal errorCode As Integer) As ApplicationException
        Dim e As ScannerException
        Select Case errorCode
            Case -1
                e = New ScannerException("Es ist ein Kommunikationsfehler aufgetreten.")
            Case -2
                e = New ScannerException("Ein Parameter war falsch.")
            Case -3
                e = New ScannerException("Das Gerät ist in einem unbekannten Zustand.")
            Case -4
                e = New ScannerException("Befehlsnummer war ungültig.")
            Case -7
                e = New ScannerException("Der CRC-Check ist fehlgeschlagen.")
            Case -8
                e = New ScannerException("Unerwartetes Zeichen empfangen.")
            Case -9
                e = New ScannerException("Es ist ein unbekannter Fehler aufgetreten")
            Case 2
                e = New ScannerException("Datei wurde nicht gefunden.")
            Case 5
                e = New ScannerException("Zugriff verweigert.")
            Case Else
                e = New ScannerException("Unbekannter Fehlercode")
        End Select
        Return e
    End Function

    ''' <summary>
    ''' Builds the record table: column 0 holds the whole converted record, 1 its parsed timestamp,
    ''' 2 the port number, and 3 to 42 scan.field1 to scan.field40, which ReadAll fills from the
    ''' semicolon-separated parts.
    ''' </summary>
    Public Sub New()
        data = New DataTable()
        data.Columns.Add("scan.barcode", GetType(String))
        data.Columns.Add("scan.timestamp", GetType(Date))
        data.Columns.Add("scan.comport", GetType(String))
        For i = 1 To ANZAHL_FELDER
            data.Columns.Add("scan.field" + i.ToString(), GetType(String))
        Next
    End Sub
    ''' <summary>
    ''' Fixed command and reply byte sequences, each ending in &amp;HD, the same byte ReadAll treats
    ''' as the end of a frame.
    ''' </summary>
    Private READ() As Byte = New Byte() {&H52, &H45, &H41, &H44, &HD}
    Private ACK() As Byte = New Byte() {&H41, &H43, &H4B, &HD}
    Private NAK() As Byte = New Byte() {&H4E, &H41, &H4B, &HD}
    Private OVER() As Byte = New Byte() {&H4F, &H56, &H45, &H52, &HD}
    Private NOFILE() As Byte = New Byte() {&H4E, &H4F, &H46, &H49, &H4C, &H45, &HD}
    ''' <summary>
    ''' DATAN and DATADELN carry a zero placeholder byte just before the final &amp;HD; ClearData
    ''' overwrites index 8 of DATADELN with a digit.
    ''' </summary>
    Private DATAN() As Byte = New Byte() {&H44, &H41, &H54, &H41, &H23, &H0, &HD}
    Private DATADELN() As Byte = New Byte() {&H44, &H41, &H54, &H41, &H44, &H45, &H4C, &H23, &H0, &HD}

    ''' <summary>
    ''' Pause in milliseconds after writes and reads; ReadAll also reuses it as the initial list
    ''' capacity.
    ''' </summary>
    Private Const sleep As Integer = 200
    'Begin Sub ClearData
    Public Overrides Function ClearData() As Boolean
        ' Sends DATADELN for index 1, 2, 3 and so on, reading each reply to completion, until the
        ' device answers Nofile. Nak or an unrecognized reply throws IOException, and any other
        ' reply moves on to the next index. It returns True whenever it ends without an exception.
        Dim i As Integer = 1
        Dim success As Boolean = False
        Do
            ' Only the first ASCII digit of i goes into the placeholder: for i = 7 the byte for
            ' '7' is sent, and for i = 12 the byte for '1'.
            Me.DATADELN(8) = Text.Encoding.ASCII.GetBytes(i.ToString())(0)
            port.Write(Me.DATADELN, 0, 10)

            Thread.Sleep(sleep)
            Dim answerComplete As Boolean
            ' ReadByte blocks up to port.ReadTimeout; if the device stays silent, a
            ' TimeoutException leaves ClearData.
            Do
                answerComplete = parser.ParseByte(port.ReadByte())
            Loop Until answerComplete
            Select Case parser.Response
                Case Responses.Unrecognized
                    Throw New System.IO.IOException("Scannerantwort konnte nicht ausgewertet Werden.")
                Case Responses.Nak
                    Throw New System.IO.IOException("Befehl zum Löschen von Daten wurde nicht erkannt.")
                Case Responses.Nofile
                    success = True
            End Select
            ' Clears the parser before the reply to the next index is parsed.
            parser.Reset()
            i += 1
        Loop Until success
        Return True
    End Function
    'End Sub ClearData

    'Begin Sub CloseConn
    Public Overrides Function CloseConn() As Boolean
        Try
            ' Any failure while closing is wrapped in a ScannerException, with the original as
            ' inner exception.
            port.Close()
            Return True
        Catch x As Exception
            Throw New ScannerException("Beim Schliessen der Verbindung ist ein Fehler aufgetreten", x)
        End Try
    End Function
    'End Sub CloseConn

    'Begin Sub DataAvailable
    Public Overrides Function DataAvailable() As Boolean
        ' Unsupported members throw NotSupportedException instead of returning False, so callers
        ' have to catch it.
        Throw New NotSupportedException("Funktion DataAvailable steht bei diesem Scanner nicht zur Verfügung.")
    End Function
    'End Sub DataAvailable

    'Begin Sub GetDriverName
    Public Overrides Function GetDriverName() As String
        Return DRIVER_NAME
    End Function
    'End Sub GetDriverName

    'Begin Sub GetParam
    ''' <summary>
    ''' Eine Funktion, um wichtige Konfigurationen des Scanners auszulesen  
    ''' Kann noch für weitere Parameter ausgebaut werden, um weitere Informationen auszulesen
    ''' </summary>
    ''' <param name="param">Name des auszulesenden Parameters</param>
    ''' <returns>Wert des Parameters</returns>
    Public Overrides Function GetParam(ByVal param As Integer) As String
        ' Only SerialParameters.LOCAL_ID is supported and yields a fixed identifier. Any other
        ' value sets code -2, which BestimmeException turns into a ScannerException.
        Dim errorCode As Integer = 0
        Dim value As String = Nothing
        Select Case param
            Case SerialParameters.LOCAL_ID
                value = "000000000000CLAB"
            Case Else
                errorCode = -2
        End Select
        If errorCode = 0 Then
            Return value
        Else
            Throw BestimmeException(errorCode)
        End If
    End Function
    'End Sub GetParam

    Public Overrides Function GetTime() As Date
        Throw New NotSupportedException("Dieses Funktion wird von dem Scanner nicht unterstützt!")
    End Function

    Public Overrides Function GetPortNames() As String()
        Try
            ' WMI query for serial ports without a configuration error whose description matches
            ' DRIVER_NAME; the DeviceID of each result is returned.
            Dim query As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort WHERE ConfigManagerErrorCode = 0 AND Description = 'Silicon Labs CP210x USB to UART Bridge'")
            Dim objects As ManagementObjectCollection = query.Get()
            ' Sized from the result count; when no port matches, Count is 0 and an empty array
            ' comes back.
            Dim ports(objects.Count - 1) As String
            Dim i As Object = 0
            For Each m As ManagementObject In objects
                ports(i) = m("DeviceID").ToString()
                i += 1
            Next
            ' Trims the array to the number of entries actually filled; with i = 0 the result is
            ' an empty array.
            ReDim Preserve ports(i - 1)
            Return ports
        Catch ex As ManagementException
            ' Only WMI failures become PortNotFoundException; other exception types pass through
            ' unchanged.
            Throw New PortNotFoundException("Ports konnten nicht ermittelt werden!", ex)
        End Try
    End Function

    ''' <summary>
    ''' Applies fixed line settings (8 data bits, one stop bit, no parity, no handshake, short
    ''' timeouts) and stores the port and baud rate. It then opens the port only to send the
    ''' baud-rate command and closes it again in Finally.
    ''' </summary>
    Public Overrides Sub Init(ByVal comPort As String, ByVal baudRate As Integer, Optional ByVal delegates As IDelegates = Nothing, Optional ByVal serialPrameters As SerialParameters = Nothing)
        Dim baudList() As Integer = New Integer() {115200, 57600, 38400, 19200, 9600, 4800, 2400}
        port.Handshake = Handshake.None
        port.StopBits = StopBits.One
        port.Parity = Parity.None
        port.DataBits = 8
        ' The short timeouts apply only to this configuration phase; ReadTimeout is raised to 5000
        ' ms once the Try block is done.
        port.ReadTimeout = 100
        port.WriteTimeout = 500

        ' pComPort puts COM in front, so comPort is expected as the bare number, for example 3 for
        ' COM3.
        pComPort = comPort
        pComBaud = baudRate
        port.BaudRate = baudRate

        Try
            port.Open()
            ' DTR and RTS are raised, followed by a pause before the command bytes are written.
            port.DtrEnable = True
            port.RtsEnable = True
            Threading.Thread.Sleep(sleep)

            setBaudRate(_pComBaud)

        Catch e As Security.SecurityException
            ' Only SecurityException is translated. Other exceptions from Open or setBaudRate,
            ' including the IOException for an unsupported rate, propagate after Finally has run.
            Throw New System.IO.IOException("COM Port gesperrt", e)
        Finally
            ' The port is closed whatever happened, so callers need OpenConn before any transfer.
            ' The port's BaudRate is then aligned with _pComBaud.
            If port.IsOpen Then
                port.Close()
            End If
            If port.BaudRate <> _pComBaud Then
                port.BaudRate = _pComBaud
            End If
        End Try
        ' Five-second read timeout for later transfers, which ReadAll and ClearData rely on while
        ' waiting for the terminal.
        port.ReadTimeout = 5000
    End Sub

    ''' <summary>
    ''' Sends a three-byte baud command with RTS lowered: prefix &amp;H7, one code byte chosen by
    ''' the stored _pComBaud, then &amp;H51. A rate outside the seven listed throws IOException
    ''' after the prefix has already been written and leaves RTS low.
    ''' </summary>
    Private Sub setBaudRate(ByVal baudRate As Integer)
        port.RtsEnable = False
        'Prefix für das Einstellen einer neuen Baudrate
        port.Write(New Byte() {&H7}, 0, 1)

        Select Case _pComBaud
            Case 115200
                port.Write(New Byte() {&H36}, 0, 1)
            Case 57600
                port.Write(New Byte() {&H35}, 0, 1)
            Case 38400
                port.Write(New Byte() {&H34}, 0, 1)
            Case 19200
                port.Write(New Byte() {&H33}, 0, 1)
            Case 9600
                port.Write(New Byte() {&H32}, 0, 1)
            Case 4800
                port.Write(New Byte() {&H31}, 0, 1)
            Case 2400
                port.Write(New Byte() {&H30}, 0, 1)
            Case Else
                Throw New System.IO.IOException("Die eingestellte Baudrate ist ungültig")
        End Select

        'ende eines Befehls
        port.Write(New Byte() {&H51}, 0, 1)
        port.RtsEnable = True
    End Sub

    ''' <summary>
    ''' Sends the baud command, then &amp;HF, and expects the same byte back after a pause; RTS is
    ''' raised again either way. It returns True only when the byte read back is &amp;HF.
    ''' </summary>
    Private Function TestBaudRate(ByVal baudRate As Integer) As Boolean
        port.RtsEnable = False
        setBaudRate(baudRate)

        port.Write(New Byte() {&HF}, 0, 1)
        Thread.Sleep(sleep)
        Dim data As Integer
        Try
            ' A timeout is swallowed and data stays 0, so the result is False.
            data = port.ReadByte()
        Catch e As TimeoutException
        End Try

        port.RtsEnable = True
        Thread.Sleep(sleep)
        Return IIf(data = &HF, True, False)
    End Function

    ''' <summary>
    ''' Opens the port with its current settings, closing it first if it is already open, so
    ''' repeated calls are fine; exceptions from Open propagate.
    ''' </summary>
    Public Overrides Function OpenConn() As Boolean
        If port.IsOpen Then
            port.Close()
        End If
        port.Open()

        Return True
    End Function
    Public Overrides ReadOnly Property pAnzahlSaetze As Integer
        Get
            ' Number of records from the last ReadAll; 0 before the first call or after a transfer
            ' without data frames.
            Return data.Rows.Count
        End Get
    End Property

    'Begin Function pComBaud
    Public Overrides Property pComBaud As Integer
        Set(value As Integer)
            ' The setter only stores the value, and the port's rate changes when Init runs.
            ' Because the getter reports port.BaudRate, a set followed by a get still returns the
            ' old rate until Init.
            _pComBaud = value
        End Set
        Get
            Return port.BaudRate
        End Get
    End Property
    'Endget pComBaud

    'Begin get/Set pComParameter
    Public Overrides Property pComParameter As SerialParameters
        Get
            Return params
        End Get
        Set(ByVal value As SerialParameters)
            ' Stores the parameters and copies them onto the port; enum values not matched by a
            ' Case leave the port's previous setting. WriteTimeout is also taken from
            ' spReadTimeout.
            params = value
            Select Case value.spHandshakeProtocol
                Case SerialParameters.spHandshake.Keine
                    port.Handshake = Handshake.None
                Case SerialParameters.spHandshake.RTSXONOFF
                    port.Handshake = Handshake.RequestToSend
                Case SerialParameters.spHandshake.RTSXONOFFXONOFF
                    port.Handshake = Handshake.RequestToSendXOnXOff
                Case SerialParameters.spHandshake.XONOFF
                    port.Handshake = Handshake.XOnXOff
            End Select

            Select Case value.spParityBit
                Case SerialParameters.spParity.Even
                    port.Parity = Parity.Even
                Case SerialParameters.spParity.Mark
                    port.Parity = Parity.Mark
                Case SerialParameters.spParity.None
                    port.Parity = Parity.None
                Case SerialParameters.spParity.Odd
                    port.Parity = Parity.Odd
                Case SerialParameters.spParity.Space
                    port.Parity = Parity.Space
            End Select

            port.DataBits = value.spDataBits
            port.ReadTimeout = value.spReadTimeout
            port.WriteTimeout = value.spReadTimeout

            Select Case value.spStopBitsKind
                Case SerialParameters.spStopBits.None
                    port.StopBits = StopBits.None
                Case SerialParameters.spStopBits.One
                    port.StopBits = StopBits.One
                Case SerialParameters.spStopBits.OneAndHalf
                    port.StopBits = StopBits.OnePointFive
                Case SerialParameters.spStopBits.Two
                    port.StopBits = StopBits.Two
            End Select
        End Set
    End Property
    'End get/set Function pComParameter

    'Begin get/set Function pComPort
    Public Overrides Property pComPort As String
        Get
            ' PortName without its first three characters, the counterpart of the setter's COM
            ' prefix: COM12 gives 12.
            Return port.PortName.Substring(3)
        End Get
        Set(ByVal value As String)
            port.PortName = "COM" + value
        End Set
    End Property
    'End get/set Function pComPort

    'Begin get/set pDebugging
    Public Overrides Property pDebugging As Boolean
        Get
            ' Debug mode is fixed off, and setting it throws.
            Return False
        End Get
        Set(ByVal value As Boolean)
            Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
        End Set
    End Property
    'End get/set pDebugging

    'Begin get/set pinhaltAll
    Public Overrides ReadOnly Property pInhaltAll As DataTable
        Get
            Return data
        End Get
    End Property
    'End get/set pinhaltAll

    'Begin Function Polling()
    Public Overrides Function Polling(switch As Boolean) As Boolean
        Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
    End Function
    'End Function Polling()

    'Begin get/set pPollingIntervall
    Public Overrides Property pPollingIntervall As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
        End Set
    End Property
    'End get/set pPollingIntervall

    'Begin get/set pRawData
    Public Overrides ReadOnly Property pRawData As Byte()
        Get
            ' Returns a fresh array on each call, so callers cannot change rawData through it.
            Return rawData.ToArray
        End Get
    End Property
    'End get/set pRawData

    'Begin Function ReadAll
    Public Overrides Function ReadAll() As Boolean
        ' After an acknowledged READ, reads frames until a 5-byte OVER reply. A data frame is a
        ' first sequence byte, the payload, two checksum bytes and &HD. Good frames and repeats
        ' get ACK and bad ones get NAK, and reading continues. Timeouts, unrecognized control
        ' replies and parse errors leave as exceptions, and the rows added so far are kept.
        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Send READ")
        ' Unless DataReceivedHandler is attached, nothing sets wait, so each attempt in
        ' sendAndWait waits the full 2 seconds before reading the reply.
        sendAndWait(READ, 0, 5)
        ' Rows from an earlier ReadAll are discarded only after READ has been acknowledged.
        data.Rows.Clear()

        ' Bytes of the current frame, cleared after each frame.
        Dim readBytes As New List(Of Byte)(sleep)
        rawData = New List(Of Byte)(sleep)
        Dim actByte As Byte
        Dim overf = False

        Dim lastSeq As Byte = &HA
        ' Running byte sum of the current frame, reset to 0 after every frame.
        Dim checksum As Integer = 0
        Dim checksum1, checksum2 As Integer

        Dim ergebnis As String
        Dim wertePaket() As String
        Dim satz As DataRow
        Dim i As Integer = 0
        Do
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Lesen bis \r")
            '<Lesen byte und zu readBytes hinzufügen>
            Do
                ' Each ReadByte uses the 5-second timeout set by Init; if the device stops sending
                ' before &HD, a TimeoutException ends ReadAll.
                actByte = port.ReadByte()
                readBytes.Add(actByte)
            Loop Until actByte = &HD

            ' Any frame of exactly 5 bytes goes to the parser as a control reply.
            If readBytes.Count = 5 Then
                logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "5 Bytes. auf OVER\r prüfen")
                '<prüfen, ob Over>
                '<wenn 5 Bytes gelsen über ParseBytes Response auf Over prüfen!!!!>
                Dim answerComplete As Boolean
                Dim index As Integer = 0
                Do
                    ' Feeds bytes until the parser reports a complete answer or all 5 bytes are
                    ' used up.
                    answerComplete = parser.ParseByte(readBytes(index))
                    index += 1
                Loop Until answerComplete Or index = readBytes.Count
                ' Only Over ends the outer loop and Unrecognized throws; any other reply is
                ' ignored and reading continues.
                Select Case parser.Response
                    Case Responses.Unrecognized
                        Throw New System.IO.IOException("Scannerantwort konnte nicht ausgewertet Werden.")
                    Case Responses.Over
                        overf = True
                End Select
                parser.Reset()
            Else
                logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), ("readBytes=" + readBytes.Count.ToString()))
                rawData.AddRange(readBytes)

                ' lastSeq starts at &HA. A frame whose first byte equals that of the previous
                ' frame not refused is acknowledged but not stored, so a frame sent twice yields
                ' one row. It still lands in rawData, which is filled before this check.
                If lastSeq <> readBytes(0) Then
                    'Checksum berechnen:
                    For i = 0 To readBytes.Count - 4
                        ' The sum covers indices 0 through Count-4, the sequence byte and the
                        ' payload, and leaves out both checksum bytes and &HD.
                        checksum += readBytes(i)
                        '<checksumme berechnen>
                        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), ("Checksum berechnen:" & readBytes(i)))
                    Next
                    ' High part of the sum; like the low part, a value of &HD becomes &HE, so a
                    ' checksum never equals the frame end. Example: a sum of 600 gives high 2 and
                    ' low 88, and a sum of 269 gives low 13, which is expected as 14.
                    checksum2 = checksum \ 256
                    If checksum2 = &HD Then
                        checksum2 = &HE
                    End If
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Berechnete Checksumme 2:")
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), checksum2)
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Tatsächliche Checksumme 2:")
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), readBytes(readBytes.Count() - 2))
                    checksum1 = checksum Mod 256
                    If checksum1 = &HD Then
                        checksum1 = &HE
                    End If

                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Berechnete Checksumme 1:")
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), checksum1)
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Tatsächliche Checksumme 1:")
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), readBytes(readBytes.Count() - 3))
                    ' The low byte is expected third from the end and the high byte second from
                    ' the end, just before &HD.
                    If checksum1 = readBytes(readBytes.Count() - 3) And checksum2 = readBytes(readBytes.Count() - 2) Then
                        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Checksum ok")
                        '<wenn checksumme ok Datensatz in Table schreiben und ACK senden>
                        ergebnis = ConvertData(readBytes)
                        ' Splitting the converted record on ';' makes part 0 the timestamp text
                        ' and every later part a field column.
                        wertePaket = ergebnis.Split(";")
                        satz = data.NewRow()
                        satz(0) = ergebnis
                        ' Date.Parse uses the current culture, so the timestamp text built by
                        ' ConvertData has to be parseable there; if it is not, the exception
                        ' leaves ReadAll.
                        satz(1) = Date.Parse(wertePaket(0))
                        satz(2) = pComPort
                        ' Part i goes to column i + 2, so scan.field1 gets part 1. The columns end
                        ' at index 42, so at most 40 parts fit after the timestamp.
                        For i = 1 To wertePaket.Length - 1
                            satz(i + 2) = wertePaket(i)
                        Next
                        data.Rows.Add(satz)
                        ' ACK after storing, followed by a pause before the next frame is read.
                        port.Write(ACK, 0, 4)
                        Threading.Thread.Sleep(sleep)
                    Else
                        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Checksum notOk")
                        ' Bad checksum: NAK without storing, and the next frame read is taken as
                        ' the resend.
                        port.Write(NAK, 0, 4)
                        Threading.Thread.Sleep(sleep)
                        ' The refused frame leaves lastSeq as it was, so its resend is stored.
                        readBytes(0) = lastSeq
                    End If
                Else
                    logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), "Seq.Counter <>")
                    ' A repeated frame still gets ACK, so the terminal receives a positive answer
                    ' for it.
                    port.Write(ACK, 0, 4)
                    Threading.Thread.Sleep(sleep)
                End If
            End If
            checksum = 0
            ' Updated after every frame but one refused with NAK, including 5-byte control
            ' frames.
            lastSeq = readBytes(0)
            ' Cleared only after lastSeq has taken its first byte.
            readBytes.Clear()
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod(), ("overf=" + overf.ToString()))
        Loop Until overf
        Return True
    End Function
    'End Function ReadAll()

#Region "Convert"
    'Begin Convert Functions
    Protected Function ConvertData(ByVal data As List(Of Byte)) As String
        ' Decodes the payload (bytes 1 to Count-4) as ASCII and normalises its leading date and
        ' time to 10 characters, a space and 8 characters. It then puts ';' at index 19, and if no
        ' other ';' follows, turns runs of blanks in the rest into single ';' separators.
        Dim tmpBcString As String = Text.Encoding.ASCII.GetString(data.ToArray(), 1, data.Count - 4)
        Dim tmpstring As String
        Dim tmpindicator As Boolean
        Dim tmpFinalTime As String
        Try
            ' When index 10 is ';' or a blank it separates date and time, so the time starts at
            ' 11; otherwise the time starts directly at 10. Either way the result is date, one
            ' space, then time and the rest.
            If tmpBcString(10) = ";"c Or tmpBcString(10) = " " Then
                ' CDate only validates the timestamp and its value is discarded; an invalid
                ' timestamp or a payload that is too short falls through to the Catch.
                Dim date1 As Date = CDate(tmpBcString.Substring(0, 10) + " " + tmpBcString.Substring(11, 8))
                tmpFinalTime = tmpBcString.Substring(0, 10) + " " + tmpBcString.Substring(11)
            Else
                Dim date1 As Date = CDate(tmpBcString.Substring(0, 10) + " " + tmpBcString.Substring(10, 8))
                tmpFinalTime = tmpBcString.Substring(0, 10) + " " + tmpBcString.Substring(10)
            End If
        Catch ex As Exception
            ' For an unparseable or too short payload, a fixed default timestamp and ';' go in
            ' front of the whole payload, so no byte is lost.
            tmpFinalTime = "01.01.2000 12:00:00;" + tmpBcString
        End Try

        ' When more text follows, forces ';' at index 19, right after the 19-character timestamp.
        If tmpFinalTime.Length > 20 Then
            If tmpFinalTime.Substring(19, 1) <> ";" Then
                tmpFinalTime = tmpFinalTime.Substring(0, 19) + ";" + tmpFinalTime.Substring(19)
            End If
        End If
        tmpBcString = tmpFinalTime

        '<In den Messages werden mehrere Blanks hintereinander gesammelt. Wenn es mehr als eins ist, dazwischen ein ;>
        If tmpBcString.LastIndexOf(";") < 20 Then
            ' Reached only when no ';' follows index 19. Each non-blank character after one or
            ' more blanks gets a ';' in front, blanks are dropped, and a leading ';' is removed.
            ' Example: a rest of AB  12 X becomes AB;12;X, so a single blank splits just as
            ' several do.
            If tmpBcString.Length > 20 Then
                tmpFinalTime = ""
                For i As Integer = 20 To tmpBcString.Length() - 1
                    tmpstring = tmpBcString.Substring(i, 1)
                    If tmpstring <> " " Then
                        If tmpindicator = True Then
                            tmpstring = ";" + tmpstring
                        End If
                        tmpFinalTime = tmpFinalTime + tmpstring
                    End If
                    If tmpBcString.Substring(i, 1) = " " Then
                        tmpindicator = True
                    Else
                        tmpindicator = False
                    End If
                Next
                If tmpFinalTime.StartsWith(";") Then
                    tmpFinalTime = tmpFinalTime.Substring(1)
                End If
                ' Puts the first 20 characters, the timestamp plus ';', back in front.
                tmpBcString = tmpBcString.Substring(0, 20) + tmpFinalTime
            End If
        End If
        Return tmpBcString
    End Function
    'End Convert Functions
#End Region

    'Begin Sub SetMultParam
    Public Overrides Function SetMultParam(paramValues As Dictionary(Of Integer, String)) As Boolean
        Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
    End Function
    'End Sub SetMultParam

    'Begin Sub SetParam
    Public Overrides Function SetParam(param As Integer, wert As String) As Boolean
        Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
    End Function
    'End Sub SetParam

    'Begin SUb SetTime
    Public Overrides Function SetTime(datum As Date) As Boolean
        Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
    End Function

#Region "REST"

    Public Overrides Function GetFile(ByVal quellPfad As String, ByVal zielPfad As String, ByVal delete As Boolean) As Boolean
        Throw New NotSupportedException("Diese Funktion wird nicht unterstützt.")
    End Function
    Private LOAD() As Byte = New Byte() {&H4C, &H4F, &H41, &H44, &HD}
    Private CIPHER() As Byte = New Byte() {&H43, &H49, &H50, &H48, &H45, &H52, &HD}
    Private LKDWN() As Byte = New Byte() {&H4C, &H4B, &H44, &H57, &H4E, &H23, &H0, &HD}
    Public Overrides Function SendFile(ByVal quellPfad As String, ByVal zielPfad As String, ByVal Delete As Boolean) As Boolean
        ' Uploads a text file line by line: CIPHER first, then each line framed as its ASCII
        ' bytes, a high checksum byte, a low checksum byte and &HD, and finally OVER, each sent
        ' through sendAndWait. A failed sendAndWait throws and leaves the later lines unsent.
        Dim quellCode As New System.IO.StreamReader(quellPfad)
        Dim source As New List(Of String)
        Do
            ' An empty file still gives one Nothing entry from ReadLine, which the sending loop
            ' skips.
            source.Add(quellCode.ReadLine())
        Loop Until quellCode.EndOfStream
        quellCode.Close()
        ' While this handler is attached, each arrival of data sets wait, so sendAndWait reads the
        ' reply as soon as bytes arrive instead of after the full 2 seconds.
        Dim delegates As New SerialDataReceivedEventHandler(AddressOf DataReceivedHandler)
        AddHandler port.DataReceived, delegates
        ' Reply timeout for the upload; it also stays in effect after SendFile returns.
        port.ReadTimeout = 5000
        sendAndWait(CIPHER, 0, 7)

        For Each line As String In source
            If line IsNot Nothing Then

                Dim access As Boolean = False
                Do
                    Dim lineBytes As Byte() = Encoding.ASCII.GetBytes(line)
                    '<berechnen der Prüfsumme und Abschließen mit 0 und 13>
                    Dim checksum As Integer = 0

                    For Each singleByte As Byte In lineBytes
                        '<berechnen der 2. Prüfsumme>
                        checksum += singleByte
                    Next
                    '<Prüfsumme checksum1=checksum Mod 256 berechnen>
                    Dim checksum1 As Integer
                    ' Same checksum rule as in ReadAll: high = sum \ 256 and low = sum Mod 256,
                    ' each 13 replaced by 14. Example: bytes summing to 525 give high 2 and low
                    ' 13, which is sent as 14.
                    Dim checksum2 As Integer = checksum \ 256
                    If checksum2 = 13 Then
                        checksum2 = 14
                    End If
                    checksum1 = checksum Mod 256

                    If checksum1 = &HD Then
                        checksum1 = &HE
                    End If

                    ' Length + 3 bytes: the line, then the high checksum, the low checksum and
                    ' &HD. No leading sequence byte is added, and the high byte comes before the
                    ' low byte.
                    Dim lineBytesEnd() As Byte = New Byte(lineBytes.Length + 2) {}

                    Array.Copy(lineBytes, lineBytesEnd, lineBytes.Length)

                    lineBytesEnd(lineBytesEnd.Length - 3) = checksum2
                    lineBytesEnd(lineBytesEnd.Length - 2) = checksum1
                    lineBytesEnd(lineBytesEnd.Length - 1) = &HD
                    sendAndWait(lineBytesEnd, 0, lineBytesEnd.Length)
                Loop While access
            End If
        Next line

        ' OVER ends the upload and also has to be acknowledged.
        sendAndWait(OVER, 0, 5)
        RemoveHandler port.DataReceived, delegates

        Return True
    End Function

    ''' <summary>
    ''' Writes the command up to three times. Each time it waits up to 2 seconds for the
    ''' DataReceived signal, then parses reply bytes until the answer is complete or a read fails. A
    ''' complete Ack stops early, resets the parser and returns True. Otherwise the last parser
    ''' response decides: Nak or Unrecognized throw their own IOException, and anything else throws
    ''' the generic one.
    ''' </summary>
    Private Function sendAndWait(ByVal buffer() As Byte, offset As Integer, count As Integer) As Boolean
        For i As Integer = 0 To 2
            Dim answerComplete As Boolean
            wait.Reset()
            port.Write(buffer, offset, count)
            ' The wait's result is ignored: the reply is read either way, and port.ReadTimeout
            ' limits each byte.
            wait.WaitOne(2000, False)
            Do
                Try
                    answerComplete = parser.ParseByte(port.ReadByte())
                Catch ex As Exception
                    ' Any read error, usually a timeout, ends this attempt, and the next iteration
                    ' writes the command again.
                    Exit Do
                End Try
            Loop Until answerComplete
            ' An Ack counts only if the parser finished the answer.
            If parser.Response = Responses.Ack And answerComplete Then
                Exit For
            End If
        Next
        Select Case parser.Response
            Case Responses.Unrecognized
                Throw New System.IO.IOException("Scannerantwort konnte nicht ausgewertet Werden.")
            Case Responses.Nak
                Throw New System.IO.IOException("Scanner hat den Befehl nicht erkannt.")
            Case Responses.Ack
                parser.Reset()
                Return True
            Case Else
                Throw New System.IO.IOException("Befehl konnte nicht ausgeführt werden.")
        End Select
    End Function

    Private Sub DataReceivedHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        ' Runs on the port's event thread and only releases sendAndWait's wait.
        wait.Set()
    End Sub
#End Region

End Class
