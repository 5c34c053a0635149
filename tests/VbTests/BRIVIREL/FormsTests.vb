Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports BRIVIREL
Imports Xunit

Namespace BRIVIRELTests
    ' The forms of 006 under Xvfb (DISPLAY set).
    Public Class FormsTests
        ' Once a form of type T is open, runs act on it (answers the modal dialog); closes it after
        ' 5 s more so that a broken answer fails the test instead of hanging it.
        Private Shared Sub Answer(Of T As Form)(act As Action(Of T))
            ' The timer ticks every 100 ms. n counts the ticks after act, so 50 ticks give the 5 s
            ' limit.
            Dim tm As New Timer With {.Interval = 100}, f As T = Nothing, n = 0
            AddHandler tm.Tick, Sub()
                                    ' Each tick searches Application.OpenForms until a form of
                                    ' type T is open, and act runs once, on the first one found.
                                    If f Is Nothing Then
                                        f = Application.OpenForms.OfType(Of T).FirstOrDefault()
                                        If f IsNot Nothing Then act(f)
                                    ElseIf f.IsDisposed OrElse Not f.Visible Then
                                        tm.Stop()
                                    Else
                                        ' While the form is still open, it is closed after 50 more
                                        ' ticks so that the modal call returns.
                                        n += 1 : If n > 50 Then f.Close()
                                    End If
                                End Sub
            ' The timer is started before the modal call. Its ticks are then handled by the
            ' message loop that the modal dialog runs.
            tm.Start()
        End Sub

        Private Shared Sub Click(c As Control, name As String)
            ' Find searches nested controls as well. The first match must be a Button, or the cast
            ' throws.
            CType(c.Controls.Find(name, True)(0), Button).PerformClick()
        End Sub

        <Fact>
        Public Sub MessageBox_OkReturnsOK()
            Answer(Of frmMessageBox)(Sub(f) Click(f, "cmdOk"))
            ' Clicking cmdOk makes Message_Box return the text "OK".
            Assert.Equal("OK", IWR_WIN.Windows.Forms.Message_Box("Fehler", MsgBoxStyle.Critical, "Meldung", "", "", False))
        End Sub

        <Fact>
        Public Sub InputBox_OkReturnsText()
            Answer(Of frmInputBox)(Sub(f) Click(f, "cmdOk"))
            ' OK returns the preset text "Vorgabe" unchanged.
            Assert.Equal("Vorgabe", IWR_WIN.Windows.Forms.Input_Box("Vorgabe", "Titel", "Eingabe", "", False, False))
        End Sub

        <Fact>
        Public Sub InputBox_CancelReturnsEmpty()
            ' NOK cancels, and Input_Box then returns an empty string.
            Answer(Of frmInputBox)(Sub(f) f.NOK())
            Assert.Equal("", IWR_WIN.Windows.Forms.Input_Box("Vorgabe", "Titel", "Eingabe", "", True, False))
        End Sub

        <Fact>
        Public Sub Download_SavesFileFromLocalHttp()
            ' Port 0 picks a free loopback port, which is released for HttpListener once the
            ' listener stops.
            Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Dim url = $"http://127.0.0.1:{CType(l.LocalEndpoint, IPEndPoint).Port}/"
            l.Stop()
            Using http As New HttpListener()
                http.Prefixes.Add(url)
                http.Start()
                ' The handler serves one request only: "Inhalt" with an exact Content-Length.
                http.BeginGetContext(Sub(ar)
                                         Dim ctx = http.EndGetContext(ar)
                                         Dim b = System.Text.Encoding.ASCII.GetBytes("Inhalt")
                                         ctx.Response.ContentLength64 = b.Length
                                         ctx.Response.OutputStream.Write(b, 0, b.Length)
                                         ctx.Response.Close()
                                     End Sub, Nothing)
                Dim dest = Path.GetTempFileName()
                Using f As New frmDownload("Download", url & "x.txt", dest)
                    ' ShowDialog returns when the download form closes. errMsg Nothing means the
                    ' download reported no error.
                    f.ShowDialog()
                    Assert.Null(f.errMsg)
                End Using
                Assert.Equal("Inhalt", File.ReadAllText(dest))
            End Using
        End Sub

        <Fact>
        Public Sub DateTimeChooser_ButtonsStepByModeAndRaiseEvent()
            ' 2024 is a leap year, so a one-day step from 28 Feb gives 29 Feb.
            Using f As New Form, c As New DateTimeChooser With {.TimeMode = DateTimeChooser.Mode.day, .Value = #2024-02-28#}
                Dim got As String = Nothing
                ' The event passes the value as text formatted for the mode: dd.MM.yyyy in day
                ' mode, the year alone in year mode.
                AddHandler c.TimeValueChanged, Sub(d, s) got = s
                f.Controls.Add(c)
                ' PerformClick does nothing unless the button can be selected, which needs the
                ' form to be shown.
                f.Show()
                Click(c, "ForeButton")
                Assert.Equal(#2024-02-29#, c.Value)
                Assert.Equal("29.02.2024", got)
                c.TimeMode = DateTimeChooser.Mode.year
                ' In year mode Back steps one year. 29 Feb 2024 gives 28 Feb 2023, because 2023
                ' has no 29 Feb.
                Click(c, "BackButton")
                Assert.Equal(#2023-02-28#, c.Value)
                Assert.Equal("2023", got)
            End Using
        End Sub
    End Class
End Namespace
