using System;
using System.IO;
using System.Text;
using AgilityDataManagement.Models;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using Newtonsoft.Json;

namespace AgilityDataManagement
{
    /// <summary>
    /// Entrega los métodos para gestionar la configuración del agente.
    /// </summary>
    public class DataManagement
    {
        /// <summary>
        /// Dirección física del archivo de configuración inicia por archivo .CFG.
        /// </summary>
        // ReSharper disable once InconsistentNaming
        public readonly string ConfigurationPath = $@"{AppDomain.CurrentDomain.BaseDirectory}AgilityConfiguration.CFG";

        /// <summary>
        /// Entrega la configuración publica para la gestión con el Servidor Agility.
        /// </summary>
        public AgilityConfiguration AgilityConfiguration = new AgilityConfiguration();

        /// <summary>
        /// Constructor de la clase que carga la información de la ruta de configuración basica.
        /// </summary>
        /// <param name="path">Dirección de archivo de carga.</param>
        public DataManagement(string path = "")
        {
            if (!string.IsNullOrWhiteSpace(path)) ConfigurationPath = path;

            AgilityConfiguration.OnAddConfiguration += AgilityConfigurationOnAddConfiguration;

            LoadConfiguration();
        }

        private void AgilityConfigurationOnAddConfiguration(object sender, EventArgs e)
        {
            SaveToConfigurationFile();
        }

        /// <summary>
        /// Entrega las acciones para guardar en el archivo de configuración Encriptado.
        /// </summary>
        public bool SaveToConfigurationFile()
        {
            try
            {
                if (AgilityConfiguration == null) return false;

                if (!Directory.Exists(Path.GetDirectoryName(ConfigurationPath)))
                    Directory.CreateDirectory(Path.GetDirectoryName(ConfigurationPath));

                var json = JsonConvert.SerializeObject(AgilityConfiguration);

                var fileEncrypt = InternalEncryption.Encrypt(json);

                File.WriteAllText(ConfigurationPath, fileEncrypt, Encoding.UTF8);

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private void LoadConfiguration()
        {
            try
            {
                if (!File.Exists(ConfigurationPath)) return;

                var fileEncrypt = File.ReadAllText(ConfigurationPath, Encoding.UTF8);

                var jsonDecrypt = InternalEncryption.Decrypt(fileEncrypt);

                AgilityConfiguration = JsonConvert.DeserializeObject<AgilityConfiguration>(jsonDecrypt);

                AgilityConfiguration.OnAddConfiguration += AgilityConfigurationOnAddConfiguration;
            }
            catch (Exception)
            {
                AgilityConfiguration = new AgilityConfiguration();

                AgilityConfiguration.OnAddConfiguration += AgilityConfigurationOnAddConfiguration;
            }
        }

        /// <summary>
        /// Entrega los métodos para refrescar la lectura del archivo de configuración en caso de que el agente actualice la información.
        /// </summary>
        public void Refresh()
        {
            LoadConfiguration();
        }
    }
}
