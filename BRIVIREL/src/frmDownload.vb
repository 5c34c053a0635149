' Dialog that downloads one URL to a local file asynchronously, shows its progress and closes
' itself when the transfer ends. Load hooks the WebClient events and starts the download. The
' completion handler records any error and closes the form. FormClosing prefixes a not-completed
' note, then unhooks, cancels and disposes the client. The caller reads errMsg afterwards, and a
' set value means failure.
Imports System.ComponentModel
Imports System.Net
Imports System.Windows.Forms

Public Class frmDownload
    Private WithEvents WebClientDownload As New WebClient
    Dim sourceUrl As String
    Dim destFile As String
    ''' <summary>
    ''' Stays -1 until a progress event arrives, and the completion handler reads an unchanged -1 as
    ''' a failed download.
    ''' </summary>
    Dim totalBytes As Double = -1
    Dim actBytes As Double
    Public Property errMsg As String
    Public Sub New(Header As String, _sourceUrl As String, _destFile As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        sourceUrl = _sourceUrl
        destFile = _destFile

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Text = Header
    End Sub

    Private Sub frmDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler WebClientDownload.DownloadProgressChanged, AddressOf DownloadProgressChanged
        AddHandler WebClientDownload.DownloadFileCompleted, AddressOf DownloadFileCompleted
        HeadLabel.Text = sourceUrl
        download(sourceUrl, destFile)
    End Sub

    Private Sub DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
        ProgressBar1.Value = e.ProgressPercentage
        ' When the size is unknown, TotalBytesToReceive is negative, so the received count is
        ' used. A finished download then still passes the equality check in FormClosing.
        totalBytes = If(e.TotalBytesToReceive < 0, e.BytesReceived, e.TotalBytesToReceive)
        actBytes = e.BytesReceived
    End Sub
    Private Sub DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs)
        If e.Error IsNot Nothing Then
            _errMsg = e.Error.Message
        ElseIf e.Cancelled Then
            _errMsg = "Download cancelled"
        ElseIf totalBytes = -1 Then
            _errMsg = "Check rights/file in use/connection/source file exists?"
        End If
        Me.Close()
    End Sub
    Private Sub frmDownload_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' If the form closes at 500 of 1000 bytes, "Download not completed!" is put before any
        ' earlier message.
        If actBytes <> totalBytes OrElse WebClientDownload.IsBusy Then
            _errMsg = "Download not completed!" & vbNewLine & _errMsg
        End If
        RemoveHandler WebClientDownload.DownloadProgressChanged, AddressOf DownloadProgressChanged
        RemoveHandler WebClientDownload.DownloadFileCompleted, AddressOf DownloadFileCompleted
        WebClientDownload.CancelAsync()
        WebClientDownload.Dispose()
    End Sub
    Private Sub download(sourceUrl As String, destFile As String)
        Try
            WebClientDownload.DownloadFileAsync(New Uri(sourceUrl), destFile, True)
        Catch ex As Exception
            _errMsg = ex.Message
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub

End Class
