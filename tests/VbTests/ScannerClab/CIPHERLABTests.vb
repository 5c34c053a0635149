Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Xunit

Namespace ScannerClab
    ' The driver talks to the ClabDevice stand-in over a pty linked as COM41 (stubs/SerialLine).
    Public Class CIPHERLABTests
        Implements IDisposable

        ''' <summary>
        ''' Port 41 is shared: the device object below answers on it, and the host opens COM41.
        ''' </summary>
        Private ReadOnly line As New SerialLine.SerialLine(41)
        ''' <summary>
        ''' The device holds two records: one separated by ";", the other by spaces.
        ''' </summary>
        Private ReadOnly dev As New ClabDevice.ClabDevice(line, "15.12.2026 10:11:12;4001234567890;5", "15.12.2026 10:12:00 4009876543210 2")
        Private ReadOnly host As ScannerHost.ScannerHost

        Public Sub New()
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            ' The port is passed as text, together with the baud rate 9600.
            host = New ScannerHost.ScannerHost("ScannerClab.CIPHERLAB, ScannerClab", "41", 9600)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The connection is closed before the line is disposed.
            host.Driver.CloseConn()
            line.Dispose()
        End Sub

        <Fact>
        Public Sub ReadsScansThenClearsDevice()
            Dim t = host.Read()
            Assert.Equal(2, t.Rows.Count)
            ' The first five columns are the raw line, the parsed timestamp, the port, then the
            ' fields after the date.
            Assert.Equal(New Object() {"15.12.2026 10:11:12;4001234567890;5", New Date(2026, 12, 15, 10, 11, 12), "41", "4001234567890", "5"}, t.Rows(0).ItemArray.Take(5).ToArray())
            Assert.Equal("4009876543210", t.Rows(1)("scan.field1"))
            Assert.Equal("000000000000CLAB", host.Driver.GetParam(1002))
            host.Close()
            ' After Close the device has no records left.
            Assert.Empty(dev.Records)
        End Sub

        <Fact>
        Public Sub BadChecksumIsRefusedWithNakAndResentFrameIsStored()
            ' Corrupts the first frame. The driver must answer with one NAK and still store the
            ' resent frame in order.
            dev.Corrupt.Add(0)
            Dim t = host.Read()
            Assert.Equal(1, dev.Naks)
            Assert.Equal({"4001234567890", "4009876543210"}, t.Rows.Cast(Of DataRow).Select(Function(r) r("scan.field1")))
        End Sub

        <Fact>
        Public Sub SendFileUploadsCheckedLines()
            Dim file = Path.GetTempFileName()
            IO.File.WriteAllLines(file, {"ART;4711;Schraube", "ART;4712;Mutter"})
            ' Routes the line's events to the driver before the upload starts.
            line.PumpEvents(host.Driver)
            Assert.True(DirectCast(host.Driver, ScannerInterface.TerminalAdapter).SendFile(file, "", False))
            Assert.Equal({"ART;4711;Schraube", "ART;4712;Mutter"}, dev.Received)
        End Sub
    End Class
End Namespace
