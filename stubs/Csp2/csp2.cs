// Stand-in for the vendor's .NET wrapper "Opticon.csp2" of the serial data collector protocol
// used by the OPN2001 (009) and CS1504 (010) drivers. It plays one device, attached at COM Port,
// holding Scans ("dd.MM.yyyy HH:mm:ss;barcode;code type" lines, German dates), its id, software version,
// clock and parameters. Calls return 0 or a count on success, -1 (communications error) while no device is open.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Threading;

namespace Opticon
{
    public static class csp2
    {
        public class BarCodeDataPacket
        {
            public DateTime dtTimestamp;
            public string strBarData;
            public string strId;
        }

        public delegate void csp2CallBackFunction();

        public static int Port = 1;
        public static string DeviceId = "000000000001";
        public static string SwVersion = "SW1.00";
        public static List<string> Scans = new List<string>();
        public static Dictionary<int, byte[]> Params = new Dictionary<int, byte[]>();
        public static TimeSpan ClockOffset;
        private static bool open;
        private static Thread poller;

        private static int Device(Func<int> action) => open ? action() : -1;

        public static int Init(int comPort) { open = comPort == Port; return open ? 0 : -1; }

        public static int Restore() { open = false; StopPolling(); return 0; }

        public static int WakeUp() => Device(() => 0);

        public static int SetDebugMode(int onOff) => 0;

        public static int ReadData() => Device(() => Scans.Count);

        public static int DataAvailable() => Device(() => Scans.Count > 0 ? 1 : 0);

        public static int ClearData() => Device(() => { Scans.Clear(); return 0; });

        /// <summary>Throws, like the library, when the stored timestamp is garbled (device clock lost on low power).</summary>
        public static int GetPacket(ref BarCodeDataPacket packet, int index)
        {
            if (!open) return -1;
            var f = Scans[index].Split(';');
            packet = new BarCodeDataPacket { strBarData = f[1], strId = f[2] };
            packet.dtTimestamp = DateTime.ParseExact(f[0], "dd.MM.yyyy HH:mm:ss", CultureInfo.GetCultureInfo("de-DE"));
            return f[1].Length;
        }

        public static int ReadRawData(byte[] buffer, int length)
        {
            if (!open) return -1;
            var raw = Encoding.ASCII.GetBytes(string.Join("\r\n", Scans));
            Array.Copy(raw, buffer, Math.Min(raw.Length, Math.Min(length, buffer.Length)));
            return raw.Length;
        }

        public static int GetDeviceId(ref string id) { if (!open) return -1; id = DeviceId; return 0; }

        public static int GetDllVersion(StringBuilder version, int maxLength) { version.Append("stand-in 1.0"); return 0; }

        public static int GetSwVersion(StringBuilder version, int maxLength) => Device(() => { version.Append(SwVersion); return 0; });

        public static int GetParam(int param, byte[] value, int maxLength) => Device(() =>
        {
            if (!Params.TryGetValue(param, out var v)) return -2;
            Array.Copy(v, value, Math.Min(v.Length, maxLength));
            return 0;
        });

        public static int SetParam(int param, byte[] value, int length) => Device(() => { Params[param] = value.Take(length).ToArray(); return 0; });

        public static int SetDefaults() => Device(() => { Params.Clear(); return 0; });

        public static int GetTime(ref DateTime time) { if (!open) return -1; time = DateTime.Now + ClockOffset; return 0; }

        public static int SetTime(DateTime time) => Device(() => { ClockOffset = time - DateTime.Now; return 0; });

        /// <summary>Calls back whenever the device holds more scans than at the last look.</summary>
        public static int StartPolling(csp2CallBackFunction callback) => Device(() =>
        {
            int seen = Scans.Count;
            poller = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        Thread.Sleep(100);
                        if (Scans.Count > seen) callback();
                        seen = Scans.Count;
                    }
                }
                catch (ThreadInterruptedException) { }
            }) { IsBackground = true };
            poller.Start();
            return 0;
        });

        public static int StopPolling() { poller?.Interrupt(); poller = null; return 0; }
    }
}
