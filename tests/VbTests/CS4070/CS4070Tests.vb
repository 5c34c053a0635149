Imports System.IO
Imports Xunit

Namespace CS4070
    Public Class CS4070Tests
        ' Stands for the drives (setting CS4070_DRIVEROOT); drive E is its subfolder E.
        Private root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

        ' Drive E as the device holds it: Parameters\Config.ini and the barcode file it names.
        Private Function OpenDrive(ParamArray scans() As String) As Global.CS4070.CS4070
            ' Everything lives under the per-instance root, so tests never share drive contents.
            Dim drive = Path.Combine(root, "E")
            Directory.CreateDirectory(Path.Combine(drive, "Parameters"))
            ' BarcodeFile starts with a backslash and is resolved against the drive folder, so
            ' scans.txt is written at the drive's top level. The other keys set the format the
            ' DataAvailable test reads back.
            File.WriteAllLines(Path.Combine(drive, "Parameters", "Config.ini"), {"BarcodeFile=\scans.txt", "CodeID=Enabled", "TimeFormat=24h", "DateFormat=DD/MM/YYYY", "Separator=,", "ScanParam=8C,01"})
            File.WriteAllLines(Path.Combine(drive, "scans.txt"), scans)
            Return Open("E")
        End Function

        Private Function Open(ByVal letter As String) As Global.CS4070.CS4070
            ' The variable must be set before Init, so the driver maps drive letters to subfolders
            ' of this test's root.
            Environment.SetEnvironmentVariable("CS4070_DRIVEROOT", root)
            Dim drv As New Global.CS4070.CS4070()
            drv.Init(letter, 0)
            ' Every helper call insists that OpenConn succeeds, so a failed open stops the test
            ' here.
            Assert.True(drv.OpenConn())
            Return drv
        End Function

        <Fact>
        Public Sub DataAvailable_ReadsTheBarcodeFileInTheConfiguredFormat()
            ' The line follows Config.ini: date DD/MM/YYYY, 24h time, "," separator, code id, then
            ' barcode.
            Dim drv = OpenDrive("14/03/2024,13:05:00,0B,4006381333931")
            Assert.True(drv.DataAvailable())
            Dim row = drv.pInhaltAll.Rows(0)
            Assert.Equal("4006381333931", row("scan.barcode"))
            Assert.Equal("EAN-13", row("scan.codetype"))
            Assert.Equal(New DateTime(2024, 3, 14, 13, 5, 0), row("scan.timestamp"))
        End Sub

        <Fact>
        Public Sub ClearData_DeletesTheBarcodeFile()
            Dim drv = OpenDrive("14/03/2024,13:05:00,0B,4006381333931")
            drv.ReadAll()
            ' ClearData runs after ReadAll has counted the record. It must reset pAnzahlSaetze to
            ' 0 and remove the file named by BarcodeFile.
            Assert.True(drv.ClearData())
            Assert.Equal(0, drv.pAnzahlSaetze)
            Assert.False(File.Exists(Path.Combine(root, "E", "scans.txt")))
        End Sub

        <Fact>
        Public Sub SetParam_KeepsIdentityInIxsaNiaIniAndScanParamsInConfigIni()
            Dim drv = OpenDrive()
            ' Parameters 1100 and 1103 take free text. Parameter 2 only accepts values from a
            ' fixed set, so "07" raises ArgumentException.
            drv.SetParam(1100, "Scanner 1")
            drv.SetParam(1103, "Lager")
            drv.SetParam(2, "02")
            Assert.Throws(Of ArgumentException)(Function() drv.SetParam(2, "07"))

            ' A fresh instance on the same drive must see the values, so SetParam has to persist
            ' them to the ini files, not just keep them in memory.
            Dim again = Open("E")
            Assert.Equal("Scanner 1", again.GetParam(1100))
            Assert.Equal("Lager", again.GetParam(1103))
            Assert.Equal("02", again.GetParam(2))
            Assert.Equal("00", again.GetParam(700)) ' not in Config.ini: the first allowed value
        End Sub

        <Fact>
        Public Sub SendFileAndGetFile_CopyBetweenPcAndDrive()
            Dim drv = OpenDrive()
            Dim pc = Path.Combine(root, "pc")
            Directory.CreateDirectory(pc)
            File.WriteAllText(Path.Combine(pc, "art.csv"), "1;A")
            ' Copies the PC file into the drive's Data folder. The third argument False leaves the
            ' source in place.
            Assert.True(drv.SendFile(Path.Combine(pc, "art.csv"), "/Data", False))
            ' True makes GetFile a move: the copy on the drive is deleted afterwards. The test
            ' never creates the target folder "back".
            Assert.True(drv.GetFile("/Data/art.csv", Path.Combine(root, "back"), True))
            Assert.Equal("1;A", File.ReadAllText(Path.Combine(root, "back", "art.csv")))
            Assert.False(File.Exists(Path.Combine(root, "E", "Data", "art.csv")))
        End Sub

        <Fact>
        Public Sub MissingDrive_Throws()
            ' Drive Q has no subfolder under the root, so opening it throws an IOException or a
            ' subclass of it.
            Assert.ThrowsAny(Of IOException)(Function() Open("Q"))
        End Sub
    End Class
End Namespace
