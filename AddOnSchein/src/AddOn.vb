Imports evrilix.ListLabel23
Imports velleRo
Imports cDS_FTP
Imports AddOnInterface
Imports BRIVIREL
Imports BRIVIREL.IWR_WIN.Text
Imports BRIVIREL.IWR_WIN.IO
Imports System.IO
Imports Logging
Imports System.Reflection

''' <summary>
''' Turns one order into several outputs. sendData parses the order, then builds and sends each one.
''' Every stage reads its own section of the INI file. HistoriePDF and AtecAbPrint share the LL
''' report engine. All writers share PosCounter for position numbering.
''' </summary>
Public Class AddOn
    Implements IAddOn

    ''' <summary>
    ''' A new instance is made at the start of each sendData call. HistoriePDF and then AtecAbPrint
    ''' each bind their own data view to it before exporting, so the second binding replaces the
    ''' first.
    ''' </summary>
    Private LL As ListLabel
    ''' <summary>
    ''' Holds the drive from the SystemDrive environment variable, for example "C:". It is the
    ''' prefix for the INI, report and dta paths built below.
    ''' </summary>
    Private SystemDir As String = System.Environment.GetEnvironmentVariable("SystemDrive")
    ''' <summary>
    ''' Running position number handed out by getFormatted for the [poscounter] placeholder. Each
    ''' writer resets it to 1, so numbering restarts in every output file.
    ''' </summary>
    Private PosCounter As Integer = 1

    ' The mail host is the setting SCHEIN_MAILHOST (environment), by default auth.smtp.kundenserver.de.
    Private ReadOnly MAILHOST As String = If(Environment.GetEnvironmentVariable("SCHEIN_MAILHOST"), "auth.smtp.kundenserver.de")
    ''' <summary>
    ''' Fixed SMTP login used by every mail section. Only the sender, subject, body and recipients
    ''' come from the INI file.
    ''' </summary>
    Private Const MAILUSER = "sender@company.example"
    Private Const MAILPW = "YOUR_MAIL_PASSWORD"
    Private Const MAILSSL = False

    ''' <summary>
    ''' logger records entry into each method at debug level. errorLogger records the exceptions
    ''' caught in the stages.
    ''' </summary>
    Dim logmanager As IWRLogManager = IWRLogManager.getInstance
    Dim logger As ILogAbstract = logmanager.getLogger(Me.GetType())
    Dim errorLogger As ILogAbstract = logmanager.getErrorLogger(Me.GetType())


    Public Property WebShopUrl As String Implements IAddOn.WebShopUrl
    Public Property StartBrowser As Integer Implements IAddOn.StartBrowser
    Public Property MainParams As String Implements IAddOn.MainParams
    Public Property ItemParams As String Implements IAddOn.ItemParams

    ''' <summary>
    ''' Runs the stages in a fixed order: history PDF, Schein file, RB file, Atec PDF, then
    ''' encryption of stored FTP credentials. Each helper writes error text into retMessage, and the
    ''' text is collected in retMsg. An empty collection means success; anything else returns False
    ''' after a message box.
    ''' </summary>
    Public Function sendData(mainParams As String, items As List(Of String), ByRef retMessage As String) As Boolean Implements IAddOn.sendData
        Dim ret As Boolean
        Dim retMsg As String
        Dim filename As String
        Dim fileHistorie As String

        Dim iniFile As String
        Dim mainDt As Dictionary(Of String, String)
        Dim itemsDt As DataTable
        ' Names the step in progress, so an exception wrapped at the end tells which stage failed.
        Dim lastFunc As String = "Start"

        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "sendData")

        LL = New ListLabel
        LL.LicensingInfo = "YOUR_LICENSING_INFO"

        ' All stages read this one file. With SystemDir "C:" it resolves to "C:\my
        ' Documents\Device Communicator\AddOn\Schein_Config.ini".
        iniFile = SystemDir & "\my Documents\Device Communicator\AddOn\" & "Schein_Config.ini"
        Try
            ' Turns the main parameter string into a name/value dictionary and the item strings
            ' into the "Scans" table. A field without "=" throws here and is wrapped by the outer
            ' Catch.
            mainDt = GetDataRow(mainParams)
            itemsDt = GetDataTable(items)

            retMsg = ""
            'Historie
            lastFunc = "HistoriePDF"
            ' The history PDF is built first and its path is kept in fileHistorie, so it can be
            ' attached to the RB mail later.
            filename = HistoriePDF(mainDt, itemsDt, iniFile, retMessage)
            fileHistorie = filename
            retMsg = retMsg & retMessage
            lastFunc = "HistorieFtpCopy"
            ' SendFtp does nothing and returns True when the file name is empty, which happens
            ' when a stage was disabled, had no matching items or failed.
            ret = SendFtp(filename, iniFile, "historieCopy_ftp", retMessage)
            retMsg = retMsg & retMessage
            'Schein
            lastFunc = "ScheinFile"
            ' Returns an empty path unless at least one item has the manufacturer Schein. With an
            ' empty path both FTP calls that follow are skipped.
            filename = ScheinWriteFile(mainDt, itemsDt, iniFile, retMessage)  'Datei füllen
            retMsg = retMsg & retMessage
            lastFunc = "ScheinFtp"
            ret = SendFtp(filename, iniFile, "schein_ftp", retMessage)
            retMsg = retMsg & retMessage
            lastFunc = "ScheinFtpCopy"
            ret = SendFtp(filename, iniFile, "scheinCopy_ftp", retMessage)
            retMsg = retMsg & retMessage
            'RB
            lastFunc = "RuckgaberFile"
            filename = RBWriteFile(mainDt, itemsDt, iniFile, retMessage)  'Datei füllen
            retMsg = retMsg & retMessage
            lastFunc = "RuckgaberMail"
            ' The RB file and the history PDF travel together as a comma-separated list, which
            ' SendMail splits into attachments. The mail is sent only when an RB file was written.
            If filename <> String.Empty Then
                ret = SendMail(filename & "," & fileHistorie, iniFile, "ruckgaber_mail", retMessage)
                retMsg = retMsg & retMessage
            End If
            lastFunc = "RuckgaberFtpCopy"
            ret = SendFtp(filename, iniFile, "ruckgaberCopy_ftp", retMessage)
            retMsg = retMsg & retMessage
            'Atec
            lastFunc = "AtecAbPrint"
            ' The Atec PDF holds only the Atec rows. Its path goes both to FTP and to mail.
            filename = AtecAbPrint(mainDt, itemsDt, iniFile, retMessage)
            retMsg = retMsg & retMessage
            lastFunc = "AtecFtpCopy"
            ret = SendFtp(filename, iniFile, "atecCopy_ftp", retMessage)
            retMsg = retMsg & retMessage
            lastFunc = "AtecMail"
            ret = SendMail(filename, iniFile, "atec_mail", retMessage)
            retMsg = retMsg & retMessage

            lastFunc = "Crypt entries"
            ' Runs after all transfers. Plain server, user and password values in the FTP sections
            ' are rewritten in "crypt[...]" form. Because DeCryptValue accepts both forms, a plain
            ' value entered by hand works on the first run.
            CryptValues(iniFile)

            ' Every stage either succeeded or was skipped only when no error text was collected.
            If retMsg = String.Empty Then
                ret = True
            Else
                ret = False
                IWR_WIN.Windows.Forms.Message_Box("Die Daten konnten ggf. nicht übertragen werden!" & vbCrLf & vbCrLf & retMessage, MsgBoxStyle.Critical, "Meldung", "", "", False)
            End If
        Catch ex As Exception
            ' Exceptions not handled inside a stage end here, for example parse errors or INI
            ' write errors. They are rethrown as one exception whose text is "FUNCTION:<stage>"
            ' and "ERROR:<message>.<inner message>".
            errorLogger.Error(lastFunc, ex)
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then msg = msg & "." & ex.InnerException.Message
            Throw New Exception(vbCrLf & "FUNCTION:" & lastFunc & vbCrLf & "ERROR:" & msg)
        End Try

        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "sendData END")

        Return ret
    End Function

    ''' <summary>
    ''' Writes one line per Schein item into a text file in the temp folder, built from the "line"
    ''' template of the "schein" section. Returns the full path, or an empty string when the section
    ''' is disabled, no Schein item exists or writing failed.
    ''' </summary>
    Private Function ScheinWriteFile(mainDt As Dictionary(Of String, String), items As DataTable, iniFile As String, ByRef retMsg As String) As String
        Dim ret As String = String.Empty
        Dim file As String
        Dim path As String
        Dim sw As StreamWriter
        Dim newValue As String
        Dim section As String = "schein"

        PosCounter = 1   'Zähler für Positionen likstellen
        ' Any "enabled" value other than "true" disables the section. A missing key counts as
        ' enabled.
        If INIRead(iniFile, section, "enabled", "true") = "true" Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "ScheinWriteFile")
            Try
                ' Passing the whole table checks whether any row has the manufacturer Schein,
                ' compared case-insensitively.
                If isValidManufactor("Schein", items, Nothing) Then
                    file = INIRead(iniFile, section, "file", "IS.txt")
                    path = System.IO.Path.GetTempPath


                    ' The file name may hold placeholders. For example "IS_[counter].txt" with
                    ' counter=5 in the section gives "IS_5.txt".
                    file = ReplaceVariable(file, mainDt, Nothing, iniFile, section)
                    If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
                    ' False overwrites an existing file of the same name. Encoding.Default writes
                    ' in the system's default code page.
                    sw = New StreamWriter(path & file, False, System.Text.Encoding.Default)

                    For Each line In items.Rows
                        ' Rows of other manufacturers are skipped. Each kept row fills the
                        ' template, with [items.x] taken from that row.
                        If isValidManufactor("Schein", Nothing, line) Then
                            newValue = INIRead(iniFile, section, "line", "")
                            newValue = ReplaceVariable(newValue, mainDt, line, iniFile, section)
                            sw.WriteLine(newValue)
                        End If
                    Next

                    ' The counter is raised only after the file has been written, so [counter]
                    ' inside the file and its name used the old value. For example, 5 is written
                    ' into the file and 6 is stored. Val gives 0 for text that is not a number, so
                    ' the counter restarts at 1.
                    Dim counter As Double = (Val(INIRead(iniFile, section, "counter", "0")) + 1)
                    INIWrite(iniFile, section, "counter", counter)

                    ret = path & file
                End If
            Catch ex As Exception
                errorLogger.Error(path & file, ex)
                retMsg = "Fehler: " & ex.Message & " beim Schreiben der Datei " & path & file & vbCrLf & vbCrLf
            Finally
                ' Closing here flushes the writer on every path, so the file is complete before
                ' SendFtp reads it.
                If sw IsNot Nothing Then sw.Close()
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same scheme as ScheinWriteFile for the "ruckgaber" section and RB items. The difference is
    ''' the file layout: "header", "header2", one "line" per RB item, then "foot".
    ''' </summary>
    Private Function RBWriteFile(mainDt As Dictionary(Of String, String), items As DataTable, iniFile As String, ByRef retMsg As String) As String
        Dim ret As String = String.Empty
        Dim file As String
        Dim path As String
        Dim sw As StreamWriter
        Dim newValue As String
        Dim section As String = "ruckgaber"

        PosCounter = 1   'Zähler für Positionen likstellen
        If INIRead(iniFile, "ruckgaber", "enabled", "true") = "true" Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "RBWriteFile")
            Try
                If isValidManufactor("RB", items, Nothing) Then
                    file = INIRead(iniFile, section, "file", "RB.txt")
                    path = System.IO.Path.GetTempPath

                    file = ReplaceVariable(file, mainDt, Nothing, iniFile, section)
                    If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
                    sw = New StreamWriter(path & file, False, System.Text.Encoding.Default)

                    ' Header and footer are filled without a row, so only global, main and section
                    ' placeholders resolve in them.
                    newValue = INIRead(iniFile, section, "header", "")
                    newValue = ReplaceVariable(newValue, mainDt, Nothing, iniFile, section)
                    sw.WriteLine(newValue)
                    newValue = INIRead(iniFile, section, "header2", "")
                    newValue = ReplaceVariable(newValue, mainDt, Nothing, iniFile, section)
                    sw.WriteLine(newValue)

                    For Each line In items.Rows
                        If isValidManufactor("RB", Nothing, line) Then
                            newValue = INIRead(iniFile, section, "line", "")        'Zeile füllen
                            newValue = ReplaceVariable(newValue, mainDt, line, iniFile, section)
                            sw.WriteLine(newValue)
                        End If
                    Next
                    newValue = INIRead(iniFile, section, "foot", "")
                    newValue = ReplaceVariable(newValue, mainDt, Nothing, iniFile, section)
                    sw.WriteLine(newValue)

                    ' Raised after writing, as in the Schein file, so the file holds the value
                    ' before the increment.
                    Dim counter As Double = (Val(INIRead(iniFile, section, "counter", "0")) + 1)
                    INIWrite(iniFile, section, "counter", counter)

                    ret = path & file
                End If
            Catch ex As Exception
                errorLogger.Error(path & file, ex)
                retMsg = "Fehler: " & ex.Message & " beim Schreiben der Datei " & path & file & vbCrLf & vbCrLf
            Finally
                If sw IsNot Nothing Then sw.Close()
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Exports the Atec rows as a PDF into the temp folder through List &amp; Label, using a .lst
    ''' report from the reports folder. Returns the PDF path, or nothing when the section is
    ''' disabled or has no Atec items.
    ''' </summary>
    Private Function AtecAbPrint(mainDt As Dictionary(Of String, String), items As DataTable, iniFile As String, ByRef retMsg As String) As String
        Dim ret As String
        Dim section As String = "atec"

        Dim directory As String = System.IO.Path.GetTempPath
        Dim reportdir As String = SystemDir & "\my documents\Device Communicator\reports\"
        ' With the default name and no placeholders this gives "<temp>\AtecOrder.pdf". The report
        ' becomes "<drive>\my documents\Device Communicator\reports\report.lst".
        Dim filename As String = directory & INIRead(iniFile, section, "file", "AtecOrder") & ".pdf"
        Dim report As String = reportdir & INIRead(iniFile, section, "report", "report") & ".lst"


        PosCounter = 1   'Zähler für Positionen likstellen
        ' Placeholders in the path are resolved before the enabled check, and PosCounter is reset
        ' here as well.
        filename = ReplaceVariable(filename, mainDt, Nothing, iniFile, section)
        If INIRead(iniFile, section, "enabled", "true") = "true" Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "AtecAbPrint")
            Try
                ' The comparison ignores case, so "AteC" matches rows with "atec" or "ATEC".
                If isValidManufactor("AteC", items, Nothing) Then
                    With LL
                        ' Binds only the Atec rows under the name "Scans". The report's table has
                        ' to use that name.
                        .SetDataBinding(getDataViewFiltered(items, "AteC"), "Scans")


                        ''kompletten Datenbestand übergeben
                        Dim export As LlExportTarget = LlExportTarget.Pdf
                        Dim oConfig As ExportConfiguration = New ExportConfiguration(export, filename, report)
                        oConfig.ShowResult = False
                        .AutoShowSelectFile = False
                        .AutoShowPrintOptions = False
                        .AutoDestination = LlPrintMode.MultipleJobs
                        .AutoBoxType = LlBoxType.None
                        ' Each report variable is a placeholder resolved in the "atec" section.
                        ' [counter] gives the value before the increment below.
                        .Variables.Add("Referenz", ReplaceVariable("[counter]", mainDt, Nothing, iniFile, section))
                        .Variables.Add("Versandadresse", ReplaceVariable("[versandadresse]", mainDt, Nothing, iniFile, section))
                        .Variables.Add("Kundennr", ReplaceVariable("[kdnr]", mainDt, Nothing, iniFile, section))
                        .Variables.Add("Anmeldung", ReplaceVariable("[anmeldename]", mainDt, Nothing, iniFile, section))
                        .Variables.Add("eMail", ReplaceVariable("[email]", mainDt, Nothing, iniFile, section))
                        .Variables.Add("Lizenz", ReplaceVariable("[licence]", mainDt, Nothing, iniFile, section))

                        ' With design=true the List & Label designer opens on the report instead
                        ' of exporting. The counter is still raised and the path is still
                        ' returned.
                        If INIRead(iniFile, section, "design", "false") = "true" Then 'zum Entwerfen Label in Grafikmodus starten (design = true) steht in der ini
                            .Design(LlProject.List, report)   'Designmodus
                        Else
                            .Export(oConfig)
                        End If

                        Dim counter As Double = (Val(INIRead(iniFile, section, "counter", "0")) + 1)
                        INIWrite(iniFile, section, "counter", counter)

                        ret = filename

                    End With
                End If
            Catch ex As ListLabelException
                errorLogger.Error(filename, ex)
                retMsg = "Fehler: " & ex.Message & " beim Schreiben der Datei " & filename & vbCrLf & vbCrLf
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Exports all items, unfiltered, as a PDF into the dta folder next to the reports folder, not
    ''' into temp. Its variables read the Schein, Atec and RB sections, so the history shows the
    ''' settings each stage used.
    ''' </summary>
    Private Function HistoriePDF(mainDt As Dictionary(Of String, String), items As DataTable, iniFile As String, ByRef retMsg As String) As String
        Dim ret As String
        Dim section As String = "historie"

        Dim directory As String = SystemDir & "\my documents\Device Communicator\dta\"
        Dim reportdir As String = SystemDir & "\my documents\Device Communicator\reports\"
        Dim filename As String = directory & INIRead(iniFile, section, "file", "historie") & ".pdf"
        Dim report As String = reportdir & INIRead(iniFile, section, "report", "report") & ".lst"

        PosCounter = 1   'Zähler für Positionen likstellen
        filename = ReplaceVariable(filename, mainDt, Nothing, iniFile, section)
        If INIRead(iniFile, section, "enabled", "true") = "true" Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "HistoriePDF")
            Try
                With LL
                    ' Without a filter, getDataViewFiltered copies every row.
                    .SetDataBinding(getDataViewFiltered(items), "Scans")

                    ''kompletten Datenbestand übergeben
                    Dim export As LlExportTarget = LlExportTarget.Pdf
                    Dim oConfig As ExportConfiguration = New ExportConfiguration(export, filename, report)
                    oConfig.ShowResult = False
                    .AutoShowSelectFile = False
                    .AutoShowPrintOptions = False
                    .AutoDestination = LlPrintMode.MultipleJobs
                    .AutoBoxType = LlBoxType.None
                    ' The same placeholder gives different values per section. For example, [kdnr]
                    ' is read once from "schein", once from "atec" and once from "ruckgaber".
                    .Variables.Add("Referenzzähler", ReplaceVariable("[counter]", mainDt, Nothing, iniFile, section))
                    .Variables.Add("Versandadresse Schein", ReplaceVariable("[versandadresse]", mainDt, Nothing, iniFile, "schein"))
                    .Variables.Add("Kundennr Schein", ReplaceVariable("[kdnr]", mainDt, Nothing, iniFile, "schein"))
                    .Variables.Add("Anmeldung Atec", ReplaceVariable("[anmeldename]", mainDt, Nothing, iniFile, "atec"))
                    .Variables.Add("Kundennr Atec", ReplaceVariable("[kdnr]", mainDt, Nothing, iniFile, "atec"))
                    .Variables.Add("Kundennr RB", ReplaceVariable("[kdnr]", mainDt, Nothing, iniFile, "ruckgaber"))
                    .Variables.Add("Name RB", ReplaceVariable("[name]", mainDt, Nothing, iniFile, "ruckgaber"))
                    .Variables.Add("eMail Atec", ReplaceVariable("[email]", mainDt, Nothing, iniFile, "Atec"))
                    .Variables.Add("Lizenz", ReplaceVariable("[licence]", mainDt, Nothing, iniFile, section))

                    If INIRead(iniFile, section, "design", "false") = "true" Then 'zum Entwerfen Label in Grafikmodus starten (design = true) steht in der ini
                        .Design(LlProject.List, report)   'Designmodus
                    Else
                        .Export(oConfig)
                    End If

                    Dim counter As Double = (Val(INIRead(iniFile, section, "counter", "0")) + 1)
                    INIWrite(iniFile, section, "counter", counter)

                    ret = filename

                End With
            Catch ex As ListLabelException
                errorLogger.Error(filename, ex)
                retMsg = "Fehler: " & ex.Message & " beim Schreiben der Datei " & filename & vbCrLf & vbCrLf
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Uploads one file using the server settings of the given section. Returns True when the
    ''' section is disabled or the file name is empty, and False only when the transfer setup or
    ''' send throws.
    ''' </summary>
    Private Function SendFtp(ByVal file As String, iniFile As String, section As String, ByRef retMsg As String) As Boolean
        Dim retVal As Boolean = True
        Dim value As String
        Dim oFtp As cDS_FTP.cDS_FTP

        If INIRead(iniFile, section, "enabled", "true") = "true" AndAlso file <> String.Empty Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "SendFtp")
            Try
                oFtp = New cDS_FTP.cDS_FTP
                ' Server, user and password may be stored as "crypt[...]". DeCryptValue returns
                ' plain values unchanged.
                oFtp.pServer = DeCryptValue(INIRead(iniFile, section, "server", ""))
                value = INIRead(iniFile, section, "port", "")
                ' The port is set only when one is configured. A value that is not a number makes
                ' CInt throw, which is reported as a transfer error.
                If Not String.IsNullOrEmpty(value) Then oFtp.pPort = CInt(value)
                oFtp.pSSL = INIRead(iniFile, section, "ssl", "") = "true"
                oFtp.pSFTP = INIRead(iniFile, section, "sftp", "") = "true"
                ' Active mode unless "passiv" is set to something other than "false". Binary
                ' transfer unless "ascii" is set to something other than "false".
                oFtp.pModusAktiv = INIRead(iniFile, section, "passiv", "false") = "false"
                oFtp.pBinaer = INIRead(iniFile, section, "ascii", "false") = "false"
                value = DeCryptValue(INIRead(iniFile, section, "user", ""))
                If Not String.IsNullOrEmpty(value) Then oFtp.pBenutzername = value
                value = DeCryptValue(INIRead(iniFile, section, "password", ""))
                If Not String.IsNullOrEmpty(value) Then oFtp.pPasswort = value
                oFtp.pZielPfad = INIRead(iniFile, section, "path", "")
                ' Ensures a trailing backslash, for example "out" becomes "out\".
                If Not oFtp.pZielPfad.EndsWith("\") Then oFtp.pZielPfad &= "\"
                oFtp.pProxy = IIf(INIRead(iniFile, section, "proxy", "") = "true", True, False)
                ' The local full path is split into folder and name, because the component takes
                ' them separately.
                oFtp.pPfad = System.IO.Path.GetDirectoryName(file)
                oFtp.pDateiname = System.IO.Path.GetFileName(file)
                oFtp.SendSync()
            Catch ex As Exception
                errorLogger.Error(oFtp.pServer, ex)
                retVal = False
                retMsg = "Fehler: " & ex.Message & " beim Übertragen an den FTP Server " & oFtp.pServer & vbCrLf & vbCrLf
            End Try
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Sends the given files as attachments to each address in the section's "to" list. file may be
    ''' a comma-separated list, and empty entries in it are skipped.
    ''' </summary>
    Private Function SendMail(ByVal file As String, iniFile As String, section As String, ByRef retMsg As String) As Boolean
        Dim Res As Boolean = True
        Dim oMail As velleRo.velleRo

        If INIRead(iniFile, section, "enabled", "true") = "true" AndAlso file <> String.Empty Then
            logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "SendMail")
            Try
                oMail = New velleRo.velleRo()
                oMail.pSmtp = MAILHOST
                oMail.pBenutzername = MAILUSER
                oMail.pPasswort = MAILPW

                oMail.pAbsender = INIRead(iniFile, section, "from", "devicecommunicator@company.example")
                oMail.pMailBetreff = INIRead(iniFile, section, "subject", "Webbestellung Device Communicator")
                oMail.pMailText = INIRead(iniFile, section, "body", "Webbestellung Device Communicator")
                oMail.pSSL = MAILSSL

                ' For "C:\t\RB.txt,C:\d\historie.pdf" the loop builds pPfad ",C:\t\,C:\d\" and
                ' pDateiname ",RB.txt,historie.pdf". After the leading comma is cut, the paths and
                ' names pair up by position.
                Dim filenames() As String = file.Split(",")
                For Each filename In filenames
                    If filename.Trim <> String.Empty Then
                        Dim path As String = System.IO.Path.GetDirectoryName(filename)
                        If Not path.EndsWith("\") Then path &= "\"

                        oMail.pPfad &= "," & path
                        oMail.pDateiname &= "," & System.IO.Path.GetFileName(filename)
                    End If
                Next
                oMail.pPfad = oMail.pPfad.Substring(1)  'erstes Komma weg
                oMail.pDateiname = oMail.pDateiname.Substring(1)

                ' One send per recipient with the same attachments. A failure stops the remaining
                ' addresses and returns False.
                Dim mails() As String = INIRead(iniFile, section, "to", "orders@supplier.example").Split(",")
                For Each mail As String In mails
                    oMail.pEmpfaenger = mail
                    oMail.sendEmailSync()
                Next

            Catch ex As Exception
                errorLogger.Error(file, ex)
                Res = False
                retMsg = "Fehler: " & ex.Message & " beim Mailversand der Datei " & file
            End Try
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Fills a template by repeatedly taking the first bracketed token, brackets included, and
    ''' resolving it by its prefix. Every occurrence is then replaced. Unresolved tokens are
    ''' deleted, so each pass removes one token and the loop ends when none is left.
    ''' </summary>
    Private Function ReplaceVariable(value As String, mainDt As Dictionary(Of String, String), line As DataRow, iniFile As String, section As String) As String
        Dim varName As String
        Dim replaceValue As String
        Dim retValue As String = value 'startwert

        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "ReplaceVariable")

        Do
            varName = get_WertAusString(retValue, "[", "]", True, "")
            If varName <> String.Empty Then
                ' [global.x] reads key x from the "global" section, whatever section the caller
                ' passed.
                If varName.StartsWith("[global.") Then   'global Variablen aus ini holen
                    replaceValue = INIRead(iniFile, "global", get_WertAusString(varName, "[global.", "]", False, ""), "")
                    replaceValue = getFormatted(get_WertAusString(varName, "[global.", "]", False, ""), replaceValue, iniFile, "global")
                    retValue = retValue.Replace(varName, replaceValue)
                End If
                If varName.StartsWith("[main.") Then   'global Variablen aus Main holen
                    ' [main.x] reads x from the main parameters. A name that is not present throws
                    ' KeyNotFoundException.
                    replaceValue = mainDt.Item(get_WertAusString(varName, "[main.", "]", False, ""))
                    replaceValue = getFormatted(get_WertAusString(varName, "[main.", "]", False, ""), replaceValue, iniFile, section)
                    retValue = retValue.Replace(varName, replaceValue)
                End If
                If varName.StartsWith("[items.") Then   'items Variablen aus DecRow holen
                    ' [items.x] reads column x of the current row. It works only when a row was
                    ' passed.
                    replaceValue = line(get_WertAusString(varName, "[items.", "]", False, ""))
                    replaceValue = getFormatted(get_WertAusString(varName, "[items.", "]", False, ""), replaceValue, iniFile, section)
                    retValue = retValue.Replace(varName, replaceValue)
                End If
                ' A bare [x] reads key x of the current section. A value that itself starts with
                ' "[" is resolved again, so templates can chain. [counter] gives "5" when the
                ' section has counter=5. [timestamp] gives an empty INI value, which getFormatted
                ' then replaces with the current time.
                If Not varName.Contains(".") Then   'direkt aufrufen
                    replaceValue = INIRead(iniFile, section, get_WertAusString(varName, "[", "]", False, ""), "")
                    If replaceValue.StartsWith("[") Then replaceValue = ReplaceVariable(replaceValue, mainDt, line, iniFile, section)
                    replaceValue = getFormatted(get_WertAusString(varName, "[", "]", False, ""), replaceValue, iniFile, section)
                    retValue = retValue.Replace(varName, replaceValue)
                End If
                ' Removes tokens no branch handled, such as [other.x], so the loop always
                ' advances.
                If retValue.Contains(varName) Then retValue = retValue.Replace(varName, String.Empty)   'wenn nicht ersetzt, dann löschen
            End If
        Loop Until varName = String.Empty

        Return retValue
    End Function

    ''' <summary>
    ''' Post-processes a resolved value by the bare variable name, so kommission or login from main,
    ''' items or the INI are all treated alike. Other names pass through unchanged.
    ''' </summary>
    Private Function getFormatted(varName As String, varValue As String, iniFile As String, section As String) As String
        Dim newValue As String = varValue
        Dim fName As String = varName

        Select Case varName
            Case "kommission"
                ' Passed to the library SubString with start 0, length 20 and a space as fill
                ' character.
                newValue = SubString(newValue, 0, 20, True, " "c)
            Case "login"
                newValue = SubString(newValue, 0, 20, True, " "c)
            Case "poscounter"
                ' The stored value is ignored. Because ReplaceVariable replaces every occurrence
                ' at once, one template gets one number. Three Schein rows with [poscounter] get
                ' 1, 2 and 3.
                newValue = PosCounter.ToString
                PosCounter += 1
            Case "unixtimestamp"
                newValue = format_LocalTimeToUnixTimeStamp(Now())
            Case "timestamp"
                ' Local time as day, month, year, underscore, then hour, minute, second.
                newValue = Format(Now, "ddMMyyyy_HHmmss")
        End Select

        Return newValue
    End Function

    ''' <summary>
    ''' Each item is a list of "name=value" fields separated by "|" or CRLF, for example
    ''' "Hersteller=Schein|Artikel=123". The first item defines the columns, so a later item with a
    ''' new name throws. Each field must contain "=". Text after a second "=" is dropped.
    ''' </summary>
    Private Function GetDataTable(items As List(Of String)) As DataTable
        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "GetDataTable")

        Dim Dt As DataTable = New DataTable("Scans")
        For Each line As String In items
            Dim newRow As DataRow = Dt.NewRow()
            ' CRLF is turned into "|", so both separators split fields the same way.
            line = line.Replace(vbCrLf, "|")
            Dim Fields() As String = line.Split("|")

            If Dt.Columns.Count = 0 Then
                For Each field In Fields
                    Dim parts() As String = field.Split("=")
                    Dt.Columns.Add(parts(0), GetType(String))
                Next
            End If

            For Each field In Fields
                Dim parts() As String = field.Split("=")
                If Dt.Columns.Count = 0 Then Dt.Columns.Add(parts(0), GetType(String))
                newRow(parts(0)) = parts(1)
            Next
            Dt.Rows.Add(newRow)
        Next
        Return Dt
    End Function

    ''' <summary>
    ''' Parses the same field format into a dictionary. A repeated name makes Dictionary.Add throw.
    ''' </summary>
    Private Function GetDataRow(line As String) As Dictionary(Of String, String)
        Dim Drow As New Dictionary(Of String, String)

        line = line.Replace(vbCrLf, "|")
        Dim Fields() As String = line.Split("|")
        For Each field In Fields
            Dim parts() As String = field.Split("=")
            Drow.Add(parts(0), parts(1))
        Next
        Return Drow
    End Function

    ''' <summary>
    ''' Returns a view over a copy of the table. Clone copies only the schema, and matching rows are
    ''' then imported, so the caller's table is left unchanged. An empty filter keeps all rows.
    ''' </summary>
    Private Function getDataViewFiltered(items As DataTable, Optional Filter As String = "") As DataView
        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "getDataViewFiltered")

        Dim filteredTable As DataTable
        filteredTable = items.Clone


        For Each line As DataRow In items.Rows
            If Filter = String.Empty Then
                filteredTable.ImportRow(line)
            Else
                If isValidManufactor(Filter, Nothing, line) Then filteredTable.ImportRow(line)
            End If
        Next

        getDataViewFiltered = filteredTable.DefaultView
    End Function

    ''' <summary>
    ''' With a row, checks that one row. With a table, checks whether any row matches. Both compare
    ''' the "Hersteller" column case-insensitively, and a table without that column throws.
    ''' </summary>
    Private Function isValidManufactor(manufactor As String, items As DataTable, row As DataRow) As Boolean
        Dim ret As Boolean
        If Not row Is Nothing AndAlso CStr(row("Hersteller")).ToLower.Equals(manufactor.ToLower) Then ret = True
        If Not items Is Nothing Then
            For Each itemRow In items.Rows
                If CStr(itemRow.Item("Hersteller")).ToLower.Equals(manufactor.ToLower) Then ret = True
            Next
        End If
        Return ret
    End Function


    ''' <summary>
    ''' Covers only the server, user and password of the five FTP sections. The mail sections have
    ''' no stored credentials.
    ''' </summary>
    Private Sub CryptValues(iniFile As String)
        logger.DebugFormat("{0}:{1}: {2}", Me.GetType(), MethodBase.GetCurrentMethod, "CryptValues")

        CryptValue(iniFile, "schein_ftp", "password")
        CryptValue(iniFile, "schein_ftp", "server")
        CryptValue(iniFile, "schein_ftp", "user")
        CryptValue(iniFile, "scheinCopy_ftp", "password")
        CryptValue(iniFile, "scheinCopy_ftp", "server")
        CryptValue(iniFile, "scheinCopy_ftp", "user")
        CryptValue(iniFile, "ruckgaberCopy_ftp", "password")
        CryptValue(iniFile, "ruckgaberCopy_ftp", "server")
        CryptValue(iniFile, "ruckgaberCopy_ftp", "user")
        CryptValue(iniFile, "atecCopy_ftp", "password")
        CryptValue(iniFile, "atecCopy_ftp", "server")
        CryptValue(iniFile, "atecCopy_ftp", "user")
        CryptValue(iniFile, "historieCopy_ftp", "password")
        CryptValue(iniFile, "historieCopy_ftp", "server")
        CryptValue(iniFile, "historieCopy_ftp", "user")

    End Sub

    ' A value written by CryptValue as "crypt[...]" has its inner text decrypted; any other value is used as read.
    Private Function DeCryptValue(value As String) As String
        If Not value.StartsWith("crypt[") Then Return value
        Return IWR_WIN.Allg.deCryptStringWith3Des(get_WertAusString(value, "crypt[", "]", False, ""), "IDC")
    End Function

    ''' <summary>
    ''' Values already in "crypt[...]" form are left alone, so repeated runs don't encrypt twice. A
    ''' missing key reads as empty and is also written back in encrypted form.
    ''' </summary>
    Private Sub CryptValue(iniFile As String, section As String, Param As String)
        Dim value As String = INIRead(iniFile, section, Param, "")
        If Not value.StartsWith("crypt[") Then
            ' The same key is passed to deCryptStringWith3Des in DeCryptValue. Changing it on one
            ' side only makes stored values unreadable.
            value = "crypt[" & IWR_WIN.Allg.cryptStringWith3Des(value, "IDC") & "]"
            INIWrite(iniFile, section, Param, value)
        End If
    End Sub

End Class
