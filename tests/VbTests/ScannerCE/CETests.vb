Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Xunit

Namespace ScannerCE
    ' The handheld is the RAPI stand-in (stubs/Rapi) serving a temp folder as the device's storage.
    Public Class CETests
        Implements IDisposable

        ''' <summary>
        ''' An assembly-qualified type name that ScannerHost loads the driver from.
        ''' </summary>
        Private Const Driver = "ScannerCE.CE, ScannerCE"
        Private ReadOnly device As String = Path.Combine(Path.GetTempPath(), "cedevice" & Guid.NewGuid().ToString("N"))

        Public Sub New()
            ' Expected rows are formatted as dd.MM.yyyy, which depends on this culture.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Directory.CreateDirectory(Path.Combine(device, "My Documents/pdaControl"))
            Directory.CreateDirectory(Path.Combine(device, "Application/pdaControl/upload"))
            ' Both sources are read: the bookings file and every file in the upload folder. Header
            ' lines give no rows.
            File.WriteAllLines(Path.Combine(device, "My Documents/pdaControl/bookings.csv"), {"Datum;Artikel;Menge", "15.12.2026 10:11:12;4001234567890;5"})
            ' The upload file mixes a US-style date with a line that has no date at all.
            File.WriteAllLines(Path.Combine(device, "Application/pdaControl/upload/u1.csv"), {"Datum;Artikel", "05/26/2016 11:12:10;ABC", "12345"})
            Environment.SetEnvironmentVariable("RAPI_DEVICE_ROOT", device)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(device) Then Directory.Delete(device, True)
        End Sub

        <Fact>
        Public Sub ReadsBookingsThenClearsDevice()
            Dim host As New ScannerHost.ScannerHost(Driver, "", 0)
            Dim t = host.Read()
            ' The bookings line stays unchanged. The US date is rewritten in the German form. The
            ' dateless line is given 01.01.2000 00:00:00.
            Assert.Equal({"15.12.2026 10:11:12;4001234567890;5", "26.05.2016 11:12:10;ABC", "01.01.2000 00:00:00;12345"}, t.Rows.Cast(Of DataRow).Select(Function(r) r(0)))
            Assert.Equal(New Date(2016, 5, 26, 11, 12, 10), t.Rows(1)("scan.timestamp"))
            ' scan.field1 is the first field after the date.
            Assert.Equal("4001234567890", t.Rows(0)("scan.field1"))
            Assert.Equal("000000000000CETE", host.Driver.GetParam(1002))
            host.Close()
            ' Close clears the device, so no file is left anywhere under its root.
            Assert.Empty(Directory.GetFiles(device, "*", SearchOption.AllDirectories))
        End Sub

        <Fact>
        Public Sub ReadsSpaceSeparatedLinesAndLongBarcodes()
            ' Fields here are split on spaces, and the double space before 12 still gives a single
            ' boundary. The 25-digit barcode stays in one piece.
            File.WriteAllLines(Path.Combine(device, "Application/pdaControl/upload/u1.csv"), {"Datum Artikel", "05/26/2016 11:12:10 ABC  12", "0101234567890128211234567"})
            Dim ce As New Global.ScannerCE.CE()
            Assert.True(ce.ReadAll())
            ' Skip(1) passes over the row from bookings.csv, which is read first.
            Assert.Equal({"26.05.2016 11:12:10;ABC;12", "01.01.2000 00:00:00;0101234567890128211234567"}, ce.pInhaltAll.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) r(0)))
        End Sub

        <Fact>
        Public Sub SendsAndGetsFiles()
            Dim local = Path.Combine(device, "pc")
            Directory.CreateDirectory(local)
            File.WriteAllText(Path.Combine(local, "art.csv"), "4711;Schraube")
            Dim ce As New Global.ScannerCE.CE()
            ' A wildcard source and a backslash target are accepted. GetFile below uses a forward
            ' slash for the same folder.
            Assert.True(ce.SendFile(Path.Combine(local, "*.csv"), "Temp\", False))
            ' True moves the file, so it is gone from the device afterwards.
            Assert.True(ce.GetFile("Temp/art.csv", Path.Combine(device, "back"), True))
            Assert.Equal("4711;Schraube", File.ReadAllText(Path.Combine(device, "back/art.csv")))
            Assert.False(File.Exists(Path.Combine(device, "Temp/art.csv")))
        End Sub

        <Fact>
        Public Sub NoDeviceConnectedReadsNothing()
            ' With no device folder, both ReadAll and SendFile return False instead of throwing.
            Environment.SetEnvironmentVariable("RAPI_DEVICE_ROOT", device & "-absent")
            Dim ce As New Global.ScannerCE.CE()
            Assert.False(ce.ReadAll())
            Assert.False(ce.SendFile(Path.Combine(device, "My Documents/pdaControl/bookings.csv"), "Temp\", False))
        End Sub
    End Class
End Namespace
