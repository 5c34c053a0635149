// Stand-in for a serial cable with a device at its far end: a pseudo terminal whose slave is
// linked as "COM<n>" into the working folder (where Mono's SerialPort opens a port named "COMn"),
// while the device stand-in reads and writes the master side. Two Mono gaps are bridged here:
// a pty has no DTR/RTS lines (SerialPort.Open fails with "Inappropriate ioctl for device"), and
// Mono never raises SerialPort.DataReceived (PumpEvents raises it as data waits).
using System;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace SerialLine
{
    public class SerialLine : IDisposable
    {
        [DllImport("libc")] static extern int openpty(out int master, out int slave, IntPtr name, IntPtr termp, IntPtr winp);
        [DllImport("libc")] static extern IntPtr ptsname(int fd);
        [DllImport("libc")] static extern int tcgetattr(int fd, byte[] t);
        [DllImport("libc")] static extern void cfmakeraw(byte[] t);
        [DllImport("libc")] static extern int tcsetattr(int fd, int when, byte[] t);
        [DllImport("libc")] static extern int symlink(string target, string link);
        [DllImport("libc")] static extern int read(int fd, byte[] buf, IntPtr n);
        [DllImport("libc")] static extern int write(int fd, byte[] buf, IntPtr n);
        [DllImport("libc")] static extern int close(int fd);
        [DllImport("__Internal")] static extern void mono_dllmap_insert(IntPtr image, string dll, string func, string tdll, string tfunc);

        static SerialLine()
        {
            // Setting a modem line then answers like isatty (1 for the pty) instead of failing.
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "set_signal", "libc.so.6", "isatty");
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", null, "libMonoPosixHelper.so", null);
        }

        private readonly int master, slave;
        private readonly string link;
        private volatile bool closed;

        public SerialLine(int comPort)
        {
            openpty(out master, out slave, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
            var t = new byte[256];
            tcgetattr(slave, t); cfmakeraw(t); tcsetattr(slave, 0, t);
            link = Path.Combine(Environment.CurrentDirectory, "COM" + comPort);
            File.Delete(link);
            symlink(Marshal.PtrToStringAnsi(ptsname(master)), link);
        }

        /// <summary>Next byte the driver sent (blocks).</summary>
        public int ReadByte()
        {
            var b = new byte[1];
            while (read(master, b, (IntPtr)1) != 1)
                if (closed) return -1; else Thread.Sleep(20);
            return b[0];
        }

        public void Write(byte[] data) { write(master, data, (IntPtr)data.Length); }

        public void Write(string text) { Write(Encoding.ASCII.GetBytes(text)); }

        /// <summary>Raises DataReceived on every open SerialPort field of owner while bytes wait, until Dispose.</summary>
        public void PumpEvents(object owner)
        {
            var fields = owner.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic).Where(f => f.FieldType == typeof(SerialPort)).ToList();
            var raise = typeof(SerialPort).GetMethod("OnDataReceived", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(SerialDataReceivedEventArgs) }, null);
            var args = Activator.CreateInstance(typeof(SerialDataReceivedEventArgs), BindingFlags.Instance | BindingFlags.NonPublic, null, new object[] { SerialData.Chars }, null);
            new Thread(() =>
            {
                while (!closed)
                {
                    foreach (var f in fields)
                        try
                        {
                            if (f.GetValue(owner) is SerialPort p && p.IsOpen && p.BytesToRead > 0)
                                raise.Invoke(p, new[] { args });
                        }
                        catch (Exception) { } // the port closed meanwhile
                    Thread.Sleep(20);
                }
            }) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            closed = true;
            File.Delete(link);
            close(slave); close(master);
        }
    }
}
