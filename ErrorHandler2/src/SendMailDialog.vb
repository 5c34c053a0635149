''' <summary>
''' Form class that handles its OK button's Click event.
''' </summary>
Public Class SendMailDialog

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

    End Sub
End Class
