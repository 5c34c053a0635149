' Handles caught exceptions. handleException has the shared ErrorProcessor parse the exception,
' optionally takes a screenshot and shows ErrorMessageDialog with the localized report. As
' IDelegates it receives sendEmail requests and forwards them to ErrorProcessor with itself as the
' receiver. The send outcome comes back through mailFailure or mailSend, and each shows a message
' box.
Imports System.Net.Mail

Public Class HandledExceptionManager
    Implements IDelegates

    Private logmanager As Logging.IWRLogManager
    Private logger, errorLogger As Logging.ILogAbstract


    Private showDialog, takeScreenshot, sendDefaultLogfile, sendErrorLogfile, sendScreenshot, killAppOnException As Boolean
    Private errProcessor As ErrorProcessor

    'Konstruktoren
    Public Sub New(showDialog As Boolean, takeScreenshot As Boolean, sendDefaultLogfile As Boolean, sendErrorLogfile As Boolean, sendScreenshot As Boolean, killAppOnException As Boolean, ByRef errProcessor As ErrorProcessor)
        logmanager = Logging.IWRLogManager.getInstance()
        logger = logmanager.getLogger(Me.GetType)
        errorLogger = logmanager.getErrorLogger(Me.GetType)

        Me.showDialog = showDialog
        Me.takeScreenshot = takeScreenshot
        Me.sendScreenshot = sendScreenshot
        Me.sendDefaultLogfile = sendDefaultLogfile
        Me.sendErrorLogfile = sendErrorLogfile
        Me.errProcessor = errProcessor
        Me.killAppOnException = killAppOnException
    End Sub


    Public Function handleException(message As String, meaning As String, action As String, ByRef exceptionObject As Exception, buttons As ErrorMessageDialog.ErrorButtons) As DialogResult
        ' Parsing first makes LocalizedException ready for the dialog and the developer text ready
        ' for a later mail.
        errProcessor.ParseException(exceptionObject, message)
        Dim result As DialogResult

        'wenn Dialog angezeigt werden soll
        If showDialog Then
            'wenn der Screenshot des Absturzes mit übertragen werden soll, dann wird auch einer erzeugt
            If takeScreenshot Then
                ' Taken before the dialog opens, so the capture shows the application and not the
                ' dialog.
                errProcessor.TakeScreenshot()
            End If
            Using errmsgDlg As New ErrorMessageDialog(Me, ErrorMessageDialog.ErrorImage.Exclamation, buttons, message, meaning, action, errProcessor.LocalizedException, Logging.IWRLogManager.pProgrammname)
                result = errmsgDlg.ShowDialog
            End Using
        End If


        ' When no dialog is shown, result keeps its default, DialogResult.None.
        Return result
    End Function

    Public Sub handleException(message As Object, meaning As Object, action As Object)
        ' Passes Nothing as the exception, so the report has no exception section, and uses an OK
        ' button. The returned result is discarded.
        handleException(message, meaning, action, Nothing, ErrorMessageDialog.ErrorButtons.OK)
    End Sub

    Public Sub handleException(message As Object, meaning As Object, action As Object, ByRef exceptionObject As Object)
        handleException(message, meaning, action, exceptionObject, ErrorMessageDialog.ErrorButtons.OK)
    End Sub


    Public Sub mailFailure(message As String) Implements IDelegates.mailFailure
        ' Logged with the class and method name, then shown to the user together with the failure
        ' text.
        logger.ErrorFormat("{0}:{1}: {2}", Me.GetType, System.Reflection.MethodInfo.GetCurrentMethod, "Fehler beim Senden der ServiceMail: " & message)
        MsgBox(My.Resources.ErrorDetails.ErrorMailFailure & Environment.NewLine & message)
    End Sub

    Public Sub mailSend() Implements IDelegates.mailSend
        MsgBox(My.Resources.ErrorDetails.ErrorMailSuccessful)
    End Sub

    ' Teilt dem errProcessor-Object mit, ob Mail, Screenshot und Logdateien mit-versandt werden sollen
    Public Sub sendEmail(sendScreenshot As Boolean, sendDefaultLogfile As Boolean, sendErrorLogfile As Boolean) Implements IDelegates.sendEmail
        ' Passing Me makes this object the receiver of the asynchronous outcome.
        Me.errProcessor.sendServiceEmail(sendScreenshot, sendDefaultLogfile, sendErrorLogfile, Me)
    End Sub

End Class
