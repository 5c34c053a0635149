/*
 * Tests the CS1504NET driver through ScannerHost. Before each test the static csp2 class is
 * configured with port 3, a device id and two scan lines. A host opened on that port reads the
 * scans into a table, and closing the host empties csp2.Scans. A garbled timestamp and a port
 * without a device both surface as ScannerException.
 */
using System;
using System.Globalization;
using System.Threading;
using Opticon;
using ScannerInterface;
using Xunit;

namespace CS1504NET
{
    // The device is the csp2 stand-in (stubs/Csp2), attached at COM3.
    public class CS1504Tests
    {
        /// <summary>
        /// Assembly-qualified type name of the driver handed to ScannerHost.
        /// </summary>
        private const string Driver = "CS1504NET.CS1504, CS1504NET";

        public CS1504Tests()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            csp2.Port = 3;
            csp2.DeviceId = "CS0042";
            csp2.Scans = new System.Collections.Generic.List<string> { "15.12.2026 10:11:12;4001234567890;EAN-13", "15.12.2026 10:12:00;ABC-123;Code39" };
        }

        [Fact]
        public void ReadsScansThenClearsDevice()
        {
            var host = new ScannerHost.ScannerHost(Driver, "3", 9600);
            var t = host.Read();
            Assert.Equal(new object[] { new DateTime(2026, 12, 15, 10, 11, 12), "4001234567890", "EAN-13", "3" }, t.Rows[0].ItemArray);
            Assert.Equal(2, t.Rows.Count);
            Assert.Equal("CS0042", host.Driver.GetParam(1002));
            host.Driver.SetTime(new DateTime(2030, 1, 2, 3, 4, 5));
            // GetTime may run up to ten seconds past the set time, to allow for time passing
            // between the calls.
            Assert.InRange(host.Driver.GetTime(), new DateTime(2030, 1, 2, 3, 4, 5), new DateTime(2030, 1, 2, 3, 4, 15));
            host.Close();
            Assert.Empty(csp2.Scans);
        }

        [Fact]
        public void GarbledTimestampReportsLowPowerAfterAllRows()
        {
            // An impossible day and month in the first scan's timestamp.
            csp2.Scans[0] = "99.99.2026 10:11:12;4001234567890;EAN-13";
            var host = new ScannerHost.ScannerHost(Driver, "3", 9600);
            // Read throws "LOW POWER" only after every row is in pInhaltAll. The garbled row holds
            // a fixed default timestamp, and both rows are still present.
            Assert.Equal("LOW POWER", Assert.Throws<ScannerException>(() => host.Read()).Message);
            Assert.Equal(new DateTime(2009, 1, 1, 12, 0, 0), host.Driver.pInhaltAll.Rows[0]["scan.timestamp"]);
            Assert.Equal(2, host.Driver.pInhaltAll.Rows.Count);
        }

        [Fact]
        public void NoDeviceOnPortThrows()
        {
            // Port 4 has no device configured, so the constructor already throws.
            Assert.Throws<ScannerException>(() => new ScannerHost.ScannerHost(Driver, "4", 9600));
        }
    }
}
