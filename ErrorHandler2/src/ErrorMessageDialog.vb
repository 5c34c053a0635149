''' <summary>
''' Modal error dialog: an image, the message with its meaning and the action to take, the report
''' details, OK, and a button that lets the user pick the attachments in SendMailDialog and sends
''' the report through IDelegates.sendEmail.
''' </summary>
Public Class ErrorMessageDialog
    Inherits Form

    Public Enum ErrorImage
        StopSign
        Exclamation
    End Enum

    Public Enum ErrorButtons
        OK
    End Enum

    ''' <summary>
    ''' The callbacks are kept for ButtonSend_Click, which calls sendEmail on them.
    ''' </summary>
    Private delegates As IDelegates
    ''' <summary>
    ''' WithEvents lets the Handles clause bind ButtonSend_Click. The bottom-left anchor keeps the
    ''' button at the lower edge when the form is resized.
    ''' </summary>
    Private WithEvents ButtonSend As New Button With {.Name = "ButtonSend", .Text = "Send report...", .AutoSize = True, .Location = New Point(12, 365), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
    ''' <summary>
    ''' A DialogResult of OK closes the modal dialog with that result on click, without a handler.
    ''' </summary>
    Private ButtonOK As New Button With {.Name = "ButtonOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(433, 365), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New(delegates As IDelegates, image As ErrorImage, buttons As ErrorButtons, message As String, meaning As String, action As String, details As String, programName As String)
        Me.delegates = delegates
        Text = programName
        ClientSize = New Size(520, 400)
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        ' Any image value other than StopSign shows the exclamation icon.
        Dim icon As Icon = If(image = ErrorImage.StopSign, SystemIcons.Error, SystemIcons.Exclamation)
        Controls.Add(New PictureBox With {.Image = icon.ToBitmap, .Location = New Point(12, 12), .Size = New Size(32, 32)})
        ' Message, meaning and action are separated by a blank line each, in one label of fixed
        ' size that stretches only in width.
        Controls.Add(New Label With {.Name = "LabelMessage", .Text = message & Environment.NewLine & Environment.NewLine & meaning & Environment.NewLine & Environment.NewLine & action,
                                     .Location = New Point(56, 12), .Size = New Size(452, 110), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right})
        ' The details box is read-only, has no word wrap and shows both scroll bars, so long lines
        ' keep their layout and scroll sideways. Anchored on all four sides, it takes up any
        ' resize of the form.
        Controls.Add(New TextBox With {.Name = "TextBoxDetails", .Text = details, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                       .Location = New Point(12, 130), .Size = New Size(496, 225), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right})
        Controls.Add(ButtonSend)
        Controls.Add(ButtonOK)
        ' Enter presses OK.
        AcceptButton = ButtonOK
    End Sub

    Private Sub ButtonSend_Click(sender As Object, e As EventArgs) Handles ButtonSend.Click
        Using dlg As New SendMailDialog
            ' sendEmail runs only when SendMailDialog returns OK. The three check states are
            ' passed in the order screenshot, default log, error log, and Using disposes the
            ' dialog afterwards.
            If dlg.ShowDialog(Me) = DialogResult.OK Then delegates.sendEmail(dlg.CheckBoxScreenshot.Checked, dlg.CheckBoxDefaultLog.Checked, dlg.CheckBoxErrorLog.Checked)
        End Using
    End Sub

End Class
