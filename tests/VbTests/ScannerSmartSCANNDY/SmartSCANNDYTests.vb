Imports System.IO
Imports ScannerInterface
Imports Xunit

Namespace ScannerSmartSCANNDY
    ' The device is the native stand-in libSCANNDYDll.so (stubs/SCANNDYDll), serving $SCANNDY_DATA/COM7.
    Public Class SmartSCANNDYTests
        Implements IDisposable

        Private Const Driver = "ScannerSmartSCANNDY.SmartSCANNDY, ScannerSmartSCANNDY"
        Private ReadOnly data As String = Path.Combine(Path.GetTempPath(), "scanndy" & Guid.NewGuid().ToString("N"))
        ''' <summary>
        ''' Port "7" maps to the COM7 subfolder of the data root.
        ''' </summary>
        Private ReadOnly device As String = Path.Combine(data, "COM7")

        Public Sub New()
            Directory.CreateDirectory(device)
            File.WriteAllLines(Path.Combine(device, "scans.txt"), {"2026.12.15 10:11:12;4001234567890", "2026.12.15 10:12:00;ABC-123"})
            ' Key 1.12 backs AP_Led, 2.16 holds the clock read by GetTime, and 2.18 is returned
            ' for AP_VendorString.
            File.WriteAllLines(Path.Combine(device, "config.txt"), {"1.12=1", "2.16=20261215101500", "2.18=SCANNDY-GMBH"})
            Environment.SetEnvironmentVariable("SCANNDY_DATA", data)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(data, True)
        End Sub

        <Fact>
        Public Sub ReadsScansThenClearsDevice()
            Dim host As New ScannerHost.ScannerHost(Driver, "7", 9600)
            Dim t = host.Read()
            Assert.Equal(2, t.Rows.Count)
            ' This driver's rows hold exactly three values: timestamp, barcode and port, with no
            ' raw line.
            Assert.Equal(New Object() {New Date(2026, 12, 15, 10, 12, 0), "ABC-123", "7"}, t.Rows(1).ItemArray)
            Assert.Equal("SCANNDY-GMBH", host.Driver.GetParam(ParameterIdentifier.AP_VendorString))
            host.Close()
            ' Close empties scans.txt but leaves the file in place.
            Assert.Empty(File.ReadAllText(Path.Combine(device, "scans.txt")))
        End Sub

        <Fact>
        Public Sub SetParamIsWrittenToDeviceAndClockIsRead()
            Dim host As New ScannerHost.ScannerHost(Driver, "7", 9600)
            Assert.Equal("1", host.Driver.GetParam(ParameterIdentifier.AP_Led))
            ' SetParam must write 1.12=0 into config.txt at once, and GetParam then reads the new
            ' value back.
            Assert.True(host.Driver.SetParam(ParameterIdentifier.AP_Led, "0"))
            Assert.Contains("1.12=0", File.ReadAllLines(Path.Combine(device, "config.txt")))
            Assert.Equal("0", host.Driver.GetParam(ParameterIdentifier.AP_Led))
            ' The 2.16 value is parsed as a digit string of year, month, day, hour, minute and
            ' second.
            Assert.Equal(New Date(2026, 12, 15, 10, 15, 0), host.Driver.GetTime())
        End Sub

        <Fact>
        Public Sub DebuggingIsWrittenToDevice()
            Dim host As New ScannerHost.ScannerHost(Driver, "7", 9600)
            ' Setting pDebugging writes 2.20=1 to the device immediately, and the getter reads it
            ' back.
            host.Driver.pDebugging = True
            Assert.Contains("2.20=1", File.ReadAllLines(Path.Combine(device, "config.txt")))
            Assert.True(host.Driver.pDebugging)
        End Sub

        <Fact>
        Public Sub NoDeviceOnPortThrows()
            ' There is no COM8 folder, so constructing the host already throws ScannerException.
            Assert.Throws(Of ScannerException)(Function() New ScannerHost.ScannerHost(Driver, "8", 9600))
        End Sub
    End Class
End Namespace
