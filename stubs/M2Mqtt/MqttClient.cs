// Stands in for the M2Mqtt library (uPLibrary.Networking.M2Mqtt), which is not served here: a small MQTT 3.1 / 3.1.1
// client over TCP (TLS where asked) with the members 012_AgilityMQTTService calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using uPLibrary.Networking.M2Mqtt.Exceptions;
using uPLibrary.Networking.M2Mqtt.Messages;

namespace uPLibrary.Networking.M2Mqtt
{
    public enum MqttProtocolVersion
    {
        Version_3_1 = 3,
        Version_3_1_1 = 4
    }

    public enum MqttSslProtocols
    {
        None,
        TLSv1_2
    }

    /// <summary>
    /// Connect opens the session (clean, 60 s keep alive) and throws MqttCommunicationException when the broker
    /// cannot be reached, closes the connection or refuses it. A background thread then reads the broker's packets
    /// and raises MqttMsgPublishReceived once for each message (QoS 0, 1 and 2).
    /// </summary>
    public class MqttClient
    {
        public delegate void MqttMsgPublishEventHandler(object sender, MqttMsgPublishEventArgs e);

        private const int KeepAlivePeriod = 60;
        private const int ReplyTimeout = 30000;

        private readonly string brokerHostName;
        private readonly int brokerPort;
        private readonly bool secure;
        private readonly X509Certificate caCert;
        private readonly X509Certificate clientCert;
        private readonly MqttSslProtocols sslProtocol;
        private readonly object sendLock = new object();
        private readonly AutoResetEvent subscribeAcknowledged = new AutoResetEvent(false);
        private readonly HashSet<ushort> receivedExactlyOnce = new HashSet<ushort>();
        private TcpClient tcpClient;
        private Stream stream;
        private Timer keepAliveTimer;
        private ushort lastPacketId;
        private volatile bool closed;

        public event MqttMsgPublishEventHandler MqttMsgPublishReceived;

        public MqttProtocolVersion ProtocolVersion { get; set; } = MqttProtocolVersion.Version_3_1_1;

        public MqttClient(string brokerHostName, int brokerPort, bool secure, X509Certificate caCert, X509Certificate clientCert, MqttSslProtocols sslProtocol)
        {
            this.brokerHostName = brokerHostName;
            this.brokerPort = brokerPort;
            this.secure = secure;
            this.caCert = caCert;
            this.clientCert = clientCert;
            this.sslProtocol = sslProtocol;
        }

        public byte Connect(string clientId, string username, string password)
        {
            try
            {
                tcpClient = new TcpClient(brokerHostName, brokerPort);
                stream = tcpClient.GetStream();
                if (secure)
                {
                    var sslStream = new SslStream(stream, false, ValidateServerCertificate);
                    var clientCertificates = clientCert == null ? null : new X509CertificateCollection(new[] { clientCert });
                    sslStream.AuthenticateAsClient(brokerHostName, clientCertificates, sslProtocol == MqttSslProtocols.TLSv1_2 ? SslProtocols.Tls12 : SslProtocols.None, false);
                    stream = sslStream;
                }
                tcpClient.ReceiveTimeout = ReplyTimeout;
                var body = new MemoryStream();
                WriteString(body, ProtocolVersion == MqttProtocolVersion.Version_3_1 ? "MQIsdp" : "MQTT");
                body.WriteByte((byte)ProtocolVersion);
                body.WriteByte((byte)(0x02 | (username != null ? 0x80 : 0) | (password != null ? 0x40 : 0)));
                WriteUInt16(body, KeepAlivePeriod);
                WriteString(body, clientId);
                if (username != null) WriteString(body, username);
                if (password != null) WriteString(body, password);
                Send(0x10, body);
                byte header;
                byte[] connack = Receive(out header);
                if (header != 0x20 || connack[1] != 0)
                    throw new MqttCommunicationException(new IOException("Connection refused by the broker, return code " + connack[1]));
                tcpClient.ReceiveTimeout = 0;
                keepAliveTimer = new Timer(Ping, null, KeepAlivePeriod * 1000, KeepAlivePeriod * 1000);
                new Thread(ReceiveLoop) { IsBackground = true }.Start();
                return connack[1];
            }
            catch (Exception ex)
            {
                if (tcpClient != null) tcpClient.Close();
                if (ex is MqttCommunicationException) throw;
                throw new MqttCommunicationException(ex);
            }
        }

        public ushort Subscribe(string[] topics, byte[] qosLevels)
        {
            var body = new MemoryStream();
            ushort packetId = ++lastPacketId;
            WriteUInt16(body, packetId);
            for (int index = 0; index < topics.Length; index++)
            {
                WriteString(body, topics[index]);
                body.WriteByte(qosLevels[index]);
            }
            Send(0x82, body);
            if (!subscribeAcknowledged.WaitOne(ReplyTimeout) || closed)
                throw new MqttCommunicationException(new IOException("No subscription acknowledgement from the broker"));
            return packetId;
        }

