' Collects error context into report text and mails it to a service address. ParseException builds
' two texts through getExceptionDetails: one under the current UI culture for display, and one
' under German for the developer mail. The report reads the shared parentAssembly, which
' getParentAssembly must set first, and uses getEnhancedStackTrace and getStringOfStackFrame for
' the frames. TakeScreenshot can write a PNG whose path sendServiceEmail later attaches, together
' with log files. The mail is sent asynchronously, and mailSendCompleted reports the outcome to
' the IDelegates object passed to the most recent sendServiceEmail call.
Imports System.Net.Mail
Imports System.Text
Imports System.Drawing.Imaging
Imports Logging

Public Class ErrorProcessor

    'Der Mailserver mit seinen Zugangsdaten (Schlüssel Mail* in ExceptionManager/generalSettings des .config, sonst die Werte hier). Es berechtigt zum Versand von Servicemails
    Const mailDefaultDomain As String = "service.example"
    ''' <summary>
    ''' These settings are read once per process. When the section is absent an empty collection
    ''' stands in, so every lookup below returns Nothing and falls back to its built-in value. A
    ''' present section is read key by key, so it may override only some values and leave the rest
    ''' at their fallbacks.
    ''' </summary>
    Private Shared ReadOnly mailSettings As Specialized.NameValueCollection = If(Configuration.ConfigurationManager.GetSection("ExceptionManager/generalSettings"), New Specialized.NameValueCollection)
    Private Shared ReadOnly mailServer As String = If(mailSettings("MailServer"), "smtp.1und1.de")
    ''' <summary>
    ''' CInt and CBool parse the configured text, so a value such as "abc" makes the shared
    ''' initialization of the class throw instead of falling back.
    ''' </summary>
    Private Shared ReadOnly mailPort As Integer = CInt(If(mailSettings("MailPort"), "25"))
    Private Shared ReadOnly mailSSLEnabled As Boolean = CBool(If(mailSettings("MailSSLEnabled"), "True"))
    ''' <summary>
    ''' SmtpClient.Timeout is given in milliseconds, so this allows 100 seconds for the server to
    ''' respond.
    ''' </summary>
    Const mailResponseTimeMax As Integer = 100000
    Private Shared ReadOnly mailUserName As String = If(mailSettings("MailUserName"), "mailer@service.example")
    Private Shared ReadOnly mailUserPassword As String = If(mailSettings("MailUserPassword"), "<SMTP_PASSWORD>")

    'Logging
    Private logmanager As IWRLogManager
    Private logger, errorLogger As ILogAbstract

    'Objektvariablen
    Private serviceEmailAdress, ignoreStackFrames, customerEmailAdress, screenshotPath, localizedExceptionText, developerExceptionText As String
    ''' <summary>
    ''' Set by sendServiceEmail and read by mailSendCompleted when the asynchronous send finishes.
    ''' </summary>
    Private delegates As IDelegates
    ''' <summary>
    ''' Created once and reused, so every SmtpClient gets the same handler instance.
    ''' </summary>
    Private delegateMethod As SendCompletedEventHandler

    'Parent(TM)-Assembly
    Private Shared parentAssembly As Reflection.Assembly

    'Getter
    Public ReadOnly Property LocalizedException As String
        Get
            Return localizedExceptionText
        End Get
    End Property

    ''' <summary>
    ''' Both texts stay Nothing until ParseException runs. This one is the German text, and it
    ''' becomes the mail body.
    ''' </summary>
    Public ReadOnly Property DeveloperException As String
        Get
            Return developerExceptionText
        End Get
    End Property


    'Constructor
    Public Sub New(serviceEmail As String, ignoreStackFrames As String, customerEmail As String)
        logmanager = IWRLogManager.getInstance()
        logger = logmanager.getLogger(Me.GetType)
        errorLogger = logmanager.getErrorLogger(Me.GetType)
        serviceEmailAdress = serviceEmail
        customerEmailAdress = customerEmail
        Me.ignoreStackFrames = ignoreStackFrames
        ' Cleared so that no screenshot is attached until TakeScreenshot succeeds.
        screenshotPath = Nothing
    End Sub

    ''' <summary>
    ''' Captures the primary screen into a PNG in the application directory. On success
    ''' screenshotPath points to the file; on failure it is reset to Nothing and the exception
    ''' propagates to the caller.
    ''' </summary>
    Public Sub TakeScreenshot()
        Try
            'Screenshot erzeugen
            Dim screen As Rectangle = Windows.Forms.Screen.PrimaryScreen.Bounds
            ' Right and Bottom give the pixel extent measured from the origin, which is where
            ' CopyFromScreen starts copying.
            Dim image As New Bitmap(screen.Right, screen.Bottom)
            Dim grafik As System.Drawing.Graphics = Graphics.FromImage(image)
            ' Copies the screen pixels unchanged into the bitmap.
            grafik.CopyFromScreen(0, 0, 0, 0, screen.Size)
            grafik.Dispose()

            'Screenshot speichern
            'Screenshot-Pfad = Arbeitsverzeichnis + Assemblyname + ".png"
            screenshotPath = AppDomain.CurrentDomain.BaseDirectory + AppDomain.CurrentDomain.FriendlyName + ".png"
            image.Save(screenshotPath, ImageFormat.Png)
        Catch ex As Exception
            ' Reset so that sendServiceEmail does not attach a missing or partly written file.
            screenshotPath = Nothing
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the assembly whose version and build date the report shows. GetEntryAssembly returns
    ''' Nothing in hosts without a managed entry assembly, and then the assembly that called this
    ''' method is used. Must run before ParseException for those report lines to hold values.
    ''' </summary>
    Public Shared Sub getParentAssembly()
        If Reflection.Assembly.GetEntryAssembly Is Nothing Then
            parentAssembly = Reflection.Assembly.GetCallingAssembly
        Else
            parentAssembly = Reflection.Assembly.GetEntryAssembly
        End If
    End Sub

    'checked, ob Exception-Details erzeugt werden müssen und erzeugt diese
    Public Sub ParseException(ByRef ex As Exception, Optional ByVal message As String = Nothing)
        'Exception-Details in der aktuellen Sprache
        localizedExceptionText = Me.getExceptionDetails(ex, message)

        ' Exception-Details auf Deutsch für Mail an Entwickler
        Dim first As Globalization.CultureInfo = My.Application.UICulture
        ' Resources are looked up under the UI culture, so switching it here makes the same
        ' builder produce German labels. The previous culture is restored by name right after,
        ' leaving the caller's UI language unchanged.
        My.Application.ChangeUICulture("de")
        developerExceptionText = Me.getExceptionDetails(ex, message)
        My.Application.ChangeUICulture(first.Name)
    End Sub

    ''' <summary>
    ''' Assembles the report as plain lines: customer and application data from IWRLogManager, the
    ''' optional message, local time, app domain, assembly version and build date, then the
    ''' exception details and filtered stack trace, plus one level of inner exception. Each risky
    ''' lookup sits in its own Try, so a failing piece is replaced by its exception message and the
    ''' report still completes.
    ''' </summary>
    Private Function getExceptionDetails(ByRef ex As Exception, Optional ByVal message As String = Nothing) As String
        Dim Builder As New Text.StringBuilder
        ' General information.
        With Builder
            .Append(My.Resources.ErrorDetails.CustomerInformation)
            .Append(Environment.NewLine)
            .Append(IWRLogManager.pKundenname)
            .Append(Environment.NewLine)
            .Append(IWRLogManager.pKundenort)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.RetailerName)
            .Append(": ")
            .Append(IWRLogManager.pHaendlername)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.License)
            .Append(": ")
            .Append(IWRLogManager.pLicense)
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationInformation)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationName)
            .Append(": ")
            .Append(IWRLogManager.pProgrammname)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationVersion)
            .Append(": ")
            .Append(IWRLogManager.pVersion)
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ExceptionInformation)
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            ' When message is Nothing only the blank lines follow, so the layout stays the same.
            If Not message Is Nothing Then
                .Append(My.Resources.ErrorDetails.ErrorMessage)
                .Append(": ")
                .Append(message)
            End If
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.SystemTime)
            .Append(": ")
            ' we can't call directly ToLocalTime because the system time culture could be different to the applog
            .Append(Date.Now.ToLongDateString & " " & Date.Now.ToLongTimeString)
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationDomain)
            .Append(": ")
            Try
                .Append(AppDomain.CurrentDomain.FriendlyName)
            Catch LogException As Exception
                .Append(LogException.Message)
            End Try
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationAssemblyVersion)
            .Append(": ")
            Try
                ' Throws a NullReferenceException when getParentAssembly has not run, and the
                ' catch then writes that exception's message instead of a version.
                .Append(parentAssembly.GetName.Version.ToString)
            Catch LogException As Exception
                .Append(LogException.Message)
            End Try
            .Append(Environment.NewLine)
            .Append(My.Resources.ErrorDetails.ApplicationAssemblyBuildDate)
            .Append(": ")
            Try
                .Append(getAssemblyBuildDate)
            Catch LogException As Exception
                .Append(LogException.Message)
            End Try
            .Append(Environment.NewLine)
            .Append(Environment.NewLine)
            ' Exception information.
            If Not ex Is Nothing Then
                .Append(My.Resources.ErrorDetails.ExceptionSource)
                .Append(": ")
                ' A failure while reading Source is dropped silently, which leaves that field
                ' empty.
                Try
                    .Append(ex.Source)
                Catch masked As Exception
                End Try
                .Append(Environment.NewLine)
                .Append(My.Resources.ErrorDetails.ExceptionType)
                .Append(": ")
                Try
                    .Append(ex.GetType.FullName)
                Catch LogException As Exception
                    .Append(LogException.Message)
                End Try
                .Append(Environment.NewLine)
                .Append(My.Resources.ErrorDetails.ExceptionMessage)
                .Append(": ")
                Try
                    .Append(ex.Message)
                Catch LogException As Exception
                    .Append(LogException.Message)
                End Try
                .Append(Environment.NewLine)
                .Append(My.Resources.ErrorDetails.ExceptionTargetSite)
                .Append(": ")
                Try
                    ' TargetSite is Nothing when no method is known, and the resulting exception
                    ' message then fills the field.
                    .Append(ex.TargetSite.Name)
                Catch LogException As Exception
                    .Append(LogException.Message)
                End Try
                .Append(Environment.NewLine)
                .Append(Environment.NewLine)
                Try
                    'add the enhanced stack trace
                    .Append(getEnhancedStackTrace(ex))
                Catch LogException As Exception
                    .Append(LogException.Message)
                End Try


                ' Only the first inner exception is reported; deeper InnerException chains are not
                ' followed.
                If Not ex.InnerException Is Nothing Then

                    .Append(Environment.NewLine)
                    .Append(Environment.NewLine)
                    .Append(My.Resources.ErrorDetails.ExceptionInnerException)
                    .Append(Environment.NewLine)
                    Dim innerEx As Exception = ex.InnerException
                    .Append(My.Resources.ErrorDetails.ExceptionSource)
                    .Append(": ")
                    Try
                        .Append(innerEx.Source)
                    Catch masked As Exception
                        'masked
                    End Try
                    .Append(Environment.NewLine)
                    .Append(My.Resources.ErrorDetails.ExceptionType)
                    .Append(": ")
                    Try
                        .Append(innerEx.GetType.FullName)
                    Catch LogException As Exception
                        .Append(LogException.Message)
                    End Try
                    .Append(Environment.NewLine)
                    .Append(My.Resources.ErrorDetails.ExceptionMessage)
                    .Append(": ")
                    Try
                        .Append(innerEx.Message)
                    Catch LogException As Exception
                        .Append(LogException.Message)
                    End Try
                    .Append(Environment.NewLine)
                    .Append(My.Resources.ErrorDetails.ExceptionTargetSite)
                    .Append(": ")
                    Try
                        .Append(innerEx.TargetSite.Name)
                    Catch LogException As Exception
                        .Append(LogException.Message)
                    End Try
                    .Append(Environment.NewLine)
                    .Append(Environment.NewLine)
                    Try
                        'add the enhanced stack trace
                        .Append(getEnhancedStackTrace(innerEx))
                    Catch LogException As Exception
                        .Append(LogException.Message)
                    End Try
                End If
            End If


        End With
        Return Builder.ToString()
    End Function

    ''' <summary>
    ''' Derives the build time from the version numbers: Build counts days from a fixed base date
    ''' and Revision counts two-second steps. For example, Build 1000 with Revision 3600 gives the
    ''' base plus 1000 days and 7200 seconds, which is two hours.
    ''' </summary>
    Private Function getAssemblyBuildDate() As DateTime
        Dim version As System.Version = parentAssembly.GetName.Version
        Dim buildDate As DateTime

        ' Because day and month are both 01, the literal converts to the same day whether the
        ' culture reads the day or the month first.
        buildDate = "01/01/2000"
        buildDate = buildDate.AddDays(version.Build)
        buildDate = buildDate.AddSeconds(version.Revision * 2)

        ' Dann kann die daylight saving time berücksichtigt werden.   
        If System.TimeZone.IsDaylightSavingTime(DateTime.Now, System.TimeZone.CurrentTimeZone.GetDaylightChanges(DateTime.Now.Year)) Then
            buildDate = buildDate.AddHours(1)
        End If

        ' If the build date is incorrect due to a backward time zone adjustement or something comparable, 
        ' then replace the result by the last write time of the file.
        If (buildDate > System.DateTime.Now) Or (version.Build < 730) Or (version.Revision = 0) Then
            Try
                buildDate = System.IO.File.GetLastWriteTime(parentAssembly.Location)
            Catch ex As Exception
                buildDate = DateTime.MaxValue
            End Try
        End If
        Return buildDate
    End Function

    Private Function getStringOfStackFrame(sf As System.Diagnostics.StackFrame) As String
        Dim builder As New Text.StringBuilder
        Dim method As Reflection.MemberInfo = sf.GetMethod()
        Dim params As Reflection.ParameterInfo() = sf.GetMethod().GetParameters()
        Dim param As Reflection.ParameterInfo
        Dim paramcount As Integer
        With builder
            'Namespace (Class) . Method
            .Append("   ")
            ' If DeclaringType is Nothing the resulting exception ends this frame's text, and the
            ' Try around getEnhancedStackTrace in getExceptionDetails catches it.
            .Append(method.DeclaringType.Namespace)
            .Append(".")
            .Append(method.DeclaringType.Name)
            .Append(".")
            .Append(method.Name)
            'parameter
            .Append("(")
            paramcount = 0
            For Each param In params
                paramcount += 1
                'if not first, then add seperator
                If paramcount > 1 Then
                    .Append(", ")
                End If
                'add name
                .Append(param.Name)
                .Append(" As ")
                'add type
                .Append(param.ParameterType.Name)
            Next
            .Append(")")
            .Append(Environment.NewLine)
            .Append("       ")

            ' Without symbol information no file name is available, so the line shows the assembly
            ' file name and the native offset after the N marker; an offset of 123 prints as
            ' 00123.
            If sf.GetFileName() Is Nothing OrElse sf.GetFileName.Length = 0 Then
                .Append(System.IO.Path.GetFileName(parentAssembly.CodeBase))
                .Append(": N ")
                .Append(String.Format("{0:#00000}", sf.GetNativeOffset()))
            Else
                .Append(System.IO.Path.GetFileName(sf.GetFileName()))
                .Append(": line ")
                .Append(String.Format("{0:#0000}", sf.GetFileLineNumber()))
                .Append(", col ")
                .Append(String.Format("{0:#00}", sf.GetFileColumnNumber()))
                ' GetILOffset returns -1 when the offset is unknown, and then the IL part is left
                ' out.
                If sf.GetILOffset() <> -1 Then
                    .Append(", IL ")
                    .Append(String.Format("{0:#0000}", sf.GetILOffset()))
                End If
            End If

            .Append(Environment.NewLine)
        End With
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Walks the frames stored in the exception, not the current call stack. The True argument asks
    ''' for file, line and column data where symbols exist.
    ''' </summary>
    Private Function getEnhancedStackTrace(ByVal objException As Exception) As String
        Dim objStackTrace As New StackTrace(objException, True)
        Dim intFrame As Integer
        Dim builder As New Text.StringBuilder
        builder.Append(Environment.NewLine)
        builder.Append("----")
        builder.Append(My.Resources.ErrorDetails.StackTrace)
        builder.Append("----")
        builder.Append(Environment.NewLine)
        For intFrame = 0 To objStackTrace.FrameCount - 1
            Dim objStackFrame As StackFrame = objStackTrace.GetFrame(intFrame)
            Dim method As Reflection.MemberInfo = objStackFrame.GetMethod()
            'ignore some Methods if neccesary
            If Me.ignoreStackFrames = "" OrElse method.DeclaringType.FullName.IndexOf(Me.ignoreStackFrames) <= -1 Then
                builder.Append(getStringOfStackFrame(objStackFrame))
            End If
        Next
        builder.Append(Environment.NewLine)
        Return builder.ToString
    End Function

    'Teilt dem delegate Object mit, ob die Servicemail erfolgreich oder erfolglos versand wurde
    Public Sub sendServiceEmail(sendScreenshot As Boolean, sendDefaultLogfile As Boolean, sendErrorLogfile As Boolean, ByRef delegates As IDelegates)

        'Variablen
        Dim mail As New System.Net.Mail.MailMessage(New System.Net.Mail.MailAddress(Me.customerEmailAdress), New System.Net.Mail.MailAddress(Me.serviceEmailAdress))

        '-----------------------------------------------------------------------
        'Die Mail erzeugen
        '-----------------------------------------------------------------------
        'Encoding: Defaultwert festlegen
        mail.BodyEncoding = System.Text.Encoding.Default

        ' Betreff und Priorität festlegen
        mail.Subject = IWRLogManager.pKundenname & " meldet Exception in " & IWRLogManager.pProgrammname
        ' The sender is the customer address and the recipient is the service address. A Nothing
        ' or invalid address makes the MailAddress constructor throw to the caller, outside the
        ' Try below. The body is the German text from ParseException, so that must run first, or
        ' the body holds only a line break.
        mail.Priority = MailPriority.High
        ' Kein HTML
        mail.IsBodyHtml = False
        ' TextBody
        mail.Body = Me.developerExceptionText & Environment.NewLine

        'Evt. Screenshot und Logdateien als Attachment
        'Screenshot
        If sendScreenshot AndAlso Me.screenshotPath IsNot Nothing Then
            ' The screenshot is attached only if TakeScreenshot succeeded since construction. The
            ' file is opened here and released in mailSendCompleted.
            Dim screenshot As System.Net.Mail.Attachment
            screenshot = New System.Net.Mail.Attachment(Me.screenshotPath)
            mail.Attachments.Add(screenshot)
        End If

        'Default-Logdatei
        Dim logpath As String
        If sendDefaultLogfile Then
            ' An empty path from the log manager means there is no file to send. A path to a
            ' missing file makes the Attachment constructor throw to the caller.
            logpath = logmanager.getDefaultLogPath("")
            If logpath <> "" Then
                Dim logfile As Attachment
                logfile = New System.Net.Mail.Attachment(logpath)
                mail.Attachments.Add(logfile)
            End If
        End If

        ' Error-Logdatei
        If sendErrorLogfile Then
            logpath = logmanager.getErrorLogPath("")
            If logpath <> "" Then
                Dim logfile As Attachment
                logfile = New System.Net.Mail.Attachment(logpath)
                mail.Attachments.Add(logfile)
            End If
        End If

        '-----------------------------------------------------------------------
        'Die Mail senden
        '-----------------------------------------------------------------------

        'SmtpClient erzeugen
        Dim SmtpMail As New System.Net.Mail.SmtpClient

        ' Die ServiceMail-Account-Daten setzen
        SmtpMail.Host = mailServer
        Dim smtpcredential As New System.Net.NetworkCredential(mailUserName, mailUserPassword)
        SmtpMail.Credentials = smtpcredential

        ' Den Port, den SSL-Status und den Timeout setzen
        SmtpMail.Port = mailPort
        SmtpMail.EnableSsl = mailSSLEnabled
        SmtpMail.Timeout = mailResponseTimeMax

        ' Bim Senden kann es zu Fehlern kommen, die mit einer Exception zur Anwendung zurückgemeldet werden.
        Try
            ' Stored before sending so that mailSendCompleted can report to this receiver.
            Me.delegates = delegates

            If delegateMethod Is Nothing Then
                delegateMethod = New SendCompletedEventHandler(AddressOf Me.mailSendCompleted)
            End If

            ' A new SmtpClient is created on each call, so the handler is attached exactly once to
            ' each client.
            AddHandler SmtpMail.SendCompleted, delegateMethod
            ' The message itself travels as user state so that mailSendCompleted can dispose its
            ' attachments. The method returns before delivery finishes.
            SmtpMail.SendAsync(mail, mail)


        Catch ex As Exception
            ' Only errors thrown while starting the send land here; delivery errors arrive later
            ' through e.Error.
            delegates.mailFailure(ex.Message)
            Return
        End Try


    End Sub


    ''' <summary>
    ''' Runs when the asynchronous send ends. It disposes the attachments first and then reports
    ''' either the error message or success to the stored receiver.
    ''' </summary>
    Private Sub mailSendCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Closes the attached files, so the log files can be written again (Mono's MailMessage.Dispose leaves them open).
        CType(e.UserState, MailMessage).Attachments.Dispose()
        If e.Error IsNot Nothing Then
            Me.delegates.mailFailure(e.Error.Message)
        Else
            Me.delegates.mailSend()
        End If
    End Sub

End Class
