Imports System.Windows.Forms
Imports ErrorHandler2
Imports Xunit

Namespace ErrorHandler2

    ''' <summary>Jobs of ErrorHandler2 under Xvfb; a timer clicks through the dialogs as a user would.</summary>
    Public Class ErrorHandlerTests

        Private Shared Function TopForm() As Form
            ' Returns the last visible open form, which is treated as the dialog on top. Returns
            ' Nothing when no form is visible.
            Return Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        End Function

        ' Clicks after the timer tick has returned: Mono fires no tick while one runs, so a dialog opened by the click would stay.
        Private Shared Sub Click(f As Form, name As String)
            ' Controls are looked up by name, so renaming a button or field in a dialog breaks
            ' these tests.
            f.BeginInvoke(New MethodInvoker(AddressOf CType(f.Controls(name), Button).PerformClick))
        End Sub

        <Fact>
        Public Sub HandleException_ShowsDialogAndMailsReportWithAttachments()
            ' Set before the first logger is used, so the log files get the names that are later
            ' expected as mail attachments.
            Logging.IWRLogManager.pProgrammname = "EH2Test"
            Logging.IWRLogManager.getInstance().getLogger(Me.GetType).DebugFormat("earlier step")
            Logging.IWRLogManager.getInstance().getErrorLogger(Me.GetType).ErrorFormat("earlier error")
            Using sink As New TestSupport.SmtpSink(25026) ' netDumbster 3.1.1 drops the session after DATA under Mono
                ' seen captures the first dialog's text. resultShown records that the send-result
                ' box has been closed. The deadline bounds the whole run.
                Dim seen As String = Nothing, resultShown As Boolean, deadline = Now.AddSeconds(30)
                ' A Windows Forms timer ticks on the UI thread, so it keeps firing while
                ' handleException's modal dialogs run their message loop.
                Dim t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       Dim f = TopForm()
                                       ' The sequence is: error dialog, then Send, then the mail
                                       ' dialog with a screenshot and OK, then the result box,
                                       ' then OK on the error dialog. Each tick advances one step
                                       ' based on the form on top.
                                       If Now > deadline Then
                                           f?.Close() ' never hang the run
                                       ElseIf TypeOf f Is SendMailDialog Then
                                           CType(f.Controls("CheckBoxScreenshot"), CheckBox).Checked = True
                                           Click(f, "ButtonOK")
                                       ElseIf TypeOf f Is ErrorMessageDialog Then
                                           If seen Is Nothing Then
                                               seen = f.Controls("LabelMessage").Text & f.Controls("TextBoxDetails").Text
                                               Click(f, "ButtonSend")
                                           ElseIf resultShown Then
                                               Click(f, "ButtonOK")
                                           End If
                                       ElseIf f IsNot Nothing Then
                                           resultShown = True ' the message box telling the send result
                                           f.Close()
                                       End If
                                   End Sub
                t.Start()
                ' Blocks until the error dialog closes and returns its DialogResult.
                Dim r = HandlerManager.getHandledExceptionManager().handleException("Msg X", "Meaning Y", "Action Z", New InvalidOperationException("boom 42"), ErrorMessageDialog.ErrorButtons.OK)
                ' The timer is disposed before asserting, so it cannot click anything left open.
                t.Dispose()
                Assert.Equal(DialogResult.OK, r)
                Assert.Contains("Msg X", seen)
                Assert.Contains("boom 42", seen)
                Dim mail = sink.Messages.Single()
                Assert.Contains("EH2Test", mail)
                ' ".png" comes from the screenshot checkbox ticked in the mail dialog.
                Assert.Contains(".png", mail)
                Assert.Contains("EH2Test.log", mail)
                Assert.Contains("EH2Test_Error.log", mail)
            End Using
        End Sub

        <Fact>
        Public Sub UnhandledHook_CatchesThrownException()
            Dim manager = HandlerManager.getUnhandledExceptionManager()
            ' Hooks the manager's handler to Application.ThreadException. It is unhooked at the
            ' end so later tests are not routed through it.
            manager.AddHandler()
            Dim seen As String = Nothing, deadline = Now.AddSeconds(30)
            Using host As New Form, t As New Timer With {.Interval = 300}
                ' The exception is thrown inside the modal loop of ShowDialog, so it reaches the
                ' thread exception handler, which shows ErrorMessageDialog.
                AddHandler host.Load, Sub() Throw New ApplicationException("unhandled 7")
                AddHandler t.Tick, Sub()
                                       Dim f = TopForm()
                                       If TypeOf f Is ErrorMessageDialog Then
                                           seen = f.Controls("TextBoxDetails").Text
                                           Click(f, "ButtonOK")
                                       ElseIf seen IsNot Nothing OrElse Now > deadline Then
                                           f?.Close()
                                       End If
                                   End Sub
                t.Start()
                host.ShowDialog()
            End Using
            RemoveHandler Application.ThreadException, AddressOf manager.ThreadExceptionHandler
            Assert.Contains("unhandled 7", seen)
        End Sub

    End Class

End Namespace
