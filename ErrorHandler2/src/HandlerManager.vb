' Builds the exception managers from configuration on first use. init reads three config sections
' and creates a single ErrorProcessor from the general settings. It hands that same instance to
' both the unhandled and the handled manager, so they share the parsed texts and the screenshot
' path. The shared getters call init lazily, and because init assigns both managers, whichever
' getter runs first sets up both.
Imports System.Configuration
Public Class HandlerManager

    ' Defaultwerte für die Einstellungen, diese sollten allerdings NIE benutzt werden müssen,
    ' sondern nur zur Fehlerrettung dienen. Die richtigen Werte werden aus dem .config entnommen.
    ' Generell:
    Private Const gen_customerMail As String = "service@service.example"
    Private Const gen_serviceMail As String = "service@service.example"
    Private Const gen_ignoreStackFrames As String = ""
    ' Speziell für unhandled errors:
    Private Const uh_showDialog As Boolean = True
    Private Const uh_sendScreenshot As Boolean = True
    Private Const uh_takeScreenShot As Boolean = True
    Private Const uh_sendDefaultLogFile As Boolean = True
    Private Const uh_sendErrorLogFile As Boolean = True
    Private Const uh_ignoreDebugErrors As Boolean = True
    Private Const uh_killAppOnException As Boolean = True
    ' Speziell für handled errors:
    Private Const h_showDialog As Boolean = True
    Private Const h_sendScreenshot As Boolean = False
    Private Const h_takeScreenShot As Boolean = False
    Private Const h_sendDefaultLogFile As Boolean = False
    Private Const h_sendErrorLogFile As Boolean = True
    Private Const h_killAppOnException As Boolean = False

    ''' <summary>
    ''' Both are filled together by init and stay Nothing until it runs.
    ''' </summary>
    Private Shared handled As HandledExceptionManager
    Private Shared unhandled As UnhandledExceptionManager

    Public Sub New()
    End Sub

    Public Shared Function getHandledExceptionManager() As HandledExceptionManager
        ' The first call from either getter initializes both managers; later calls return the
        ' stored instances.
        If handled Is Nothing Then init()
        Return handled
    End Function

    Public Shared Function getUnhandledExceptionManager() As UnhandledExceptionManager
        If unhandled Is Nothing Then init()
        Return unhandled
    End Function

    Private Shared Sub init()
        ' Zunächst werden die Einstellungen aus dem .config, bzw Web.config abgerufen:
        Dim genSection As Specialized.NameValueCollection = ConfigurationManager.GetSection("ExceptionManager/generalSettings")
        Dim unhandledSection As Specialized.NameValueCollection = ConfigurationManager.GetSection("ExceptionManager/unhandledExManager")
        Dim handledSection As Specialized.NameValueCollection = ConfigurationManager.GetSection("ExceptionManager/handledExManager")

        Dim errProcessor As ErrorProcessor

        ' 0. Generelle Einstellungen:
        If genSection Is Nothing Then
            ' A missing general section uses all the defaults, while a present one is read key by
            ' key. Absent keys arrive as Nothing. ErrorProcessor treats a Nothing ignore filter as
            ' empty, but a Nothing address fails when the mail is built.
            errProcessor = New ErrorProcessor(gen_serviceMail, gen_ignoreStackFrames, gen_customerMail)
        Else
            errProcessor = New ErrorProcessor(genSection.Item("ServiceEmailAdress"), genSection.Item("StacktraceIgnoreFrames"), genSection.Item("CustomerEmailAdress"))
        End If

        ' 1. Einstellungen für unhandled errors:
        If unhandledSection Is Nothing Then
            ' Values come either all from the defaults or all from the section. A present section
            ' with a missing key does not fall back to the constant.
            unhandled = New UnhandledExceptionManager(uh_showDialog, uh_takeScreenShot, uh_sendDefaultLogFile, uh_sendErrorLogFile, uh_sendScreenshot, uh_ignoreDebugErrors, uh_killAppOnException, errProcessor)
        Else
            ' Each item is a string that is converted to Boolean implicitly, so text such as True
            ' or False is expected in the config.
            unhandled = New UnhandledExceptionManager(unhandledSection.Item("showDialog"),
                                                      unhandledSection.Item("takeScreenshot"),
                                                      unhandledSection.Item("sendDefaultLogfile"),
                                                      unhandledSection.Item("sendErrorLogfile"),
                                                      unhandledSection.Item("sendScreenshot"),
                                                      unhandledSection.Item("ignoreDebugErrors"),
                                                      unhandledSection.Item("killAppOnException"),
                                                      errProcessor)
        End If

        ' 2. Einstellungen für handled errors:
        If handledSection Is Nothing Then
            ' By default, handled errors take no screenshot and attach only the error log, unlike
            ' the unhandled defaults.
            handled = New HandledExceptionManager(h_showDialog, h_takeScreenShot, h_sendDefaultLogFile, h_sendErrorLogFile, h_sendScreenshot, h_killAppOnException, errProcessor)
        Else
            ' Same conversion as above; the handled manager takes no ignoreDebugErrors setting.
            handled = New HandledExceptionManager(handledSection.Item("showDialog"),
                                                  handledSection.Item("takeScreenshot"),
                                                  handledSection.Item("sendDefaultLogfile"),
                                                  handledSection.Item("sendErrorLogfile"),
                                                  handledSection.Item("sendScreenshot"),
                                                  handledSection.Item("killAppOnException"),
                                                  errProcessor)
        End If

    End Sub

End Class
