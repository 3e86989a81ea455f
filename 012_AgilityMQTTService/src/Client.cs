/*
 * Wraps an M2Mqtt client that connects while it is being constructed, subscribes to the given
 * topics, and raises each received publish as an AgilityBroadcast event. With SSL, the CA and
 * client certificates are read from resources embedded in this assembly, and the client connects
 * on port 8883 over TLS 1.2; without SSL it connects in plain text on port 1883. It first tries to
 * connect with protocol 3.1, and if that fails with a communication error it retries with 3.1.1
 * and a different user. Incoming payloads are decoded as UTF-8 JSON and passed to the
 * OnIncomingBroadcast subscribers.
 */
using AgilityLog;
using Newtonsoft.Json;
using System;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using uPLibrary.Networking.M2Mqtt;
using uPLibrary.Networking.M2Mqtt.Exceptions;
using uPLibrary.Networking.M2Mqtt.Messages;

namespace AgilityMQTTService
{
    public class Client
    {
        protected MqttClient MqttClient;
        protected string ClientId;
        public EventHandler<AgilityBroadcast> OnIncomingBroadcast;

        public Client(string clientId,
            AgilityBroadcastSubscription[] channels,
            bool useSSL = true,
            string ipAddress = "manager.example"
            )
        {
            // If a resource name does not match an embedded resource, GetManifestResourceStream
            // returns null and the Length access below throws.
            if (useSSL)
            {
                //Called for TLS and SSL protocols, it has to be initialized
                var caStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("AgilityMQTTService.Security.ca.crt");
                var clientCertStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("AgilityMQTTService.Security.Client.pfx");
                byte[] caBytes = new byte[caStream.Length];
                byte[] clientCertBytes = new byte[clientCertStream.Length];
                caStream.Read(caBytes, 0, caBytes.Length);
                clientCertStream.Read(clientCertBytes, 0, clientCertBytes.Length);
                var caCert = new X509Certificate(caBytes);
                var clientCert = new X509Certificate2(clientCertBytes);
                MqttClient = new MqttClient(ipAddress, 8883, true
                    , caCert, clientCert, MqttSslProtocols.TLSv1_2);
            }
            else
            {
                MqttClient = new MqttClient(ipAddress, 1883, false, null, null, MqttSslProtocols.None);
            }
            ClientId = clientId;
            try
            {
                MqttClient.ProtocolVersion = MqttProtocolVersion.Version_3_1;
                MqttClient.Connect(ClientId, "AgilityBroadcast", "<MQTT_PASSWORD>");
            }
            catch (MqttCommunicationException ex)
            {
                Log.StaticError("AgilityBroadcast",
                    "Connect", "MqttCommunicationException " + ex.Message, "");
                Log.StaticError("AgilityBroadcast",
                    "Connect", "MqttCommunicationException " + ex, "");
                try
                {

                    // The retry uses the same client object with protocol 3.1.1 and different
                    // credentials; if it also fails, the error is logged and the second exception
                    // propagates out of the constructor.
                    MqttClient.ProtocolVersion = MqttProtocolVersion.Version_3_1_1;
                    MqttClient.Connect(ClientId, "AgilityBroadcastOwner", "<MQTT_OWNER_PASSWORD>");
                }
                catch (MqttCommunicationException ex2)
                {
                    Log.StaticError("AgilityBroadcast", "Connect", ex2.Message, "");
                    throw;
                }
            }

            // A null or empty channels array leaves the client connected but subscribed to
            // nothing; each topic is subscribed in its own call with its own QoS.
            if (channels != null && channels.Any())
            {
                foreach (AgilityBroadcastSubscription channel in channels)
                {
                    MqttClient.Subscribe(new string[] { channel.Topic }, new byte[] { channel.QoSLevel });
                }
            }
            //Add event handlers.
            MqttClient.MqttMsgPublishReceived += MqttClient_MqttMsgPublishReceived;
        }

        private void RaiseIncomingBroadcast(AgilityBroadcast message)
        {
            // Copying the delegate to a local before the null check means an unsubscribe on
            // another thread between the check and the call cannot cause a NullReferenceException.
            EventHandler<AgilityBroadcast> handler = OnIncomingBroadcast;
            if (handler != null)
            {
                handler(this, message);
            }
        }

        private void MqttClient_MqttMsgPublishReceived(object sender, MqttMsgPublishEventArgs e)
        {
            try
            { 
                // The payload must be UTF-8 JSON matching AgilityBroadcast. Any failure is logged
                // and the message dropped, since this runs on the library's receiving thread.
                string message = Encoding.UTF8.GetString(e.Message);
                // A payload consisting of the JSON literal null deserializes to null, and that
                // null is still passed on to the handlers.
                AgilityBroadcast broadcast = Newtonsoft.Json.JsonConvert.DeserializeObject<AgilityBroadcast>(message);
                RaiseIncomingBroadcast(broadcast);
            }
            catch (Exception ex)
            {                
                // Exceptions thrown by OnIncomingBroadcast handlers also land here, so they are
                // logged instead of reaching the library.
                Log.StaticError("AgilityBroadcast", "MqttMsgPublishReceived", ex.ToString(), "");
            }
        }
        public void Disconnect() => MqttClient.Disconnect();
    }
}
