/*
 * Tests the Android scanner driver against a device tree kept in a temp folder. The constructor
 * creates the device's upload folder and serial file and publishes the folder as ADB_DEVICE_ROOT.
 * It puts the stubs/adb folder first on PATH, so that adb is the one found, and sets the thread
 * culture to de-DE to match the dd.MM.yyyy timestamps. xUnit creates a new instance for each test,
 * so every test gets its own folder, which Dispose deletes.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

namespace AndroidTests
{
    // adb.exe is the stand-in in stubs/adb, serving a temp folder as the device's storage.
    public class AndroidTests : IDisposable
    {
        /// <summary>
        /// The GUID suffix gives each test instance its own device folder.
        /// </summary>
        private readonly string device = Path.Combine(Path.GetTempPath(), "adbdevice" + Guid.NewGuid().ToString("N"));
        private readonly string upload;

        public AndroidTests()
        {
            upload = Path.Combine(device, "storage/emulated/0/pdac/upload");
            Directory.CreateDirectory(upload);
            File.WriteAllText(Path.Combine(device, "serial"), "R58M123ABC");
            Environment.SetEnvironmentVariable("ADB_DEVICE_ROOT", device);
            // Five levels up from the test assembly's folder, where the stubs folder is expected.
            var stub = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), "../../../../../stubs/adb"));
            // The folder is prepended only when PATH does not already start with it, so repeated
            // instances do not keep growing PATH. The ':' separator is the Unix PATH form.
            if (!Environment.GetEnvironmentVariable("PATH").StartsWith(stub))
                Environment.SetEnvironmentVariable("PATH", stub + ":" + Environment.GetEnvironmentVariable("PATH"));
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        }

        public void Dispose() { Directory.Delete(device, true); }

        [Fact]
        public void ReadsCsvRowsThenClearsDevice()
        {
            // The first line has timestamp, barcode and quantity separated by semicolons; the
            // second has no timestamp. The second row is expected with a fixed default timestamp
            // filled in, its raw line rebuilt with that timestamp, and the barcode and quantity as
            // strings.
            File.WriteAllLines(Path.Combine(upload, "scans.csv"), new[] { "15.12.2026 10:11:12;4001234567890;3", "4009876543210;1" });
            var host = new ScannerHost.ScannerHost("Android, Android", "", 0);
            var t = host.Read();
            Assert.Equal(2, t.Rows.Count);
            Assert.Equal(new DateTime(2026, 12, 15, 10, 11, 12), t.Rows[0]["scan.timestamp"]);
            Assert.Equal(new object[] { "01.01.2000 00:00:00;4009876543210;1", new DateTime(2000, 1, 1), "4009876543210", "1" }, t.Rows[1].ItemArray.Take(4));
            // GetParam(1002) must return the text written to the serial file.
            Assert.Equal("R58M123ABC", host.Driver.GetParam(1002));
            // Closing the host must leave the upload folder empty.
            host.Close();
            Assert.Empty(Directory.GetFiles(upload));
        }

        [Fact]
        public void SendsAndGetsFiles()
        {
            var local = Path.Combine(device, "local");
            Directory.CreateDirectory(local);
            File.WriteAllText(Path.Combine(local, "art.csv"), "4711;Schraube");
            var driver = new global::Android();
            Assert.True(driver.SendFile(local + "\\art.csv", "/pdac/download/", false));
            // Paths use backslashes on the local side. After GetFile with true as its last
            // argument, the device copy is expected to disappear; the 500 ms sleep gives that
            // removal time before the check.
            Assert.True(driver.GetFile("/pdac/download/art.csv", local + "\\back.csv", true));
            Assert.Equal("4711;Schraube", File.ReadAllText(Path.Combine(local, "back.csv")));
            Thread.Sleep(500);
            Assert.False(File.Exists(Path.Combine(device, "storage/emulated/0/pdac/download/art.csv")));
        }

        [Fact]
        public void SendFileWithPatternDeletesEveryPushedFile()
        {
            var local = Path.Combine(device, "local");
            Directory.CreateDirectory(local);
            File.WriteAllText(Path.Combine(local, "a.csv"), "1");
            File.WriteAllText(Path.Combine(local, "b.csv"), "2");
            // A wildcard source pushes each matching file. With true, all local files are gone
            // afterwards, and b.csv arrives with its content.
            Assert.True(new global::Android().SendFile(local + "\\*.csv", "/pdac/download/", true));
            Assert.Empty(Directory.GetFiles(local));
            Assert.Equal("2", File.ReadAllText(Path.Combine(device, "storage/emulated/0/pdac/download/b.csv")));
        }

        [Fact]
        public void DeviceIdWithoutDeviceThrows()
        {
            // The device folder is removed, so GetParam(1002) must throw an ArgumentException or a
            // subclass. The sibling folder is then moved back to the device path, so Dispose still
            // finds a folder to delete.
            Directory.Delete(device, true);
            Directory.CreateDirectory(device + "x");
            Assert.ThrowsAny<ArgumentException>(() => new global::Android().GetParam(1002));
            Directory.Move(device + "x", device);
        }
    }
}
