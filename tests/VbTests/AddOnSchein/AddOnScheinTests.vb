Imports System.IO
Imports Xunit

Namespace AddOnSchein
    ' Needs the FTP server of .ci/setup-006.sh (127.0.0.1:2121, root /tmp/ftproot) and an SMTP sink on port 25.
    Public Class AddOnScheinTests
        ''' <summary>
        ''' "T" plus 8 hex characters of a new GUID, for example "T3fa91c0d". Each run's output
        ''' files and FTP uploads get distinct names.
        ''' </summary>
        Private ReadOnly order As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Private ReadOnly ini As String

        Public Sub New()
            Dim root = Path.Combine(Path.GetTempPath(), order)
            ' Builds my Documents\Device Communicator with dta and AddOn beneath the per-run root.
            ' SystemDrive is then set to that root, so paths built from it land here.
            Directory.CreateDirectory(Path.Combine(root, "my Documents", "Device Communicator", "dta"))
            Directory.CreateDirectory(Path.Combine(root, "my Documents", "Device Communicator", "AddOn"))
            ini = Path.Combine(root, "my Documents", "Device Communicator", "AddOn", "Schein_Config.ini")
            ' The INI comes from the test output folder. The first test later reads the password
            ' back from this copy.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schein_Config.ini"), ini)
            Environment.SetEnvironmentVariable("SystemDrive", root)
            ' The mail host is loopback, where each test's SmtpSink listens on port 25.
            Environment.SetEnvironmentVariable("SCHEIN_MAILHOST", "127.0.0.1")
        End Sub

        Private Function Send(items As List(Of String), ByRef msg As String) As Boolean
            Dim addOn As AddOnInterface.IAddOn = New Global.AddOnSchein.AddOn()
            ' The order header is key=value lines joined by CRLF, and each item string uses the
            ' same format, one string per position.
            Return addOn.sendData("Auftrag=" & order & vbCrLf & "Kunde=Praxis Muster", items, msg)
        End Function

        <Fact>
        Public Sub OrderWithEachHersteller_WritesFilesPdfsUploadsAndMails()
            Using sink As New TestSupport.SmtpSink(25)
                Dim msg As String = ""
                Assert.True(Send(New List(Of String) From {
                    "Hersteller=Schein" & vbCrLf & "Artikel=S-1" & vbCrLf & "Menge=2",
                    "Hersteller=RB" & vbCrLf & "Artikel=R-1" & vbCrLf & "Menge=1",
                    "Hersteller=AteC" & vbCrLf & "Artikel=A-1" & vbCrLf & "Menge=5"}, msg), msg)
                ' Schein items go to IS_<order>.txt in the temp folder as
                ' position;article;quantity, here "1;S-1;2".
                Assert.Equal("1;S-1;2", File.ReadAllLines(Path.Combine(Path.GetTempPath(), "IS_" & order & ".txt")).Single())
                ' The RB file frames its item line with "4711;<order>", the customer line and END.
                Assert.Equal({"4711;" & order, "Praxis Muster", "1;R-1;1", "END"}, File.ReadAllLines(Path.Combine(Path.GetTempPath(), "RB_" & order & ".txt")))
                Dim atec = File.ReadAllText(Path.Combine(Path.GetTempPath(), "AtecOrder_" & order & ".pdf"))
                Assert.Contains("A-1", atec) : Assert.DoesNotContain("S-1", atec)
                ' All four files must also have arrived in /tmp/ftproot, the FTP server's root.
                For Each f In {"IS_" & order & ".txt", "RB_" & order & ".txt", "AtecOrder_" & order & ".pdf", "historie_" & order & ".pdf"}
                    Assert.True(File.Exists(Path.Combine("/tmp/ftproot", f)), f)
                Next
                Assert.Contains("S-1", File.ReadAllText(Path.Combine("/tmp/ftproot", "historie_" & order & ".pdf")))
                ' Two mails are expected: RB's with the history PDF and AteC's with its order PDF.
                Assert.True(sink.WaitFor(2))
                Assert.Contains(sink.Messages, Function(m) m.Contains("rb@supplier.example") AndAlso m.Contains("historie_" & order & ".pdf"))
                Assert.Contains(sink.Messages, Function(m) m.Contains("atec@supplier.example") AndAlso m.Contains("AtecOrder_" & order & ".pdf"))
                ' After sending, the password value in the INI copy must start with "crypt[".
                Assert.StartsWith("crypt[", BRIVIREL.IWR_WIN.IO.INIRead(ini, "schein_ftp", "password", ""))
            End Using
        End Sub

        <Fact>
        Public Sub TwoOrdersOnOneIni_BothUpload()
            ' A failed order shows a modal message box: closed after 5 s, so the test fails instead of hanging.
            Dim tm As New System.Windows.Forms.Timer With {.Interval = 5000}
            ' A Windows Forms timer ticks only while a message loop runs, such as the modal box's
            ' own. The ?. operator does nothing when no box is open.
            AddHandler tm.Tick, Sub() System.Windows.Forms.Application.OpenForms.OfType(Of BRIVIREL.frmMessageBox).FirstOrDefault()?.Close()
            tm.Start()
            Dim msg As String = ""
            ' Both orders reuse the same order number and INI, so the second upload replaces
            ' IS_<order>.txt. The check after each send sees only that order's single line.
            For Each n In {"1", "2"}
                Assert.True(Send(New List(Of String) From {"Hersteller=Schein" & vbCrLf & "Artikel=S-" & n & vbCrLf & "Menge=1"}, msg), msg)
                Assert.Equal("1;S-" & n & ";1", File.ReadAllText(Path.Combine("/tmp/ftproot", "IS_" & order & ".txt")).Trim())
            Next
            tm.Dispose()
        End Sub

        <Fact>
        Public Sub OrderWithoutHerstellerColumn_FailsWithMessage()
            ' An item without a Hersteller line makes sendData throw. The message must match
            ' FUNCTION:<name> followed by ERROR: and mention Hersteller.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() Send(New List(Of String) From {"Artikel=S-1" & vbCrLf & "Menge=2"}, ""))
            Assert.Matches("FUNCTION:\w+\s+ERROR:.*Hersteller", ex.Message)
        End Sub
    End Class
End Namespace
