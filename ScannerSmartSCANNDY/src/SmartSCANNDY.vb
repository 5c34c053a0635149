' Drives a barcode scanner through the native SCANNDYDll library behind the CollectorAdapter
' members: opening and closing the port, reading scanned records into a DataTable, clearing the
' device, reading and writing configuration fields, and listing matching serial ports. OpenConn
' has to run after the baud rate and port are set, through Init or the properties, because it
' initialises the DLL with them and assigns scanndyID, the name buffer that every later DLL call
' passes. Most operations first wait in checkBusy until the DLL stops reporting busy. They then
' issue a numbered command or a configuration call and hand the DLL's return code to checkReturn,
' which turns known failure codes into ScannerException. Configuration values are addressed by
' page and field number, written with setCfgData and committed with cfgData, and the paramChanged
' flag makes the next read reload the configuration first.
Imports ScannerInterface
Imports System.Text
Imports System.Management
Imports System.Threading

''' <summary>
''' Holds the state of one connection: port and baud settings, the name buffer, the memory number
''' and the table of scanned rows that ReadAll refills on each call.
''' </summary>
Public Class SmartSCANNDY
    Inherits CollectorAdapter

    'Diese Konstanten kommen aus der DLL, bitte nicht verändern
    Private Const DRIVER_NAME As String = "xxx"

    'Returncodes
    Private Const DR_Timeout As Int64 = -3
    Private Const DR_Logout As Int64 = -2
    Private Const DR_Error As Int64 = -1
    Private Const DR_NotOk As Int64 = 0
    ''' <summary>
    ''' DR_Ok (1) is the only success value, and it is also the memory number set in the constructor
    ''' and the write flag handed to cfgData when committing; DR_NotOk (0) is the write flag used
    ''' when reloading.
    ''' </summary>
    Private Const DR_Ok As Int64 = 1
    Private Const DR_Wait As Int64 = 2
    Private Const DR_Busy As Int64 = 3
    Private Const DR_FrameError As Int64 = 4
    Private Const DR_NotPresent As Int64 = 5
    Private Const DR_CmdTimeout As Int64 = 6
    Private Const DR_IllegalCmd As Int64 = 7
    Private Const DR_NotErased As Int64 = 8
    Private Const DR_ScdyUnknown As Int64 = 9
    Private Const DR_NotConnected As Int64 = 10
    Private Const DR_IllegalScdy As Int64 = 11
    Private Const DR_NoPage As Int64 = 12
    Private Const DR_CmdPending As Int64 = 13
    Private Const DR_NokFromScdy As Int64 = 14
    Private Const DR_IllegalPage As Int64 = 15
    Private Const DR_IllegalIndex As Int64 = 16
    Private Const DR_NoInit As Int64 = 17
    Private Const DR_NoDataBuffer As Int64 = 18
    Private Const DR_DataToBig As Int64 = 19
    Private Const DR_ScdyIsClient As Int64 = 20
    Private Const DR_ScdySpace As Int64 = 21

    ''' <summary>
    ''' Codes from 101 upward form a separate range; checkReturn's messages tie them to the
    ''' interface and the options passed to initSCANNDYDll.
    ''' </summary>
    Private Const DR_NoInterface As Int64 = 101
    Private Const DR_LockedInterface As Int64 = 102
    Private Const DR_NoOptions As Int64 = 103
    Private Const DR_UnknownOption As Int64 = 104
    Private Const DR_EmptyOption As Int64 = 105
    Private Const DR_UnknownError As Int64 = 106
    Private Const DR_ModeError As Int64 = 107
    Private Const DR_ParameterError As Int64 = 108
    Private Const DR_BrokenInterface As Int64 = 109


    ''' <summary>
    ''' Anzahl wiederholungen bei der Suche nach einer Verbindung
    ''' </summary>
    Private Const WAITFORSCANNDY As Integer = 20

    ''' <summary>
    ''' Gibt an ob bei Busy gewartet werden soll
    ''' </summary>
    Private Const WAITONBUSY As Boolean = True

    ''' <summary>
    ''' Accepted only as 9600, 19200 or 38400 through pComBaud; it stays 0 until set.
    ''' </summary>
    Private baudRate As Integer
    ''' <summary>
    ''' Port number parsed from the pComPort string; set to -1 when a non-positive value is
    ''' rejected.
    ''' </summary>
    Private comPort As Integer
    ''' <summary>
    ''' Created in the constructor with timestamp, barcode and comport columns; ReadAll clears and
    ''' refills this same instance.
    ''' </summary>
    Private inhaltAll As DataTable

    ''' <summary>
    ''' Passed as nameBuffer on every DLL call; it is assigned only in OpenConn, so it is Nothing
    ''' until the first OpenConn.
    ''' </summary>
    Private scanndyID() As Byte
    ''' <summary>
    ''' Set to 1 in the constructor and passed as the memory argument to getProgress, command 104
    ''' and getSCANNDYData.
    ''' </summary>
    Private mem As Integer

    ''' <summary>
    ''' True after construction and after each committed write; GetParam then reloads the
    ''' configuration before reading and clears the flag once a read succeeds.
    ''' </summary>
    Private paramChanged As Boolean

    ''' <summary>
    ''' Each Declare binds to the native library at the relative path lib\SCANNDYDll.dll; byte
    ''' arrays are buffers the DLL reads or fills, and ByRef Integers can be written back by the
    ''' DLL.
    ''' </summary>
    Private Declare Function getProgress Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal mem As Integer, ByRef current As Integer, ByRef max As Integer) As Integer
    Private Declare Function initSCANNDYDll Lib "lib\SCANNDYDll.dll" (ByVal comInterface As Integer, ByVal baudrate As Integer, ByVal paraString() As Byte) As Integer
    Private Declare Sub exitSCANNDYDll Lib "lib\SCANNDYDll.dll" ()
    Private Declare Function isSCANNDYConnected Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte) As Integer
    Private Declare Function setSCANNDYCommand Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal cmd As Integer, ByRef cmdData As Integer, ByVal addData1() As Byte, ByVal addData2() As Byte) As Integer
    Private Declare Function getSCANNDYData Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal mem As Integer, ByVal num As Integer, ByVal dataBuf() As Byte) As Integer
    Private Declare Function setCfgData Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal page As Integer, ByVal num As Integer, ByVal dataBuf() As Byte) As Integer
    Private Declare Function getCfgData Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal page As Integer, ByVal num As Integer, ByVal dataBuf() As Byte) As Integer
    ''' <summary>
    ''' The write argument receives DR_NotOk (0) in GetParam and GetTime and DR_Ok (1) in SetParam
    ''' and SetMultParam, after the new values were passed to setCfgData.
    ''' </summary>
    Private Declare Function cfgData Lib "lib\SCANNDYDll.dll" (ByVal nameBuffer() As Byte, ByVal write As Integer) As Integer


    ''' <summary>
    ''' Maps a DLL return code to a result: DR_Ok gives True, each listed failure code throws
    ''' ScannerException with its own German message, and anything else gives False.
    ''' </summary>
    Private Function checkReturn(ByVal ret As Integer) As Boolean

        Select Case ret
            Case DR_Ok
                Return True
            Case DR_IllegalCmd
                Throw New ScannerInterface.ScannerException("Die übergebene Befehlsnr.. Ist ungültig")
            Case DR_ScdyUnknown
                Throw New ScannerInterface.ScannerException("Verbindung zum Scanner fehlgeschlagen. Prüfen Sie bitte ob der Scanner eingeschaltet ist und die Batterien geladen sind.")
            Case DR_NokFromScdy
                Throw New ScannerInterface.ScannerException("Das SCANNDY hat die Verarbeitung des Befehls abgelehnt")
            Case DR_ScdySpace
                Throw New ScannerInterface.ScannerException("Der Speicher im SCANNDY ist für die Daten zu klein")
            Case DR_FrameError
                Throw New ScannerInterface.ScannerException("Im Rahmen der Übertragung ist ein Fehler aufgetreten")
            Case DR_CmdPending
                Throw New ScannerInterface.ScannerException("Es wartet bereits ein Kommando auf seine Ausführung")
            Case DR_Busy
                Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
            Case DR_NotErased
                Throw New ScannerInterface.ScannerException("Die DLL-Speicherseite konnte nicht gelöscht werden, da Daten von/zur Seite übertragen(werden)")
            Case DR_NotConnected
                Throw New ScannerInterface.ScannerException("Verbindung zum Scanner fehlgeschlagen. Prüfen Sie ob die Batterien geladen und der Scanner angeschlossen und eingeschaltet ist.")
            Case DR_Error
                Throw New ScannerInterface.ScannerException("Es trat ein unbekannter Fehler auf")
            Case DR_CmdTimeout
                Throw New ScannerInterface.ScannerException("Die Übertragungsbefehle wurden nicht ausgeführt")
            Case DR_Logout
                Throw New ScannerInterface.ScannerException("Das SCANNDY wurde mit Befehl 2 vorher abgemeldet")
            Case DR_Timeout
                Throw New ScannerInterface.ScannerException("Während der Übertragung kam es zu einem Timeout")
            Case DR_IllegalPage
                Throw New ScannerInterface.ScannerException("Die übergebene Speicherseite ist kleiner 1")
            Case DR_NoInit
                Throw New ScannerInterface.ScannerException("Die DLL wurde nicht mit initSCANNDYDll initialisiert")
            Case DR_Wait
                Throw New ScannerInterface.ScannerException("die Datenzeile wurde noch nicht empfangen, Übertragung ist aktiv, später erneut versuchen")
            Case DR_NotPresent
                Throw New ScannerInterface.ScannerException("Das angeforderte Konfigurationsdatum ist leer.")
            Case DR_IllegalScdy
                Throw New ScannerInterface.ScannerException("der in nameBuffer übergebene Wert enthält Buchstaben und ist somit ungültig")
            Case DR_NoPage
                Throw New ScannerInterface.ScannerException("Die angeforderte Speicherseite page ist vollständig leer.")
            Case DR_IllegalIndex
                Throw New ScannerInterface.ScannerException("Der Wert für num ist kleiner 1")
            Case DR_NoDataBuffer
                Throw New ScannerInterface.ScannerException("Als dataBuf wurde ein NULL-Zeiger übergeben")
            Case DR_DataToBig
                Throw New ScannerInterface.ScannerException("dataBuf ist länger als 1000 Zeichen.")
            Case DR_ScdyIsClient
                Throw New ScannerInterface.ScannerException("Das SCANNDY ist als Client verbunden und reagiert nicht auf Befehle")
            Case DR_NoInterface
                Throw New ScannerInterface.ScannerException("Die angegebene Schnittstelle ist im Moment nicht vorhanden")
            Case DR_LockedInterface
                Throw New ScannerInterface.ScannerException("Die Schnittstelle ist zur Zeit belegt.")
            Case DR_NoOptions
                Throw New ScannerInterface.ScannerException("Es wurde keine Baudrate angegeben")
            Case DR_UnknownOption
                Throw New ScannerInterface.ScannerException("Es wurde eine unbekannte Option angegeben")
            Case DR_EmptyOption
                Throw New ScannerInterface.ScannerException("Es wurde eine leere Option angegeben")
            Case DR_UnknownError
                Throw New ScannerInterface.ScannerException("Es trat ein unbekannter Fehler auf")
            Case DR_ModeError
                Throw New ScannerInterface.ScannerException("Es wurde versucht, auf falsche Art die Baudrate festzulegen")
            Case DR_ParameterError
                Throw New ScannerInterface.ScannerException("Ein Parameter hat einen ungültigen Wert (z. B. Baudrate=4711)")
            Case DR_BrokenInterface
                Throw New ScannerInterface.ScannerException("Die ausgewählte Schnittstelle arbeitet nicht korrekt")
            ' Only DR_NotOk (0) and codes not listed above reach this branch, so callers that
            ' throw a generic message when the result is False do so only for these values.
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Waits until getProgress for the current name buffer and memory reports DR_Ok; True means the
    ''' device is free, and False means getProgress returned 0 or an unlisted code.
    ''' </summary>
    Private Function checkBusy() As Boolean

        Dim current As Integer = 1
        Dim max As Integer = 2
        Dim ret As Integer

        Do

            ret = getProgress(scanndyID, mem, current, max)

            ' DR_Busy falls through to the sleep and polls again every 500 ms with no limit on the
            ' number of rounds; DR_Ok leaves the loop, and any other code either throws in
            ' checkReturn or returns False.
            Select Case ret
                Case DR_Ok
                    Exit Do
                Case DR_Busy
                Case Else
                    Return checkReturn(ret)
            End Select

            Threading.Thread.Sleep(500)

        Loop

        Return True

    End Function

    ''' <summary>
    ''' Diese Funktion löscht alle Daten aus dem Scanndy
    ''' </summary>
    Public Overrides Function ClearData() As Boolean

        Dim ret As Integer
        ' One-byte buffer passed for both additional data arguments of command 33.
        Dim nulBuffer(0) As Byte
        Dim cmdData As Integer = 1

        ' When checkBusy returns False (a return code of 0 or an unknown one), the command is not
        ' sent and the busy message is thrown instead.
        If checkBusy() Then
            ret = setSCANNDYCommand(scanndyID, 33, cmdData, nulBuffer, nulBuffer)
        Else
            Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
        End If

        ' The command's own return code decides the result: True on DR_Ok, an exception for listed
        ' codes, False otherwise.
        Return checkReturn(ret)

    End Function

    ''' <summary>
    ''' Schließt die Verbindung zum Scanner
    ''' </summary>
    Public Overrides Function CloseConn() As Boolean

        ' Ends the DLL session; the method reports True in every case.
        exitSCANNDYDll()

        Return True

    End Function

    ''' <summary>
    ''' Diese Funktion wird verwendet, um zu erfahren, ob Daten zur Übertragung im Scanner vorhanden sind.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Overrides Function DataAvailable() As Boolean

        Dim ret As Integer
        Dim data As Integer = mem

        ' Command 104 is sent with the memory number before the record count is queried; ReadAll
        ' uses the same order.
        If checkBusy() Then
            ret = setSCANNDYCommand(scanndyID, 104, data, New Byte() {}, New Byte() {})
        Else
            Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
        End If

        If checkReturn(ret) Then

            Dim recordCount As Integer = 1

            If checkBusy() Then
                ' The DLL writes the record count into recordCount through ByRef, and only a positive
                ' count means data is available.
                ret = setSCANNDYCommand(scanndyID, 32, recordCount, New Byte() {}, New Byte() {})
            Else
                Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
            End If

            ' If the count query returns 0 or an unknown code, this If is skipped and the function
            ' ends without Return, which yields the Boolean default False.
            If checkReturn(ret) Then

                If recordCount > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Liest den angegebenen Parameter aus dem Scanner 
    ''' </summary>
    ''' <param name="param">auszulesender Parameter</param>
    ''' <returns>Parameterwert als String</returns>
    Public Overrides Function GetParam(ByVal param As Integer) As String

        Dim ret As Integer
        Dim data As Integer = mem
        Dim value As String = Nothing

        ' The reload runs only while paramChanged is set: command 104 with the memory number, then
        ' cfgData with write 0, each preceded by a busy wait.
        If paramChanged Then

            If checkBusy() Then
                ret = setSCANNDYCommand(scanndyID, 104, data, New Byte() {}, New Byte() {})
            Else
                Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
            End If

            ' A 0 or unknown code from command 104 leads to the generic error; listed codes have
            ' already thrown inside checkReturn.
            If checkReturn(ret) Then

                If checkBusy() Then
                    ret = cfgData(scanndyID, DR_NotOk)
                    If Not checkReturn(ret) Then
                        Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
                    End If
                Else
                    Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
                End If

            Else
                Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
            End If

        End If

        ' Each identifier maps to a page, a field number and a fixed buffer whose length is the
        ' declared upper bound plus one, e.g. b(3) gives 4 bytes and b(199) gives 200. The bytes
        ' are decoded as they are, so zero bytes the DLL leaves unfilled stay in the string as NUL
        ' characters.
        Select Case param

            ' Both identifiers read the same field, page 2 field 21.
            Case ParameterIdentifier.AP_ComBaud, ParameterIdentifier.AP_Holeutf8
                Dim b(3) As Byte
                ret = getCfgData(scanndyID, 2, 21, b)
                ' Encoding.Default depends on the runtime and system settings, so the same bytes
                ' can decode differently on another machine.
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_OpMode
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 5, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Led
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 12, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Kopfzeilen
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 6, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G1

                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 22, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ScanAlsTast
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 7, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ScanAlsTastSort
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 8, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_CharConv
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 30, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ReadPause
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 31, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_LeseGeschw
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 32, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ScanAlsTastMerker
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 36, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ScanAlsTastMerkerWennVorh
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 37, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin1Pos
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 9, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin1Mode
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 10, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin1Go
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 11, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin2Mode
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 13, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin2Go
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 14, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin3Mode
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 15, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin3Go
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 16, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin4Mode
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 17, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Pin4Go
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 18, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_UhrAnz
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 19, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Trennzeichen
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 20, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_FehlerToene
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 21, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Intervall
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 23, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G2
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 24, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G3
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 25, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G4
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 26, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G5
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 27, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G6
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 28, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_KeepAlive
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 1, 29, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Wlan
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 33, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanProto
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 34, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_DHCP
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 35, b)
                value = Encoding.Default.GetString(b)


            Case ParameterIdentifier.AP_Role
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 38, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_FTP
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 39, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Telnet
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 40, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Service
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 1, 41, b)
                value = Encoding.Default.GetString(b)

            'SCANNDY Stammdaten
            Case ParameterIdentifier.AP_ComPort
                Dim b(3) As Byte
                ret = getCfgData(scanndyID, 2, 2, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_KomAdr
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 2, 3, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_OmniMode
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 2, 4, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_Timeout_USB
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 2, 5, b)
                value = Encoding.Default.GetString(b)

            ' The only field decoded as ASCII instead of with Encoding.Default.
            Case ParameterIdentifier.AP_WlanSSID
                Dim b(19) As Byte
                ret = getCfgData(scanndyID, 2, 11, b)
                value = Encoding.ASCII.GetString(b)

            Case ParameterIdentifier.AP_WlanGateway
                Dim b(7) As Byte
                ret = getCfgData(scanndyID, 2, 12, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanIP
                Dim b(7) As Byte
                ret = getCfgData(scanndyID, 2, 13, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanNetmask
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 2, 14, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanChannel
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 2, 15, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_MAC_Addr
                Dim b(5) As Byte
                ret = getCfgData(scanndyID, 2, 17, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_VendorString
                Dim b(11) As Byte
                ret = getCfgData(scanndyID, 2, 18, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ProductString
                Dim b(11) As Byte
                ret = getCfgData(scanndyID, 2, 19, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_DebugOutput
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 2, 20, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ClientDestAddr
                Dim b(199) As Byte
                ret = getCfgData(scanndyID, 3, 1, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_ClientDestPort
                Dim b(2) As Byte
                ret = getCfgData(scanndyID, 3, 2, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanClientSSID
                Dim b(199) As Byte
                ret = getCfgData(scanndyID, 3, 3, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_WlanClientChannel
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 3, 4, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G1_Client
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 3, 5, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_G2_Client
                Dim b(0) As Byte
                ret = getCfgData(scanndyID, 3, 6, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_DLLARRAY_length_header
                Dim b(3) As Byte
                ret = getCfgData(scanndyID, 4, 1, b)
                value = Encoding.Default.GetString(b)

            Case ParameterIdentifier.AP_DLLARRAY_header
                Dim b(199) As Byte
                ret = getCfgData(scanndyID, 4, 2, b)
                value = Encoding.Default.GetString(b)

            ' Unknown identifiers throw before any getCfgData call, so no return code is checked
            ' for them.
            Case Else
                Throw New ScannerInterface.WrongParameterException("Dieser Parameter wird nicht unterstützt")

        End Select

        ' paramChanged is cleared only after a successful read, so a failed read leaves the reload
        ' pending for the next call.
        If checkReturn(ret) Then
            paramChanged = False
            Return value
        Else
            Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
        End If

    End Function

    ''' <summary>
    ''' Öffnet die COM-Verbindung
    ''' </summary>
    Public Overrides Function OpenConn() As Boolean

        Dim success As Integer
        Dim oldResult As Integer

        ' Closing first means a session from an earlier OpenConn is ended before the DLL is
        ' initialised again.
        exitSCANNDYDll()

        ' pComPort is the String property and is converted back to an Integer for the call; an
        ' empty byte array is passed as the option string.
        success = initSCANNDYDll(pComPort, pComBaud, New Byte() {})
        ' From here on, every DLL call identifies the device with the bytes of the text Any
        ' followed by a space, in the default encoding.
        scanndyID = System.Text.Encoding.Default.GetBytes("Any ")

        If checkReturn(success) Then

            '  Versuchen ob SCANNDY erreichbar ist
            Dim i As Integer
            ' The loop calls isSCANNDYConnected at most 21 times, with a 500 ms pause after each
            ' of the first 20 calls, about 10 seconds in total. The counter check runs before the
            ' success check, so even an immediate DR_Ok still waits one 500 ms pause before the
            ' loop ends.
            i = 0
            While True
                success = isSCANNDYConnected(scanndyID)
                oldResult = success
                If i >= WAITFORSCANNDY Then Exit While
                i = i + 1
                Threading.Thread.Sleep(500)
                If success = DR_Ok Then Exit While
            End While

            ' Logout SCNDY bzw. mögliche alte Verbindung löschen. ( dafür das Return wieder speichern ;-) )
            setSCANNDYCommand(scanndyID, 123, 0, Nothing, Nothing)
            ' Versuchen die Verbindung aufzubauen
            setSCANNDYCommand(scanndyID, 131, 0, Nothing, Nothing)

            ' Only the last connection probe decides the outcome, because the return codes of the
            ' two commands sent before it are not kept. A listed error code such as
            ' DR_NotConnected throws instead of returning False.
            Return checkReturn(success)

        Else
            ' Reached when initSCANNDYDll returns 0 or an unlisted code; listed error codes have
            ' already thrown in checkReturn.
            Return False
        End If

    End Function

    ''' <summary>
    ''' Counts the rows left by the last ReadAll; the constructor creates the table, so the zero
    ''' branch only covers a table that is Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property pAnzahlSaetze As Integer
        Get
            If inhaltAll IsNot Nothing Then
                Return inhaltAll.Rows.Count
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides Property pComBaud As Integer
        Get
            Return baudRate
        End Get
        Set(ByVal value As Integer)

            ' Any other value throws and leaves the stored baud rate unchanged.
            If (value <> 9600 And value <> 19200 And value <> 38400) Then Throw New ScannerInterface.WrongParameterException("Baud-Rate wird nicht unterstützt")
            baudRate = value

        End Set
    End Property

    Public Overrides Property pComParameter As ScannerInterface.SerialParameters
        Get
            Return Nothing
        End Get
        Set(ByVal value As ScannerInterface.SerialParameters)
        End Set
    End Property

    Public Overrides Property pComPort As String
        Get
            Return comPort
        End Get
        Set(ByVal value As String)
            ' CInt converts the text, e.g. "3" gives port 3. "0" or a negative number stores -1
            ' before throwing, and text that is not a number throws from CInt before anything is
            ' stored.
            If CInt(value) > 0 Then
                comPort = value
            Else
                comPort = -1
                Throw New ScannerInterface.WrongParameterException("COM-Port ungültig")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each get reads the device through GetParam and converts the returned text with CBool; each
    ''' set writes "1" or "0" and commits it at once through SetParam.
    ''' </summary>
    Public Overrides Property pDebugging As Boolean
        Get
            Return CBool(GetParam(ParameterIdentifier.AP_DebugOutput))
        End Get
        Set(ByVal value As Boolean)
            SetParam(ParameterIdentifier.AP_DebugOutput, CStr(IIf(value, "1", "0")))
        End Set
    End Property

    ''' <summary>
    ''' data table mit allen daten die gescanned wurden
    ''' </summary>
    Public Overrides ReadOnly Property pInhaltAll As System.Data.DataTable
        Get
            ' Returns the table itself rather than a copy, so a reference a caller holds sees each
            ' later clear and refill by ReadAll.
            Return inhaltAll
        End Get
    End Property

    Public Overrides Function Polling(ByVal switch As Boolean) As Boolean
        Return False
    End Function

    Public Overrides Property pPollingIntervall As Integer
        Get
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Rohdaten in Byte Array
    ''' </summary>
    Public Overrides ReadOnly Property pRawData As Byte()
        Get
        End Get
    End Property

    ''' <summary>
    ''' Loads every record of the memory into inhaltAll: command 104, then command 32, which writes
    ''' the record count into anzahl, then one getSCANNDYData call for each index from 1 to that
    ''' count.
    ''' </summary>
    Public Overrides Function ReadAll() As Boolean

        Dim ret As Integer
        ' A 201-byte receive buffer (indices 0 to 200), reused and zeroed for each record.
        Dim tmpData(200) As Byte

        If checkBusy() Then
            ret = setSCANNDYCommand(scanndyID, 104, mem, New Byte() {}, New Byte() {})
        Else
            Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
        End If

        If checkReturn(ret) Then

            Dim anzahl As Integer = 1

            If checkBusy() Then
                ret = setSCANNDYCommand(scanndyID, 32, anzahl, New Byte() {}, New Byte() {})
            Else
                Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
            End If

            If Not checkReturn(ret) Then
                Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
            End If

            ' The table is emptied only after the count is known, so a failing count query keeps
            ' the previous rows, while a failure later in the loop leaves a partly filled table.
            inhaltAll.Clear()

            Dim tmp As String
            Dim barcode As String
            Dim timestamp As DateTime
            Dim recordBytes() As Byte

            ' Seeds the loop condition so that the first record is requested.
            ret = DR_Ok

            Dim index As Integer = 1

            ' With a count of 0 or less, nothing is read and the function ends without Return,
            ' giving False with an empty table.
            If anzahl > 0 Then
                While (ret = DR_Ok Or ret = DR_Wait) And index <= anzahl

                    ' Zeroing first stops bytes of a longer earlier record from surviving behind a
                    ' shorter one, where removeTrailingNull would keep them.
                    Array.Clear(tmpData, 0, tmpData.Length)
                    ret = getSCANNDYData(scanndyID, mem, index, tmpData)

                    If ret = DR_Ok Then
                        ' The first 19 characters hold the timestamp: year at positions 0–3, month
                        ' 5–6, day 8–9, hour 11–12, minute 14–15 and second 17–18; the characters
                        ' at 4, 7, 10, 13 and 16 are skipped.
                        tmp = Encoding.Default.GetString(tmpData, 0, 19)
                        recordBytes = removeTrailingNull(tmpData)

                        If recordBytes Is Nothing Then Throw New ScannerInterface.ScannerException("Gelesener Barcode enthält keine Daten")

                        ' The barcode starts at byte 20 of the trimmed record (the value of
                        ' WAITFORSCANNDY) and runs to its last non-zero byte; for a trimmed record
                        ' of 32 bytes, that is 12 bytes.
                        barcode = Encoding.Default.GetString(recordBytes, WAITFORSCANNDY, recordBytes.Length - WAITFORSCANNDY)
                        timestamp = New DateTime(tmp.Substring(0, 4), tmp.Substring(5, 2), tmp.Substring(8, 2), tmp.Substring(11, 2), tmp.Substring(14, 2), tmp.Substring(17, 2))
                        ' Values are added by position in column order; comPort is the Integer
                        ' port number, stored in the String column.
                        inhaltAll.Rows.Add(timestamp, barcode, comPort)

                        index = index + 1

                    ElseIf (ret = DR_Wait) Then
                        ' DR_Wait leaves index unchanged, so the same record is requested again
                        ' after 10 ms, with no limit on these retries.
                        Threading.Thread.Sleep(10)
                    ElseIf Not checkReturn(ret) Then
                        ' Listed codes have already thrown their own message inside checkReturn;
                        ' only 0 or an unknown code reaches this generic error.
                        Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
                    End If

                End While
                ' Every code other than DR_Ok and DR_Wait throws, so the loop ends only when index
                ' passes anzahl.
                Return True
            End If


        Else
            Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
        End If

    End Function

    ''' <summary>
    ''' Returns a copy of bytes cut after its last non-zero byte, e.g. {65, 66, 0, 0} becomes {65,
    ''' 66}. Zeros inside the data are kept, and an all-zero or empty array gives Nothing. The
    ''' argument is passed ByRef but is not changed.
    ''' </summary>
    Private Function removeTrailingNull(ByRef bytes() As Byte) As Byte()

        For i As Integer = bytes.Length - 1 To 0 Step -1
            If bytes(i) <> 0 Then
                Dim temp(i) As Byte
                Array.Copy(bytes, temp, i + 1)
                Return temp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one field and commits it at once: SetParamDiff stores the value, cfgData with write 1
    ''' commits it, and paramChanged makes the next GetParam reload the configuration.
    ''' </summary>
    Public Overrides Function SetParam(ByVal param As Integer, ByVal wert As String) As Boolean

        Dim ret As Integer

        ret = SetParamDiff(param, wert)

        ' VB's And evaluates both sides, so checkBusy runs even when the write returned 0 or an
        ' unknown code; listed error codes have already thrown inside checkReturn.
        If checkReturn(ret) And checkBusy() Then
            ret = cfgData(scanndyID, DR_Ok)
            If checkReturn(ret) Then
                paramChanged = True
                Return True
            Else
                Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
            End If
        Else
            Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
        End If

    End Function

    ''' <summary>
    ''' Zeit setzen
    ''' </summary>
    Public Overrides Function SetTime(ByVal datum As DateTime) As Boolean

        'nichts
        Return True

    End Function

    Public Sub New()
        MyBase.New()

        ' mem takes the value of DR_Ok, which is 1.
        mem = DR_Ok
        paramChanged = True
        inhaltAll = New DataTable
        ' Column order matters: ReadAll adds rows by position as timestamp, barcode and comport.
        inhaltAll.Columns.Add("scan.timestamp", GetType(DateTime))
        inhaltAll.Columns.Add("scan.barcode", GetType(String))
        inhaltAll.Columns.Add("scan.comport", GetType(String))

    End Sub

    ''' <summary>
    ''' Zeit im Scanner auslesen
    ''' </summary>
    ''' <returns>Zeit aus dem Scanner als DateTime</returns>
    Public Overrides Function GetTime() As DateTime

        Dim ret As Integer
        Dim data As Integer = mem
        Dim sd As DateTime

        If checkBusy() Then
            ret = setSCANNDYCommand(scanndyID, 104, data, New Byte() {}, New Byte() {})
        Else
            Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
        End If

        If checkReturn(ret) Then

            Dim tmp2(14) As Byte
            Dim value As String

            If checkBusy() Then
                ' Unlike GetParam, this reload with write 0 runs on every call, whatever
                ' paramChanged holds, and it leaves the flag as it is.
                ret = cfgData(scanndyID, DR_NotOk)
            Else
                Throw New ScannerInterface.ScannerException("Es findet eine Datenübertragung statt")
            End If

            If checkReturn(ret) Then
                ' Page 2 field 16 is read into a 15-byte buffer.
                ret = getCfgData(scanndyID, 2, 16, tmp2)
                If Not checkReturn(ret) Then
                    Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
                End If
            Else
                Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
            End If

            ' Only the first 14 characters are parsed and the 15th byte is ignored; the Substring
            ' results are converted to Integer implicitly, so text that is not a digit throws
            ' there.
            value = Encoding.Default.GetString(tmp2)
            'yyyymmddhhmmss
            sd = New DateTime(value.Substring(0, 4), value.Substring(4, 2), value.Substring(6, 2), value.Substring(8, 2), value.Substring(10, 2), value.Substring(12, 2))

        Else
            Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
        End If

        Return sd

    End Function

    ''' <summary>
    ''' Initialisiert die Klasse
    ''' </summary>
    ''' <param name="comPort">Com-Port an der der Barcodescanner angeschlossen ist</param>
    ''' <param name="baudRate">Baud-Rate des Barcodescanners</param>
    ''' <param name="delegates">Delegates für diverse Callback-Funktionen</param>
    Public Overrides Sub Init(ByVal comPort As String, ByVal baudRate As Integer, Optional ByVal delegates As IDelegates = Nothing, Optional ByVal serialPrameters As SerialParameters = Nothing)
        ' Only stores the settings, so OpenConn still has to be called; the baud rate is checked
        ' first, so an invalid baud rate throws before the port is touched.
        Me.pComBaud = baudRate
        Me.pComPort = comPort
    End Sub

    ''' <summary>
    ''' damit mehrere setzen vor committen muss
    ''' </summary>
    ''' <param name="paramValues">ParameterIdentifier, Parameter Wert</param>
    Public Overrides Function SetMultParam(ByVal paramValues As System.Collections.Generic.Dictionary(Of Integer, String)) As Boolean

        Dim ret As Integer

        ' Stages each value with SetParamDiff and commits them together with a single cfgData
        ' call, so the whole dictionary takes one commit.
        If paramValues.Count > 0 Then

            For Each kvp As KeyValuePair(Of Integer, String) In paramValues

                ret = SetParamDiff(kvp.Key, kvp.Value)

                ' A failure throws in the middle of the loop, and values already passed to
                ' setCfgData are not committed by this call because cfgData is never reached.
                If Not checkReturn(ret) Then
                    Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
                End If

            Next

            If checkBusy() Then
                ret = cfgData(scanndyID, DR_Ok)
                If checkReturn(ret) Then
                    paramChanged = True
                    Return True
                Else
                    Throw New ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten")
                End If
            Else
                ' Returned without a commit when checkBusy yields False for a return code of 0 or
                ' an unknown one.
                Return False
            End If

        Else
            Throw New ScannerInterface.WrongParameterException("Es wurden keine Parameter übergeben!")

        End If

    End Function


    ''' <summary>
    ''' Setzen eines Parameters ohne commit
    ''' </summary>
    ''' <param name="param">ParameterIdentifier</param>
    ''' <param name="wert">Parameter Wert</param>
    Private Function SetParamDiff(ByVal param As Integer, ByVal wert As String) As Integer

        Dim ret As Integer
        Dim data As Integer = mem
        Dim value As Byte()

        ' Encoding.ASCII turns each character outside ASCII into '?', and a Nothing value throws
        ' ArgumentNullException. The bytes go to the DLL without padding or any length check
        ' against the buffer sizes GetParam reads.
        value = Encoding.ASCII.GetBytes(wert)

        ' Uses the same page and field numbers as GetParam, so a committed value is read back from
        ' the same place.
        Select Case param

            Case ParameterIdentifier.AP_ComBaud, ParameterIdentifier.AP_Holeutf8
                ret = setCfgData(scanndyID, 2, 21, value)

            Case ParameterIdentifier.AP_OpMode
                ret = setCfgData(scanndyID, 1, 5, value)

            Case ParameterIdentifier.AP_Led
                ret = setCfgData(scanndyID, 1, 12, value)

            Case ParameterIdentifier.AP_Kopfzeilen
                ret = setCfgData(scanndyID, 1, 6, value)

            Case ParameterIdentifier.AP_G1
                ret = setCfgData(scanndyID, 1, 22, value)

            Case ParameterIdentifier.AP_ScanAlsTast
                ret = setCfgData(scanndyID, 1, 7, value)

            Case ParameterIdentifier.AP_ScanAlsTastSort
                ret = setCfgData(scanndyID, 1, 8, value)

            Case ParameterIdentifier.AP_CharConv
                ret = setCfgData(scanndyID, 1, 30, value)

            Case ParameterIdentifier.AP_ReadPause
                ret = setCfgData(scanndyID, 1, 31, value)

            Case ParameterIdentifier.AP_LeseGeschw
                ret = setCfgData(scanndyID, 1, 32, value)

            Case ParameterIdentifier.AP_ScanAlsTastMerker
                ret = setCfgData(scanndyID, 1, 36, value)

            Case ParameterIdentifier.AP_ScanAlsTastMerkerWennVorh
                ret = setCfgData(scanndyID, 1, 37, value)

            Case ParameterIdentifier.AP_Pin1Pos
                ret = setCfgData(scanndyID, 1, 9, value)

            Case ParameterIdentifier.AP_Pin1Mode
                ret = setCfgData(scanndyID, 1, 10, value)

            Case ParameterIdentifier.AP_Pin1Go
                ret = setCfgData(scanndyID, 1, 11, value)

            Case ParameterIdentifier.AP_Pin2Mode
                ret = setCfgData(scanndyID, 1, 13, value)

            Case ParameterIdentifier.AP_Pin2Go
                ret = setCfgData(scanndyID, 1, 14, value)

            Case ParameterIdentifier.AP_Pin3Mode
                ret = setCfgData(scanndyID, 1, 15, value)

            Case ParameterIdentifier.AP_Pin3Go
                ret = setCfgData(scanndyID, 1, 16, value)

            Case ParameterIdentifier.AP_Pin4Mode
                ret = setCfgData(scanndyID, 1, 17, value)

            Case ParameterIdentifier.AP_Pin4Go
                ret = setCfgData(scanndyID, 1, 18, value)

            Case ParameterIdentifier.AP_UhrAnz
                ret = setCfgData(scanndyID, 1, 19, value)

            Case ParameterIdentifier.AP_Trennzeichen
                ret = setCfgData(scanndyID, 1, 20, value)

            Case ParameterIdentifier.AP_FehlerToene
                ret = setCfgData(scanndyID, 1, 21, value)

            Case ParameterIdentifier.AP_Intervall
                ret = setCfgData(scanndyID, 1, 23, value)

            Case ParameterIdentifier.AP_G2
                ret = setCfgData(scanndyID, 1, 24, value)

            Case ParameterIdentifier.AP_G3
                ret = setCfgData(scanndyID, 1, 25, value)

            Case ParameterIdentifier.AP_G4
                ret = setCfgData(scanndyID, 1, 26, value)

            Case ParameterIdentifier.AP_G5
                ret = setCfgData(scanndyID, 1, 27, value)

            Case ParameterIdentifier.AP_G6
                ret = setCfgData(scanndyID, 1, 28, value)

            Case ParameterIdentifier.AP_KeepAlive
                ret = setCfgData(scanndyID, 1, 29, value)

            Case ParameterIdentifier.AP_Wlan
                ret = setCfgData(scanndyID, 1, 33, value)

            Case ParameterIdentifier.AP_WlanProto
                ret = setCfgData(scanndyID, 1, 34, value)

            Case ParameterIdentifier.AP_DHCP
                ret = setCfgData(scanndyID, 1, 35, value)

            Case ParameterIdentifier.AP_Role
                ret = setCfgData(scanndyID, 1, 38, value)

            Case ParameterIdentifier.AP_FTP
                ret = setCfgData(scanndyID, 1, 39, value)

            Case ParameterIdentifier.AP_Telnet
                ret = setCfgData(scanndyID, 1, 40, value)

            Case ParameterIdentifier.AP_Service
                ret = setCfgData(scanndyID, 1, 41, value)

            Case ParameterIdentifier.AP_ComPort
                ret = setCfgData(scanndyID, 2, 2, value)

            Case ParameterIdentifier.AP_KomAdr
                ret = setCfgData(scanndyID, 2, 3, value)

            Case ParameterIdentifier.AP_OmniMode
                ret = setCfgData(scanndyID, 2, 4, value)

            Case ParameterIdentifier.AP_Timeout_USB
                ret = setCfgData(scanndyID, 2, 5, value)

            Case ParameterIdentifier.AP_WlanSSID
                ret = setCfgData(scanndyID, 2, 11, value)

            Case ParameterIdentifier.AP_WlanGateway
                ret = setCfgData(scanndyID, 2, 12, value)

            Case ParameterIdentifier.AP_WlanIP
                ret = setCfgData(scanndyID, 2, 13, value)

            Case ParameterIdentifier.AP_WlanNetmask
                ret = setCfgData(scanndyID, 2, 14, value)

            Case ParameterIdentifier.AP_WlanChannel
                ret = setCfgData(scanndyID, 2, 15, value)

            Case ParameterIdentifier.AP_VendorString
                ret = setCfgData(scanndyID, 2, 18, value)

            Case ParameterIdentifier.AP_DebugOutput
                ret = setCfgData(scanndyID, 2, 20, value)

            Case ParameterIdentifier.AP_ClientDestAddr
                ret = setCfgData(scanndyID, 3, 1, value)

            Case ParameterIdentifier.AP_ClientDestPort
                ret = setCfgData(scanndyID, 3, 2, value)

            Case ParameterIdentifier.AP_WlanClientSSID
                ret = setCfgData(scanndyID, 3, 3, value)

            Case ParameterIdentifier.AP_WlanClientChannel
                ret = setCfgData(scanndyID, 3, 4, value)

            Case ParameterIdentifier.AP_G1_Client
                ret = setCfgData(scanndyID, 3, 5, value)

            Case ParameterIdentifier.AP_G2_Client
                ret = setCfgData(scanndyID, 3, 6, value)

            Case ParameterIdentifier.AP_DLLARRAY_length_header
                ret = setCfgData(scanndyID, 4, 1, value)

            Case ParameterIdentifier.AP_DLLARRAY_header
                ret = setCfgData(scanndyID, 4, 2, value)

            ' AP_MAC_Addr and AP_ProductString can be read by GetParam but have no case
            ' here, so setting either of them raises WrongParameterException.
            Case Else
                Throw New ScannerInterface.WrongParameterException("Dieser Parameter wird nicht unterstützt")

        End Select

        ' The raw DLL code is returned unchecked; SetParam and SetMultParam pass it to
        ' checkReturn.
        Return ret

    End Function

    ''' <summary>
    ''' Liefert den Namen zum Driver des Scanners
    ''' </summary>
    ''' <returns>Name zum Driver des Scanners</returns>
    Public Overrides Function GetDriverName() As String
        Return DRIVER_NAME
    End Function

    ''' <summary>
    ''' Liefert die Namen aller Com-Ports auf denen ein Scanner mit konkretem DriverGetriver-Namen gefunden wurde.
    ''' </summary>
    ''' <returns>string array der Portnamen.</returns>
    Public Overrides Function GetPortNames() As String()
        Try
            ' ConfigManagerErrorCode = 0 limits the WMI query to serial ports that Windows reports
            ' as working properly.
            Using searcher As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort WHERE ConfigManagerErrorCode = 0")

                Using queryCollection As ManagementObjectCollection = searcher.Get()
                    ' Sized for every returned port, then shrunk to the matches: with 3 ports of
                    ' which 1 matches, i ends at 1 and ReDim Preserve keeps one entry; with no
                    ' match, ReDim Preserve portNames(-1) yields an empty array.
                    Dim portNames(queryCollection.Count - 1) As String
                    Dim i = 0
                    For Each m As ManagementObject In queryCollection
                        ' Each ManagementObject is disposed right after its Description is
                        ' checked.
                        Using m
                            ' String.Contains compares ordinally, so the driver name must appear
                            ' with the same case.
                            If m("Description").ToString.Contains(Me.GetDriverName) Then
                                portNames(i) = m("DeviceID").ToString()
                                i += 1
                            End If
                        End Using
                    Next
                    ReDim Preserve portNames(i - 1)

                    Return portNames
                End Using
            End Using

        Catch ex As ManagementException
            ' WMI failures surface as PortNotFoundException, with the ManagementException kept as
            ' the inner exception.
            Throw New PortNotFoundException("Ports konnten nicht ermittelt werden!", ex)
        End Try
    End Function


End Class
