''' <summary>
''' Form that asks the user for one text value. The constructor fills the title, the optional
''' subtitle and details panels and the prefilled input field. The OK button or Enter copies the
''' field into pRetText and clears isCanceled; the cancel link or Escape empties pRetText and sets
''' isCanceled. Each path then closes the form, and callers read both properties afterwards.
''' </summary>
Public Class frmInputBox

#Region "properties"
    Private _retText As String

    Public Property pRetText() As String
        Get
            Return _retText
        End Get
        Set(value As String)
            _retText = value
        End Set
    End Property

    Public Property isCanceled() As Boolean

#End Region

    Public Sub New(ByVal sTitle As String, ByVal sSubTitel As String, ByVal sPrompt As String, ByVal sDetails As String, Optional ByVal isPassword As Boolean = False)

        Me.InitializeComponent()

        ' An empty subtitle hides the whole header panel; empty details hide the body panel the
        ' same way.
        If sSubTitel = String.Empty Then
            Head_Panel.Visible = False
        End If

        If sDetails = String.Empty Then
            BodyText_Panel.Visible = False
        End If

        Me.Text = sTitle
        Titel_Label.Text = sSubTitel
        Meldung_Text.Text = sDetails
        ' sPrompt becomes the initial text of the editable field, not a label.
        InputTextBox.Text = sPrompt
        pRetText = ""

        If isPassword = True Then
            InputTextBox.PasswordChar = "*"c

        End If

        ' Starting as canceled means closing the window any other way reports a cancel with an
        ' empty pRetText.
        isCanceled = True

    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click

        OK()

    End Sub

    Private Sub CancelLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles CancelLinkLabel.LinkClicked
        NOK()
    End Sub

    Private Sub frmInputBox_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            NOK()
        End If

        If e.KeyCode = Keys.Enter Then
            OK()
        End If
    End Sub

    ''' <summary>
    ''' Schließt das Fenster und gibt "" als Sting zurück
    ''' </summary>
    Public Sub NOK()
        pRetText = ""
        isCanceled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Schließt das Fenster und gibt den eingegeben Wert als Sting zurück
    ''' </summary>
    Public Sub OK()
        pRetText = InputTextBox.Text
        isCanceled = False
        Me.Close()
    End Sub



    Private Sub Titel_Label_Click(sender As Object, e As EventArgs) Handles Titel_Label.Click
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
    End Sub
End Class
