' Catches unhandled exceptions raised on the Windows Forms UI thread, then logs them, optionally
' takes a screenshot, hands them to an ErrorProcessor, optionally shows an error dialog and
' optionally kills the process. The options are fixed by the constructor, and nothing is caught
' until AddHandler is called. The class also serves as the IDelegates callback target: sendEmail
' forwards to the processor with itself as argument, while mailSend and mailFailure report the
' outcome in message boxes.
Imports Logging
Imports System.Threading

Public Class UnhandledExceptionManager
    Implements IDelegates

    Dim logmanager As WELNOLINLogManager = WELNOLINLogManager.getInstance()
    Dim logger As ILogAbstract = logmanager.getLogger(Me.GetType)
    Dim errorLogger As ILogAbstract = logmanager.getErrorLogger(Me.GetType)
    Dim showDialog As Boolean
    Dim takeScreenshot As Boolean
    Dim sendDefaultLogfile As Boolean
    Dim sendErrorLogfile As Boolean
    Dim sendScreenshot As Boolean
    Dim ignoreDebugErrors As Boolean
    Dim killAppOnException As Boolean
    Dim errProcessor As ErrorProcessor

    ''' <summary>
    ''' Only the current processor reference is copied into the field, so later reassignment of the
    ''' caller's ByRef variable does not affect this instance.
    ''' </summary>
    Public Sub New(ByVal showDialog As Boolean, ByVal takeScreenshot As Boolean, sendDefaultLogfile As Boolean, ByVal sendErrorLogfile As Boolean, ByVal sendScreenshot As Boolean, ByVal ignoreDebugErrors As Boolean, ByVal killAppOnException As Boolean, ByRef errProcessor As ErrorProcessor)
        Me.showDialog = showDialog
        Me.takeScreenshot = takeScreenshot
        Me.sendScreenshot = sendScreenshot
        Me.sendDefaultLogfile = sendDefaultLogfile
        Me.sendErrorLogfile = sendErrorLogfile
        Me.errProcessor = errProcessor
        Me.ignoreDebugErrors = ignoreDebugErrors
        Me.killAppOnException = killAppOnException
    End Sub

    Public Sub [AddHandler]()

        'Add global threading exception handler
        ErrorProcessor.getParentAssembly()

        ' With ignoreDebugErrors set and a debugger attached, no handler is registered, so
        ' exceptions reach the debugger instead.
        If ignoreDebugErrors Then
            If Not System.Diagnostics.Debugger.IsAttached Then
                ' Removing first keeps repeated AddHandler calls from subscribing the handler
                ' twice; removing an unsubscribed handler has no effect.
                RemoveHandler Application.ThreadException, AddressOf ThreadExceptionHandler
                AddHandler Application.ThreadException, AddressOf ThreadExceptionHandler
            End If
        Else
            RemoveHandler Application.ThreadException, AddressOf ThreadExceptionHandler
            AddHandler Application.ThreadException, AddressOf ThreadExceptionHandler
        End If

    End Sub

    Public Sub ThreadExceptionHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        'Exceptions in UI-Neben-Threads
        Try
            ' Logging, screenshot and parsing share one Try, so any failure here is logged and the
            ' dialog and kill steps still run.
            errorLogger.Error("Ein Unbehandelter Fehler ist aufgetreten:", e.Exception)

            If takeScreenshot Then
                ' A screenshot failure is logged on its own and does not skip ParseException.
                Try
                    errProcessor.TakeScreenshot()
                Catch ex As Exception
                    errorLogger.Error("ExceptionHandling: beim Erstellen des Screenshots ist ein Fehler aufgetreten", ex)
                End Try
            End If

            errProcessor.ParseException(e.Exception, Nothing)
        Catch ex As Exception
            errorLogger.Error("ExceptionHandling: beim Loggen der Exception ist ein Fehler aufgetreten", ex)
        End Try

        If showDialog Then
            ' LocalizedException is read after ParseException has run on this exception.
            Using errordialog As ErrorMessageDialog = New ErrorMessageDialog(Me, ErrorMessageDialog.ErrorImage.StopSign, ErrorMessageDialog.ErrorButtons.OK, My.Resources.ErrorDetails.UnhandledExceptionMessage, My.Resources.ErrorDetails.UnhandledExceptionMeaning, My.Resources.ErrorDetails.UnhandledExceptionAction, errProcessor.LocalizedException, WELNOLINLogManager.pProgrammname)
                errordialog.ShowDialog()
            End Using
        End If

        ' The dialog is modal, so the process is killed only after the user closes it.
        If killAppOnException Then
            System.Diagnostics.Process.GetCurrentProcess().Kill()
            System.Windows.Forms.Application.Exit()
        End If
    End Sub

    Public Sub mailFailure(ByVal message As String) Implements IDelegates.mailFailure
        ' Logs type, method and message, then shows the localized failure text followed by the
        ' message.
        logger.ErrorFormat("{0}:{1}: {2}", Me.GetType(), Reflection.MethodBase.GetCurrentMethod(), "Fehler beim Senden der ServiceMail: " & message)
        MsgBox(My.Resources.ErrorDetails.ErrorMailFailure & Environment.NewLine & message)
    End Sub

    Public Sub mailSend() Implements IDelegates.mailSend
        MsgBox(My.Resources.ErrorDetails.ErrorMailSuccessful)
    End Sub

    ''' <summary>
    ''' These parameters shadow the same-named fields, so the caller's choices are forwarded rather
    ''' than the constructor's.
    ''' </summary>
    Public Sub sendEmail(sendScreenshot As Boolean, sendDefaultLogfile As Boolean, sendErrorLogfile As Boolean) Implements IDelegates.sendEmail

        errProcessor.sendServiceEmail(sendScreenshot, sendDefaultLogfile, sendErrorLogfile, Me)

    End Sub
End Class
