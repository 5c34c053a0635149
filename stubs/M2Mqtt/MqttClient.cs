// Stand-in for the M2Mqtt MQTT client (not served; MQTTnet is served for net8+ only, not net48): only what the
// OPNLAN driver calls. Speaks MQTT 3.1.1 over TCP to a real broker (port 1883).
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using uPLibrary.Networking.M2Mqtt.Messages;

namespace uPLibrary.Networking.M2Mqtt
{
    public delegate void MqttMsgPublishEventHandler(object sender, MqttMsgPublishEventArgs e);

    public class MqttClient
    {
        const int Timeout = 30000; // ms to wait for the broker's answer
        readonly string host;
        TcpClient tcp;
        Stream stream;
        ushort packetId;
        Timer ping;

        public event MqttMsgPublishEventHandler MqttMsgPublishReceived;

        public MqttClient(string brokerHostName) { host = brokerHostName; }

        /// <summary>cleanSession false: the broker keeps the subscriptions and the messages that arrive meanwhile
        /// for the next connection with this client id. keepAlivePeriod (s): a PINGREQ goes out at this interval.</summary>
        public byte Connect(string clientId, string username, string password, bool cleanSession, ushort keepAlivePeriod)
        {
            tcp = new TcpClient();
            // Connection failures surface here as TimeoutException or IOException, while M2Mqtt
            // wraps errors in connecting to the broker in its MqttConnectionException.
            if (!tcp.ConnectAsync(host, 1883).Wait(Timeout))
                throw new TimeoutException("No answer from the broker " + host + ".");
            stream = tcp.GetStream();
            bool user = !string.IsNullOrEmpty(username), pass = !string.IsNullOrEmpty(password);
            var body = new MemoryStream();
            WriteString(body, "MQTT");
            body.Write(new byte[] { 4, (byte)((cleanSession ? 0x02 : 0) | (user ? 0x80 : 0) | (pass ? 0x40 : 0)),
                (byte)(keepAlivePeriod >> 8), (byte)keepAlivePeriod }, 0, 4);
            WriteString(body, clientId);
            if (user) WriteString(body, username);
            if (pass) WriteString(body, password);
            Send(0x10, body);
            tcp.ReceiveTimeout = Timeout;
            var ack = Read(out _);
            // A refused connection throws in this stub, so the returned code is only ever 0;
            // M2Mqtt instead returns the broker's CONNACK return code and leaves the check to the
            // caller.
            if (ack[1] != 0) throw new IOException("The broker refused the connection (code " + ack[1] + ").");
            tcp.ReceiveTimeout = 0;
            new Thread(Receive) { IsBackground = true }.Start();
            if (keepAlivePeriod > 0)
                ping = new Timer(_ => { try { Send(0xC0, new MemoryStream()); } catch (Exception) { } }, null, keepAlivePeriod * 1000, keepAlivePeriod * 1000);
            return ack[1];
        }

        public ushort Subscribe(string[] topics, byte[] qosLevels)
        {
            if (stream == null) throw new InvalidOperationException("The client is not connected.");
            var body = new MemoryStream();
            packetId++;
            body.Write(new[] { (byte)(packetId >> 8), (byte)packetId }, 0, 2);
            for (int i = 0; i < topics.Length; i++)
            {
                WriteString(body, topics[i]);
                body.WriteByte(qosLevels[i]);
            }
            Send(0x82, body);
            return packetId;
        }

        public void Disconnect()
        {
            ping?.Dispose();
            Send(0xE0, new MemoryStream());
            tcp.Close();
        }

        void Receive()
        {
            try
            {
                while (true)
                {
                    var body = Read(out byte header);
                    if (header >> 4 == 6) // PUBREL -> PUBCOMP
                        Send(0x70, new MemoryStream(body, 0, 2));
                    if (header >> 4 != 3) continue; // only PUBLISH carries messages
                    int qos = (header >> 1) & 3, pos = 2 + (body[0] << 8 | body[1]);
                    string topic = Encoding.UTF8.GetString(body, 2, pos - 2);
                    if (qos > 0)
                    {
                        Send(qos == 1 ? 0x40 : 0x50, new MemoryStream(body, pos, 2)); // PUBACK / PUBREC
                        pos += 2;
                    }
                    var message = new byte[body.Length - pos];
                    Array.Copy(body, pos, message, 0, message.Length);
                    MqttMsgPublishReceived?.Invoke(this, new MqttMsgPublishEventArgs(topic, message));
                }
            }
            catch (Exception) { } // connection closed
        }

        byte[] Read(out byte header)
        {
            header = ReadByte();
            int length = 0;
            for (int shift = 0; ; shift += 7)
            {
                byte b = ReadByte();
                length |= (b & 0x7F) << shift;
                if (b < 0x80) break;
            }
            var body = new byte[length];
            for (int n = 0; n < length;)
            {
                int r = stream.Read(body, n, length - n);
                if (r <= 0) throw new IOException("The broker closed the connection.");
                n += r;
            }
            return body;
        }

        byte ReadByte()
        {
            int b = stream.ReadByte();
            if (b < 0) throw new IOException("The broker closed the connection.");
            return (byte)b;
        }

        void Send(int header, MemoryStream body)
        {
            var packet = new MemoryStream();
            packet.WriteByte((byte)header);
            long length = body.Length;
            do
            {
                byte b = (byte)(length & 0x7F);
                length >>= 7;
                packet.WriteByte(length > 0 ? (byte)(b | 0x80) : b);
            } while (length > 0);
            body.WriteTo(packet);
            lock (this) packet.WriteTo(stream);
        }

        static void WriteString(Stream s, string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text);
            s.WriteByte((byte)(bytes.Length >> 8));
            s.WriteByte((byte)bytes.Length);
            s.Write(bytes, 0, bytes.Length);
        }
    }
}
