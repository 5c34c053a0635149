' Shows a message or question dialog and reports the user's choice through pRetText: "OK" after
' OK, Enter or the timer running out, and an empty string after Escape, the No link or the exit
' icon. The constructor does all the setup from its flags. It picks German or English captions,
' the icon and header colors, whether No and Details appear, and whether a ten-second countdown
' starts. When isInputbox is set, the prompt goes to an external input box instead and its answer
' becomes the result. A print icon captures the screen to a JPEG and opens it.
Imports System.ComponentModel

Public Class frmMessageBox

    ''' <summary>
    ''' The result callers read through pRetText. It stays Nothing until OK, NOK or the input-box
    ''' path sets it.
    ''' </summary>
    Private _RetText As String
    Private isReadOnly As Boolean
    Private _withTimer As Boolean
    Private formImage As Bitmap
    Private Const SRCCOPY As Integer = &HCC0020

    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal x As Integer, ByVal y As Integer,
                                                     ByVal Width As Integer, ByVal Height As Integer, ByVal hdcSrc As IntPtr,
                                                     ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Boolean

    Public Property pRetText() As String
        Get
            Return _RetText
        End Get
        Set(ByVal value As String)
            _RetText = value
        End Set
    End Property

    Public Sub New(ByVal sTitle As String, ByVal sSubTitel As String, ByVal sPrompt As String, ByVal sDetails As String,
                ByVal isError As Boolean, isInputbox As Boolean, withCancelButton As Boolean, withTimer As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If isInputbox Then
            ' Input-box mode skips all of this form's own controls. The returned text becomes the
            ' result, and the form closes at once.
            _RetText = Global.BRIVIREL.WELNOLIN_WIN.Windows.Forms.Input_Box(sPrompt, sTitle, sSubTitel, sDetails, False, False)
            Me.Close()
        Else

            ' Language Settings einlesen
            Dim sLanguage = System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
            Dim sMessage = "Message"
            Dim sYes = "Yes"
            Dim sNo = "No"

            ' Any culture other than German keeps the English captions.
            If sLanguage = "de" Then
                sMessage = "Meldung"
                sYes = "Ja"
                sNo = "Nein"
            End If

            If sSubTitel = String.Empty Then sSubTitel = sMessage
            Me.Text = sTitle
            Titel_Label.Text = sSubTitel

            If sDetails <> String.Empty Then
                DetailsLabel.Visible = True
                DetailsLabel.Tag = sDetails
            End If

            Meldung_Text.Text = sPrompt

            ' The error style takes precedence over withCancelButton. Both use the warning image,
            ' but only an error beeps and colors the header.
            If isError Then
                Beep()
                PictureBox1.Image = My.Resources.ic_warning_black_24dp_2x
                BodyHead_Panel.BackColor = Color.OrangeRed
                Titel_Label.ForeColor = Color.White
                NOKLinkLabel.ForeColor = Color.Red
            ElseIf withCancelButton Then
                PictureBox1.Image = My.Resources.ic_warning_black_24dp_2x
            Else
                PictureBox1.Image = My.Resources.ic_info_outline_black_24dp_2x
            End If

            ' A prompt ending in a question mark after trimming turns OK into Yes and shows No.
            ' The withCancelButton check runs afterwards, so with that flag False a prompt such as
            ' "Delete?" shows only a Yes button.
            If sPrompt <> String.Empty AndAlso sPrompt.Trim.EndsWith("?") Then
                NOKLinkLabel.Visible = True
                cmdOk.Text = sYes
                NOKLinkLabel.Text = sNo
            End If

            If withCancelButton = False Then
                NOKLinkLabel.Visible = False
            End If

            If withTimer Then Timer1.Enabled = True

        End If
    End Sub

    ' exit with ESC or OK with enter key
    Private Sub frmMessageBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then NOK()
        If e.KeyCode = Keys.Return Then OK()
    End Sub

    ' OK clicked
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        OK()
    End Sub


    Public Sub NOK()
        ' An empty result means cancelled or No, while OK stores "OK", so callers can tell the two
        ' apart by the text alone.
        _RetText = ""
        Me.Close()
    End Sub

    Public Sub OK()
        _RetText = "OK"
        Me.Close()
    End Sub


    ' Content is read-only
    Private Sub txtText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Meldung_Text.KeyPress
        If isReadOnly Then e.Handled = True
    End Sub

    Private Sub Printer_PictureBox_Click(sender As Object, e As EventArgs) Handles Printer_PictureBox.Click
        PrintForm()
    End Sub

    Public Sub PrintForm()

        Using screenShot As New Bitmap(My.Computer.Screen.Bounds.Width, My.Computer.Screen.Bounds.Height,
                                     System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Using g As Graphics = Graphics.FromImage(screenShot)
                g.CopyFromScreen(My.Computer.Screen.Bounds.X, My.Computer.Screen.Bounds.Y, 0, 0, Screen.PrimaryScreen.Bounds.Size, CopyPixelOperation.SourceCopy)
            End Using

            ' The file is written to the process's current directory and overwritten on each
            ' print. The Using block disposes the bitmap before the viewer is started on the saved
            ' file.
            screenShot.Save("screenshot.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        ' Mono's shell execute can't open a file by its type, so there the desktop's xdg-open takes it.
        If Type.GetType("Mono.Runtime") Is Nothing Then
            System.Diagnostics.Process.Start("screenshot.jpg", "")
        Else
            System.Diagnostics.Process.Start("xdg-open", "screenshot.jpg")
        End If

    End Sub

    Private Sub DetailsLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles DetailsLabel.LinkClicked

        ' The details kept in Tag are appended below the prompt after a blank line. Hiding the
        ' link stops them from being appended twice.
        Meldung_Text.Text &= vbNewLine & vbNewLine & DetailsLabel.Tag.ToString()
        DetailsLabel.Visible = False
    End Sub

    Private Sub Exit_PictureBox_Click(sender As Object, e As EventArgs) Handles Exit_PictureBox.Click
        NOK()
    End Sub

    ' Timer
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' 10 Sekunden Timer
        Dim iSeconds As Integer = 10
        ' Static keeps the remaining milliseconds between ticks of this form instance, starting at
        ' 10000.
        Static timerms As Integer = iSeconds * 1000

        timerms -= Timer1.Interval

        If timerms <= 5000 Then
            cmdOk.ForeColor = Color.Red
        End If

        ' CInt rounds half to even, so with 2500 ms left the caption reads "OK (2)". Below 5000 ms
        ' the text is red, and at zero or less the dialog closes as OK.
        cmdOk.Text = "OK (" & CInt(timerms / 1000).ToString & ")"

        If timerms <= 0 Then
            OK()
        End If

    End Sub

    Private Sub NOKLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles NOKLinkLabel.LinkClicked
        NOK()
    End Sub

    ' Title_Label
    ' Wird für Details ein Click benötigt und das Form scheint nach oben unfokusiert zu sein, kann das Form mir der Maus geschoben werden
    Private Sub Titel_Label_Click(sender As Object, e As EventArgs) Handles Titel_Label.Click
        ' The switch to a fixed single border is not undone anywhere in this class.
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
    End Sub
End Class
