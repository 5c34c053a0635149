/*
 * Drives the OPNLAN collector driver against a local MQTT broker process that holds the scan text
 * as a retained message. Each test object points OPNLAN_BROKER at loopback, so the driver connects
 * there. The driver is created by its type name, and Init must run before ReadAll, which fills
 * pInhaltAll and pAnzahlSaetze.
 */
using System;
using System.Diagnostics;
using System.IO;
using ScannerInterface;
using Xunit;

namespace OPNLAN
{
    public class OPNLANTests
    {
        public OPNLANTests() => Environment.SetEnvironmentVariable("OPNLAN_BROKER", "127.0.0.1");

        // The dock's broker: stubs/MqttBroker (MQTTnet.Server on 127.0.0.1:1883) holding the scans as a retained message.
        static Process StartBroker(string scans)
        {
            // Walks up from the test assembly folder to the one that holds the solution file,
            // where stubs lives.
            var root = Path.GetDirectoryName(typeof(OPNLANTests).Assembly.Location);
            while (!File.Exists(Path.Combine(root, "DeviceCommunicator.sln"))) root = Path.GetDirectoryName(root);
            // Takes the first MqttBroker.dll found anywhere under bin, whatever the build
            // configuration.
            var dll = Directory.GetFiles(Path.Combine(root, "stubs", "MqttBroker", "bin"), "MqttBroker.dll", SearchOption.AllDirectories)[0];
            var file = Path.GetTempFileName();
            File.WriteAllText(file, scans);
            var p = Process.Start(new ProcessStartInfo("dotnet", $"\"{dll}\" 1883 ixsania/opndock/scan \"{file}\"")
                { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            // Blocks until the broker prints ready, so ReadAll never runs before it is listening.
            Assert.Equal("ready", p.StandardOutput.ReadLine());
            return p;
        }

        // As the host picks a driver: by its class name (global OPNLAN, hidden here by this namespace).
        static CollectorAdapter NewDriver() => (CollectorAdapter)Activator.CreateInstance(Type.GetType("OPNLAN, OPNLAN", true));

        [Fact]
        public void ReadAll_TakesTheScansPublishedByTheDock()
        {
            // The second data line has only eight fields, and one record is expected from the two
            // lines.
            var broker = StartBroker("TransferDate;ReadDate;Serial;Pad;Port;Firmware;ScanDate;Barcode;Type;Site;Area;Dock\r\n"
                + "2024-03-14 10:00:00;2024-03-14 09:59:00;SN7;pad;COM3;1.2;2024-03-14 08:30:00;4006381333931;EAN-13;Lager;Nord;Dock1\r\n"
                + "2024-03-14 10:00:00;2024-03-14 09:59:00;SN7;pad;COM3;1.2;2024-03-14 08:31:00;1234567\r\n");
            try
            {
                var drv = NewDriver();
                drv.Init("", 0);
                Assert.True(drv.ReadAll());
                Assert.Equal(1, drv.pAnzahlSaetze);
                var row = drv.pInhaltAll.Rows[0];
                // scan.scantimestamp comes from the ScanDate field, not from the transfer or read
                // time.
                Assert.Equal(new DateTime(2024, 3, 14, 8, 30, 0), row["scan.scantimestamp"]);
                Assert.Equal("4006381333931", row["scan.barcode"]);
                Assert.Equal("Dock1", row["scan.dockname"]);
            }
            finally
            {
                // Closing standard input lets the broker end; it is killed if it is still running
                // after five seconds.
                broker.StandardInput.Close();
                if (!broker.WaitForExit(5000)) broker.Kill();
            }
        }

        [Fact]
        public void ReadAll_WithoutBroker_ReturnsFalse()
        {
            var drv = NewDriver();
            drv.Init("", 0);
            // With no broker listening, ReadAll reports the failure as false rather than throwing.
            Assert.False(drv.ReadAll());
        }

        [Fact]
        public void GetParam_AnswersOnlyTheDeviceId()
        {
            var drv = NewDriver();
            Assert.Equal("0000000000OPNLAN", drv.GetParam(1002));
            // Another parameter number, here 1100, throws ScannerException.
            Assert.Throws<ScannerException>(() => drv.GetParam(1100));
        }
    }
}