        public void Disconnect()
        {
            if (keepAliveTimer != null) keepAliveTimer.Dispose();
            Send(0xE0, new MemoryStream());
            tcpClient.Close();
        }

        private void Ping(object state)
        {
            try
            {
                Send(0xC0, new MemoryStream());
            }
            catch (MqttCommunicationException)
            {
                keepAliveTimer.Dispose();
            }
        }

        private void ReceiveLoop()
        {
            try
            {
                while (true)
                {
                    byte header;
                    byte[] packet = Receive(out header);
                    switch (header >> 4)
                    {
                        case 3:
                            OnPublish(header, packet);
                            break;
                        case 6:
                            ushort packetId = (ushort)(packet[0] << 8 | packet[1]);
                            lock (receivedExactlyOnce) receivedExactlyOnce.Remove(packetId);
                            SendPacketId(0x70, packetId);
                            break;
                        case 9:
                            subscribeAcknowledged.Set();
                            break;
                    }
                }
            }
            catch (MqttCommunicationException)
            {
                // The connection was closed, by Disconnect or by the broker.
                closed = true;
                tcpClient.Close();
                subscribeAcknowledged.Set();
            }
        }

        private void OnPublish(byte header, byte[] packet)
        {
            int qosLevel = (header >> 1) & 3;
            int index = 2 + (packet[0] << 8 | packet[1]);
            ushort packetId = 0;
            if (qosLevel > 0)
            {
                packetId = (ushort)(packet[index] << 8 | packet[index + 1]);
                index += 2;
            }
            if (qosLevel == 1) SendPacketId(0x40, packetId);
            if (qosLevel == 2)
            {
                SendPacketId(0x50, packetId);
                lock (receivedExactlyOnce)
                    if (!receivedExactlyOnce.Add(packetId)) return;
            }
            MqttMsgPublishEventHandler handler = MqttMsgPublishReceived;
            if (handler != null) handler(this, new MqttMsgPublishEventArgs(packet.Skip(index).ToArray()));
        }

        private bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors errors)
        {
            if (errors == SslPolicyErrors.None) return true;
            if (errors != SslPolicyErrors.RemoteCertificateChainErrors || caCert == null) return false;
            // The broker's certificate must chain up to the given CA.
            var authority = new X509Certificate2(caCert);
            var caChain = new X509Chain();
            caChain.ChainPolicy.ExtraStore.Add(authority);
            caChain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;
            caChain.ChainPolicy.VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority;
            return caChain.Build(new X509Certificate2(certificate))
                && caChain.ChainElements[caChain.ChainElements.Count - 1].Certificate.RawData.SequenceEqual(authority.RawData);
        }

        private void SendPacketId(byte header, ushort packetId)
        {
            var body = new MemoryStream();
            WriteUInt16(body, packetId);
            Send(header, body);
        }

        private void Send(byte header, MemoryStream body)
        {
            try
            {
                var packet = new MemoryStream();
                packet.WriteByte(header);
                long length = body.Length;
                do
                {
                    byte digit = (byte)(length % 128);
                    length /= 128;
                    packet.WriteByte(length > 0 ? (byte)(digit | 128) : digit);
                } while (length > 0);
                body.WriteTo(packet);
                lock (sendLock)
                {
                    packet.WriteTo(stream);
                    stream.Flush();
                }
            }
            catch (Exception ex)
            {
                throw new MqttCommunicationException(ex);
            }
        }

        private byte[] Receive(out byte header)
        {
            try
            {
                header = ReadByte();
                int length = 0;
                int multiplier = 1;
                byte digit;
                do
                {
                    digit = ReadByte();
                    length += (digit & 127) * multiplier;
                    multiplier *= 128;
                } while ((digit & 128) != 0);
                var packet = new byte[length];
                for (int read = 0; read < length;)
                {
                    int count = stream.Read(packet, read, length - read);
                    if (count == 0) throw new EndOfStreamException();
                    read += count;
                }
                return packet;
            }
            catch (Exception ex)
            {
                throw new MqttCommunicationException(ex);
            }
        }

        private byte ReadByte()
        {
            int value = stream.ReadByte();
            if (value < 0) throw new EndOfStreamException();
            return (byte)value;
        }

        private static void WriteUInt16(MemoryStream body, int value)
        {
            body.WriteByte((byte)(value >> 8));
            body.WriteByte((byte)value);
        }

        private static void WriteString(MemoryStream body, string value)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(value);
            WriteUInt16(body, bytes.Length);
            body.Write(bytes, 0, bytes.Length);
        }
    }
}

namespace uPLibrary.Networking.M2Mqtt.Exceptions
{
    public class MqttCommunicationException : Exception
    {
        public MqttCommunicationException(Exception inner) : base(inner.Message, inner)
        {
        }
    }
}

namespace uPLibrary.Networking.M2Mqtt.Messages
{
    public class MqttMsgPublishEventArgs : EventArgs
    {
        public byte[] Message { get; private set; }

        public MqttMsgPublishEventArgs(byte[] message)
        {
            Message = message;
        }
    }
}
