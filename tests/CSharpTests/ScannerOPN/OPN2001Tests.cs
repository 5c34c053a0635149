/*
 * Tests the OPN2001 driver against the csp2 device model: reading scans, parameters, the device
 * clock and polling. The constructor sets csp2's port, IDs, software version and two scans before
 * each test. The test class implements IDelegates itself, so the polling test can count
 * PollingEvent calls.
 */
using System;
using System.Threading;
using Opticon;
using ScannerInterface;
using Xunit;

namespace ScannerOPN
{
    // The device is the csp2 stand-in (stubs/Csp2), attached at COM5.
    public class OPN2001Tests : IDelegates
    {
        private const string Driver = "ScannerOPN.OPN2001, ScannerOPN";
        private int polls;

        public OPN2001Tests()
        {
            csp2.Port = 5;
            csp2.DeviceId = "OPN0815";
            csp2.SwVersion = "RBBV0245";
            csp2.Scans = new System.Collections.Generic.List<string> { "15.12.2026 10:11:12;4001234567890;EAN-13", "15.12.2026 10:12:00;ABC-123;Code39" };
        }

        public void PollingEvent() { polls++; }
        public void DataReceived() { }

        [Fact]
        public void ReadsScansThenClearsDevice()
        {
            var host = new ScannerHost.ScannerHost(Driver, "5", 9600);
            var t = host.Read();
            // Row 1 is the second scan: the date is parsed, barcode and symbology follow, and the
            // port comes last.
            Assert.Equal(new object[] { new DateTime(2026, 12, 15, 10, 12, 0), "ABC-123", "Code39", "5" }, t.Rows[1].ItemArray);
            Assert.Equal(2, t.Rows.Count);
            // Parameter 1002 returns the device ID and 1013 the software version set in the
            // constructor.
            Assert.Equal("OPN0815", host.Driver.GetParam(1002));
            Assert.Equal("RBBV0245", host.Driver.GetParam(1013));
            host.Close();
            // Closing after the read leaves the device's scan list empty.
            Assert.Empty(csp2.Scans);
        }

        [Fact]
        public void NameParameterAndClockRoundTrip()
        {
            var host = new ScannerHost.ScannerHost(Driver, "5", 9600);
            Assert.True(host.Driver.SetParam(38, "Lager 1"));
            Assert.Equal("Lager 1", host.Driver.GetParam(38));
            host.Driver.SetTime(new DateTime(2030, 1, 2, 3, 4, 5));
            // The clock keeps running after SetTime, so the read-back may be up to ten seconds
            // later.
            Assert.InRange(host.Driver.GetTime(), new DateTime(2030, 1, 2, 3, 4, 5), new DateTime(2030, 1, 2, 3, 4, 15));
        }

        [Fact]
        public void PollingReportsNewScan()
        {
            var driver = new OPN2001();
            driver.Init("5", 9600, this);
            driver.OpenConn();
            // While polling is on, the driver calls PollingEvent on this class when a new scan
            // appears. The 500 ms sleep gives it time to notice the added scan.
            driver.Polling(true);
            csp2.Scans.Add("15.12.2026 10:13:00;999;EAN-8");
            Thread.Sleep(500);
            driver.Polling(false);
            // Exactly one event is expected for the one added scan.
            Assert.Equal(1, polls);
        }

        [Fact]
        public void NoDeviceOnPortThrows()
        {
            Assert.Throws<ScannerException>(() => new ScannerHost.ScannerHost(Driver, "6", 9600));
        }
    }
}
