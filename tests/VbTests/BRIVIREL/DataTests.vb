Imports System.IO
Imports BRIVIREL
Imports Logging
Imports Xunit

Namespace BRIVIRELTests
    Public Class DataTests
        <Fact>
        Public Sub XmlSettings_SetAndGetRoundTrip()
            Dim f = Path.GetTempFileName()
            ' The starting config has an empty appSettings and a Main/Test node, so both
            ' SetSetting forms have a target.
            File.WriteAllText(f, "<configuration><appSettings/><Main><Test/></Main></configuration>")
            Dim s As New WELNOLIN_WIN.Data.Xml.Settings(f)
            s.SetSetting("Pfad", "C:\x")
            ' The three-argument form addresses the node path configuration/Main/Test.
            s.SetSetting("configuration/Main/Test", "Sammelpfad", "D:\y")
            ' A second Settings on the same file shows that the values reached the disk and were
            ' not only held by the first instance.
            Dim r As New WELNOLIN_WIN.Data.Xml.Settings(f)
            Assert.Equal("C:\x", r.GetSettingDefault("Pfad", "-"))
            Assert.Equal("D:\y", r.GetSettingDefault("configuration/Main/Test", "Sammelpfad", "-"))
            ' A missing key returns the given default.
            Assert.Equal("-", r.GetSettingDefault("fehlt", "-"))
        End Sub

        <Fact>
        Public Sub NotNullAndListMember()
            ' DBNull yields the default "d".
            Assert.Equal("d", WELNOLIN_WIN.Data.NotNull(Of Object)(DBNull.Value, "d"))
            ' ListMember's ToString gives its first argument.
            Assert.Equal("Lang", New WELNOLIN_WIN.Data.ListMember("Lang", "K").ToString())
        End Sub

        <Fact>
        Public Sub WertAusString_InnerOrWithMarksOrDefault()
            ' The result runs from after the first "[col." to the next "]", so "x[col.a.b]y]"
            ' gives "a.b", not "a.b]y".
            Assert.Equal("a.b", IWR_WIN.Text.WertAusString("x[col.a.b]y]", "[col.", "]"))
            ' With True, the start and end marks stay in the result.
            Assert.Equal("[system.character(9)]", IWR_WIN.Text.WertAusString("t[system.character(9)]", "[system.character(", ")]", True, ""))
            ' When no end mark follows the start, the default "-" is returned.
            Assert.Equal("-", IWR_WIN.Text.WertAusString("[col.a", "[col.", "]", False, "-"))
        End Sub

        <Fact>
        Public Sub Crypt3Des_RoundTrip()
            ' Encrypting and decrypting with the same key "IDC" must restore the text, and the
            ' encrypted form must differ from it.
            Dim c = IWR_WIN.Allg.cryptStringWith3Des("geheim", "IDC")
            Assert.NotEqual("geheim", c)
            Assert.Equal("geheim", IWR_WIN.Allg.deCryptStringWith3Des(c, "IDC"))
        End Sub

        <Fact>
        Public Sub SendMail_DeliversToSmtpSinkOnLoopback()
            Using sink As New TestSupport.SmtpSink(25)
                ' An empty return string means success, and the sink must then receive the mail.
                Assert.Equal("", WELNOLIN_WIN.Mail.SendMail("a@test.local", "u", "p", "127.0.0.1", "b@test.local", "Betreff", "Hallo", ""))
                Assert.True(sink.WaitFor(1))
                Assert.Contains("Betreff", sink.Messages(0))
            End Using
        End Sub

        <Fact>
        Public Sub Send_WithoutUserNameUsesAccountFromSettings()
            Using sink As New TestSupport.SmtpSink(25)
                WELNOLIN_WIN.Mail.Username = Nothing
                WELNOLIN_WIN.Mail.Absender = "a@test.local"
                WELNOLIN_WIN.Mail.Empfänger = "b@test.local"
                WELNOLIN_WIN.Mail.Betreff = "Ohne Benutzer"
                Assert.Equal("", WELNOLIN_WIN.Mail.Send(""))
                Assert.True(sink.WaitFor(1))
                Assert.Contains("Ohne Benutzer", sink.Messages(0))
                Assert.Equal("mailer@test.local", WELNOLIN_WIN.Mail.Username)
            End Using
        End Sub

        <Fact>
        Public Sub Logger_WritesErrorLogFile()
            ' The program name is set before logging, so the error log path used below belongs to
            ' this test program.
            IWRLogManager.pProgrammname = "VbTests006"
            WELNOLINLogManager.getInstance().getErrorLogger(GetType(DataTests)).ErrorFormat("Fehler {0}", 42)
            Assert.Contains("Fehler 42", File.ReadAllText(IWRLogManager.getInstance().getErrorLogPath("")))
        End Sub
    End Class
End Namespace
