/*
 * Runs a small SMTP receiver on the loopback address, accepting clients one at a time on a
 * background thread. Each line of the DATA section is stored in Messages, which the test thread
 * reads; Serve and WaitFor lock that list. Dispose stops the listener, which makes the blocked
 * accept throw and ends the thread.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace TestSupport
{
    /// <summary>
    /// A minimal SMTP server on 127.0.0.1 for tests: accepts every message and keeps its raw text
    /// (headers and MIME body). netDumbster is not used because its sessions fail under Mono.
    /// </summary>
    public sealed class SmtpSink : IDisposable
    {
        private readonly TcpListener listener;
        private readonly Thread thread;
        public readonly List<string> Messages = new List<string>();

        public SmtpSink(int port = 25)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            // Set before Start so a new sink can bind port 25 again right after the previous
            // test's sink closed it.
            listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            listener.Start();
            // A background thread does not keep the test process alive.
            thread = new Thread(Run) { IsBackground = true };
            thread.Start();
        }

        private void Run()
        {
            try
            {
                // One client is served to the end before the next is accepted.
                while (true)
                    using (TcpClient client = listener.AcceptTcpClient())
                        Serve(client.GetStream());
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        private void Serve(NetworkStream stream)
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            // SMTP replies end in CRLF, and AutoFlush sends each reply as soon as it is written.
            var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
            writer.WriteLine("220 sink");
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                string cmd = line.ToUpperInvariant();
                if (cmd.StartsWith("DATA"))
                {
                    writer.WriteLine("354 go on");
                    var data = new StringBuilder();
                    while ((line = reader.ReadLine()) != null && line != ".")
                        data.AppendLine(line.StartsWith("..") ? line.Substring(1) : line);
                    lock (Messages) Messages.Add(data.ToString());
                    writer.WriteLine("250 queued");
                }
                else if (cmd.StartsWith("QUIT"))
                {
                    writer.WriteLine("221 bye");
                    return;
                }
                else writer.WriteLine("250 ok");
            }
        }

        /// <summary>Waits up to five seconds for the given number of messages.</summary>
        public bool WaitFor(int count)
        {
            // 100 checks 50 ms apart give the five-second limit.
            for (int i = 0; i < 100; i++)
            {
                lock (Messages) if (Messages.Count >= count) return true;
                Thread.Sleep(50);
            }
            return false;
        }

        public void Dispose() => listener.Stop();
    }
}
