// Stand-in for the data terminal that the CIPHERLAB driver (003) talks to over its serial line:
// answers READ with ACK and one frame per stored record (sequence byte, text, checksum low/high,
// CR; after NAK the same frame again with its right checksum, the next after ACK), then OVER;
// DATADEL#n with ACK while file n holds records, else NOFILE; CIPHER, checked lines and OVER as an
// upload into Received. The baud command (07 xx 51) is skipped.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

namespace ClabDevice
{
    public class ClabDevice
    {
        private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
        private readonly SerialLine.SerialLine line;

        /// <summary>Records of the device's one data file, sent on READ.</summary>
        public List<string> Records = new List<string>();
        /// <summary>Records whose frame goes out with a wrong checksum.</summary>
        public HashSet<int> Corrupt = new HashSet<int>();
        /// <summary>Lines of the last upload, and the count of NAKs the driver sent.</summary>
        public List<string> Received = new List<string>();
        public int Naks;

        public ClabDevice(SerialLine.SerialLine line, params string[] records)
        {
            this.line = line;
            Records.AddRange(records);
            new Thread(Run) { IsBackground = true }.Start();
        }

        private string ReadCommand()
        {
            var b = new List<byte>();
            int c;
            while ((c = line.ReadByte()) != 13)
            {
                if (c < 0) return null;
                if (c == 7 && b.Count == 0) { line.ReadByte(); line.ReadByte(); continue; }
                b.Add((byte)c);
            }
            return Latin1.GetString(b.ToArray());
        }

        private static int Sum(IEnumerable<byte> bytes) => bytes.Sum(x => (int)x);

        private static byte Fix(int b) => (byte)(b == 13 ? 14 : b);

        private void Run()
        {
            string cmd;
            while ((cmd = ReadCommand()) != null)
            {
                if (cmd == "READ")
                {
                    line.Write("ACK\r");
                    for (int i = 0; i < Records.Count; i++)
                    {
                        var frame = new List<byte> { (byte)('0' + i % 2) };
                        frame.AddRange(Encoding.ASCII.GetBytes(Records[i]));
                        int sum = Sum(frame);
                        line.Write(frame.Concat(new[] { Fix((sum + (Corrupt.Contains(i) ? 1 : 0)) % 256), Fix(sum / 256), (byte)13 }).ToArray());
                        if (ReadCommand() == "NAK")
                        {
                            Naks++;
                            line.Write(frame.Concat(new[] { Fix(sum % 256), Fix(sum / 256), (byte)13 }).ToArray());
                            ReadCommand();
                        }
                    }
                    line.Write("OVER\r");
                }
                else if (cmd.StartsWith("DATADEL#"))
                {
                    bool hasFile = cmd == "DATADEL#1" && Records.Count > 0;
                    Records.Clear();
                    line.Write(hasFile ? "ACK\r" : "NOFILE\r");
                }
                else if (cmd == "CIPHER")
                {
                    Received.Clear();
                    line.Write("ACK\r");
                    while ((cmd = ReadCommand()) != "OVER")
                    {
                        var b = Latin1.GetBytes(cmd);
                        int sum = Sum(b.Take(b.Length - 2));
                        bool ok = b.Length >= 2 && b[b.Length - 2] == Fix(sum / 256) && b[b.Length - 1] == Fix(sum % 256);
                        if (ok) Received.Add(Encoding.ASCII.GetString(b, 0, b.Length - 2));
                        line.Write(ok ? "ACK\r" : "NAK\r");
                    }
                    line.Write("ACK\r");
                }
                else
                    line.Write("NAK\r");
            }
        }
    }
}
