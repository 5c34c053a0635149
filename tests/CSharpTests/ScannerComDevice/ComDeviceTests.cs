/*
 * Checks the serial-line scanner driver through ScannerHost. Scans pushed on a pseudo-terminal
 * linked as COM42 must arrive as rows tagged with the port, and opening a port without a device
 * must throw.
 */
using System.Linq;
using System.Threading;
using ScannerInterface;
using Xunit;

namespace ScannerComDevice
{
    // The scanner stand-in is a pty linked as COM42 (stubs/SerialLine) that pushes "<barcode><suffix>" lines.
    public class ComDeviceTests
    {
        [Fact]
        public void PushedScansArriveAsRows()
        {
            using (var line = new SerialLine.SerialLine(42))
            {
                // The CRLF suffix set next matches the \r\n that ends each barcode written below.
                var host = new ScannerHost.ScannerHost("ScannerComDevice.ComDevice, ScannerComDevice", "42", 9600);
                ((CableAdapter)host.Driver).pSuffix = "CRLF";
                line.PumpEvents(host.Driver);
                line.Write("4001234567890\r\n4009876543210\r\n");
                // Gives the driver time to receive both lines before the host reads.
                Thread.Sleep(1500);
                var rows = host.Read().Rows.Cast<System.Data.DataRow>().Select(r => string.Join("|", r.ItemArray));
                // Each row holds the port and then the barcode, joined with | for comparison.
                Assert.Equal(new[] { "42|4001234567890", "42|4009876543210" }, rows);
                host.Close();
            }
        }

        [Fact]
        public void NoDeviceOnPortThrows()
        {
            Assert.Throws<ScannerException>(() => new ScannerHost.ScannerHost("ScannerComDevice.ComDevice, ScannerComDevice", "43", 9600));
        }
    }
}
