using AgilityFramework.Automation;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using Griffin.Net.Protocols.Http;
using Newtonsoft.Json;
using Griffin.Net.Channels;

namespace Menu_Agility.CallRemote
{
    public class AgilityMenuHttpServer : HttpServer
    {
        private const string JsonContentType = "application/json";

        private AutosManager autosManager;
        public event Func<string, string, bool> OnRun;

        public AgilityMenuHttpServer(int port, X509Certificate2 certificate, ref AutosManager autosManager) : base(port, certificate)
        {
            this.autosManager = autosManager;
        }

        internal override void HandleGetRequest(HttpProcessor httpProcessor)
        {
            httpProcessor.SendResponse($"{{ \"result\":\"error\", \"description\":\"use post instead\",\"timestamp\": \"{GetCurrentDateTime()}\" }}");
        }

        internal override void HandlePostRequest(HttpProcessor httpProcessor, HttpRequest inputData)
        {
            try
            {
                //Form.First().Name : obtiene el json en forma de plano
                var json = inputData.Form.First().Name;
                //Formateamos el json para obtner el formato de la clase [JsonRequest]
                var request = JsonConvert.DeserializeObject<JsonRequest>(json);
                var args = "";
                //Obtenemos los argumentos que el usaurio envia por el json segun la altomatizacion.
                request.args.ToList().ForEach(x =>
                {
                    //Generamos un string con los argumentos que espera el método para ejectuar la automatizacion
                    args += $" \"{x.Value?.Replace("\"", "\\\"")}\"";
                });

                if (!OnRun(request.auto, args)) SendFailure(httpProcessor);
                else SendOkay(httpProcessor);
            }
             catch (Exception e)
            {
                SendFailureWithErrorMessage(httpProcessor, e.Message);
            }
        }

        private class JsonRequest
        {
            public string auto;
            public Dictionary<string, string> args;
        }

        /// <summary>
        /// Send error responce
        /// </summary>
        /// <param name="httpProcessor">Client who called</param>
        /// <param name="message">Error message</param>
        private static void SendFailureWithErrorMessage(HttpProcessor httpProcessor, string message)
        {
            WriteLine(httpProcessor, "error", Base64Encode(message));
        }

        private static void SendOkay(HttpProcessor httpProcessor)
        {
            WriteLine(httpProcessor, "ok");
        }

        /// <summary>
        /// Method will send a response back to caller (using PLC)
        /// </summary>
        /// <param name="httpProcessor">Processor (sender)</param>
        private static void SendFailure(HttpProcessor httpProcessor)
        {

            WriteLine(httpProcessor, "error");
        }
        private static void WriteLine(HttpProcessor httpProcessor, string result, string description = null)
        {
            var descr = "";
            if (description != null)
            {
                descr = $",  \"description\": \"{description}\"";
            }
            httpProcessor.SendResponse($"{{ \"result\": \"{result}\"{descr}, \"timestamp\": \"{GetCurrentDateTime()}\"  }}");
        }

        private static string GetCurrentDateTime()
        {
            return DateTime.Now.ToString(CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Helper method for encoding the error description
        /// </summary>
        /// <param name="plainText">Text to be encoded</param>
        /// <returns>Base64 encoded equal to param plainText</returns>
        private static string Base64Encode(string plainText)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(plainText));
        }

        public void StartASync()
        {
            new Thread(Listen).Start();
        }

        public void StopASync()
        {
            new Thread(Stop).Start();
        }
    }
}
