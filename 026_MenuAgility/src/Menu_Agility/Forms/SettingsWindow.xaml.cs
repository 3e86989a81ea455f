/*
 * Edits the menu settings and a list of per-automation automatic-login credentials. Settings are
 * read from the shared MenuSettings object when the window opens. On save, part of them is written
 * to the executable's appSettings and all of them are copied back into that shared object. A
 * credential is first checked with a real login, then joined with semicolons, encrypted as one
 * line and appended to login.agt in the base directory. The grid, the delete action and the
 * duplicate check each re-read and decrypt that file line by line.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using AgilityFramework;
using AgilityLog;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using AgilityTransversal.Windows;
using Menu_Agility.Utility;

namespace Menu_Agility.Forms
{
    /// <summary>
    /// Lógica de interacción para SettingsWindow.xaml
    /// </summary>
    public partial class SettingsWindow : Window
    {
        #region Fields
        /// <summary>
        /// Opened only in SaveParamsOnClick; SaveConfigurationParam writes into it, so the file
        /// must be opened before any parameter is saved.
        /// </summary>
        private Configuration config;
        /// <summary>
        /// File paths are built by plain concatenation with "login.agt", so this value must end
        /// with a directory separator.
        /// </summary>
        private readonly string currentDirectory = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// Holds a reference to the shared MenuSettings captured at construction; saving changes
        /// this object and then assigns it back.
        /// </summary>
        private AgilityDataManagement.Models.MenuAgility.MenuSettings menuSettings = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings;
        #endregion
        #region Constructor
        public SettingsWindow(AgilityConnection connection, List<string> autosName = null)
        {
            InitializeComponent();
            // When the list is null, the combo box keeps whatever items it already has.
            if (autosName != null) CbAutomation.ItemsSource = autosName;
            ControlRoomLogin.ValidateControlRoomLogin(connection.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection.IsConnected, connection, connection.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection);
            // Falls back to the machine name when the user's domain name is blank.
            TxtDomain.Text = string.IsNullOrWhiteSpace(Environment.UserDomainName) ? Environment.MachineName : Environment.UserDomainName;
            LoadConfiguration();
            GetEnabledLogins();
        }
        #endregion

        #region Methods
       
        /// <summary>
        /// Each control goes through a null-conditional read. With no MenuSettings, UseProxy and
        /// AutomaticUpdate default to checked, text boxes to empty and the other checkboxes to
        /// unchecked. An exception is only logged, so controls not yet set keep their XAML
        /// defaults.
        /// </summary>
        private void LoadConfiguration()
        {
            try
            {
                Log.LogEvent("LoadConfiguration", "ConfigurationManager", "Loading Configuration Manager settings");
                ChkUseProxy.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseProxy ?? true;
                ChkAutomaticUpdate.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.AutomaticUpdate ?? true;
                TxtProxyServer.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.ProxyServer ?? string.Empty;
                TxtInstances.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.Instances ?? string.Empty;
                TxtMqttServer.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.MqttServer ?? string.Empty;
                TimeScheduleUpdate.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.ScheduleUpdate ?? string.Empty;
                ChkMultiInstance.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.MultiInstance ?? false;
                ChkUseMosquitto.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseMosquitto ?? false;
                ChkUseTitleValidator.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseTitleValidator ?? false;
            }
            catch (Exception e)
            {
                Log.StaticError("SettingsWindow", "LoadConfiguration", e.Message);
            }
        }

        /// <summary>
        /// Returns false only for text that parses as false. For example, "False" gives false,
        /// while "", "abc" and "true" all give true.
        /// </summary>
        private bool GetBoolean(string setting)
        {
            if (string.IsNullOrWhiteSpace(setting)) return true;
            return !bool.TryParse(setting, out var result) || result;
        }

        /// <summary>
        /// Only six keys go to appSettings; MultiInstance, UseMosquitto and UseTitleValidator are
        /// kept only in the shared MenuSettings. "Instance" is saved encrypted, while
        /// MenuSettings.Instances receives the plain text.
        /// </summary>
        private void SaveParamsOnClick(object sender, RoutedEventArgs e)
        {
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);

            SaveConfigurationParam("UseProxy", (ChkUseProxy.IsChecked == true).ToString());
            SaveConfigurationParam("ProxyServer", TxtProxyServer.Text);
            SaveConfigurationParam("ScheduleUpdate", GetScheduleUpate());
            SaveConfigurationParam("Instance", GetInstances());
            SaveConfigurationParam("AutomaticUpdate", (ChkAutomaticUpdate.IsChecked == true).ToString());
            SaveConfigurationParam("MqttServer", TxtMqttServer.Text);

            menuSettings.AutomaticUpdate = ChkAutomaticUpdate.IsChecked == true;
            menuSettings.ProxyServer = TxtProxyServer.Text;
            menuSettings.ScheduleUpdate = GetScheduleUpate();
            menuSettings.Instances = TxtInstances.Text;
            menuSettings.UseProxy = ChkUseProxy.IsChecked == true;
            menuSettings.MqttServer = TxtMqttServer.Text;
            menuSettings.MultiInstance = ChkMultiInstance.IsChecked == true;
            menuSettings.UseMosquitto = ChkUseMosquitto.IsChecked == true;
            menuSettings.UseTitleValidator = ChkUseTitleValidator.IsChecked == true;

            MenuConstants.DataManagement.AgilityConfiguration.MenuSettings = menuSettings;
            // Modified mode writes only the changed settings. RefreshSection makes later
            // ConfigurationManager.AppSettings reads see the new values.
            config.Save(ConfigurationSaveMode.Modified);
            ConfigurationManager.RefreshSection("appSettings");

            Log.LogEvent("SaveConfiguration", "ConfigurationManager", "Configuration Manager settings saved successfully");


            MessageBox.Show("Configuración agregada exitosamente, Por favor reinicie Menu Agility", "Agility Información", MessageBoxButton.OK, MessageBoxImage.Asterisk);
        }

        /// <summary>
        /// The existence check reads the runtime ConfigurationManager.AppSettings view, while
        /// writes go to the opened config. A key missing from the runtime view is added; an
        /// existing one is overwritten.
        /// </summary>
        private void SaveConfigurationParam(string key, string value)
        {
            if (ConfigurationManager.AppSettings[key] == null)
            {
                config.AppSettings.Settings.Add(key, value);
            }
            else
            {
                config.AppSettings.Settings[key].Value = value;
            }
        }

        private string GetScheduleUpate()
        {
            // Returns "" when the text is blank, when invalid text is allowed, or when parsing
            // under the current culture fails. Otherwise it returns 24-hour HH:mm; for example,
            // "2:30 PM" under a culture that accepts it gives "14:30".
            if (string.IsNullOrWhiteSpace(TimeScheduleUpdate.Text) || TimeScheduleUpdate.IsInvalidTextAllowed ||
                !DateTime.TryParse(TimeScheduleUpdate.Text,
                    CultureInfo.CurrentCulture,
                    DateTimeStyles.AllowWhiteSpaces |
                    DateTimeStyles.AssumeLocal, out var result)) return "";
            return result.ToString("HH:mm");
        }
        private string GetInstances()
        {
            // Blank input is stored as "" so nothing is encrypted; any other input goes through
            // MenuAgilityEncryption.
            return string.IsNullOrWhiteSpace(TxtInstances.Text) ? "" : MenuAgilityEncryption.Encrypt(TxtInstances.Text, "");

        }


        private void Add_OnClick(object sender, RoutedEventArgs e)
        {
            //Creo String de credenciales con sus valores concatenados por punto y coma ';' 
            //Lleva el formato Usuario;Dominio;Contraseña;Automatización
            //los nombre de las automatizaciones no deben llevar un punto y coma
            if (!ValidateLoginInfo()) return;
            // Rejects a second entry for the same automation name; otherwise the record is
            // appended after a successful live login.
            if (ExistLoginAuto(CbAutomation.Text))
            {
                MessageBox.Show("Esta automatización ya contiene un registro de Inicio de sesión automático", "Agility Error",
                    MessageBoxButton.OK, MessageBoxImage.Error);
            }
            else
            {
                //Capturo el texto encryptado que se guardará en el archivo de configuración login.agt
                var encryptedText = LoginEncryption.Encrypt(TxtUsername.Text + ";" + TxtDomain.Text + ";" +
                                                   PwdPassword.Password + ";" + CbAutomation.Text);
                //Lo añado junto a un salto de línea al archivo login.agt
                File.AppendAllText(currentDirectory + "login.agt", encryptedText + Environment.NewLine);
                //Obtengo el resultado actual del grilla
                GetEnabledLogins();
                //Limpio los campos
                TxtUsername.Clear();
                PwdPassword.Clear();
                // Setting SelectedIndex to -1 clears the automation choice for the next entry.
                CbAutomation.SelectedIndex = -1;
                MessageBox.Show("Registro agregado exitosamente", "Agility Información", MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void Test_OnClick(object sender, RoutedEventArgs e)
        {
            // ValidateLoginInfo already shows its own failure messages, so only success needs
            // reporting here.
            if (ValidateLoginInfo())
            {
                MessageBox.Show("Inicio de sesión Exitoso", "Agility Información", MessageBoxButton.OK,
                    MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// All four fields are required before any login attempt. Win32Exception is caught before
        /// the general handler so its error code can be shown; other exceptions are shown and also
        /// logged. Returns true only when Auth.LoginUser succeeds.
        /// </summary>
        private bool ValidateLoginInfo()
        {
            try
            {
                if (string.IsNullOrWhiteSpace(TxtUsername.Text) || string.IsNullOrWhiteSpace(TxtDomain.Text) || string.IsNullOrWhiteSpace(CbAutomation.Text) || string.IsNullOrWhiteSpace(PwdPassword.Password))
                {
                    MessageBox.Show("Diligencie todos los campos", "Agility Error", MessageBoxButton.OK, MessageBoxImage.Error);
                    return false;
                }

                if (Auth.LoginUser(TxtUsername.Text, PwdPassword.Password, TxtDomain.Text)) return true;
                MessageBox.Show("Inicio de sesión fallido", "Agility Error", MessageBoxButton.OK,
                       MessageBoxImage.Error);
                return false;
            }
            catch (Win32Exception w32E)
            {
                MessageBox.Show($"Inicio de sesión fallido: Código de error: {w32E.ErrorCode}." +
                                $"{Environment.NewLine}{w32E.Message} ", "Agility Error", MessageBoxButton.OK,
                    MessageBoxImage.Error);
                return false;
            }
            catch (Exception e)
            {
                MessageBox.Show("Error inesperado: " + e.Message + " ", "Agility Error", MessageBoxButton.OK,
                    MessageBoxImage.Error);
                Log.StaticError("SettingsWindow", "Validating Login", e.Message);
                return false;
            }
        }

        /// <summary>
        /// Grid row type: it holds only the automation name and user, so passwords are never
        /// displayed.
        /// </summary>
        struct EnabledLogin
        {
            public string Name { get; set; }
            public string Username { get; set; }
        }
        /// <summary>
        /// Clearing ItemsSource first makes the grid rebind to the new list. A missing file yields
        /// an empty grid. If any line fails to decrypt, the whole load stops and is logged, and the
        /// grid stays unbound.
        /// </summary>
        private void GetEnabledLogins()
        {
            try
            {
                LoginAutosDataGrid.ItemsSource = null;
                List<EnabledLogin> myEnabledLogin = new List<EnabledLogin>();
                if (File.Exists(currentDirectory + "login.agt"))
                {
                    //LA cadena almacenada en login.agt tiene el formato Usuario;Dominio;Contraseña;NombreAutomatizacion
                        foreach (var line in File.ReadAllLines(currentDirectory + "login.agt"))
                        {
                            if (string.IsNullOrWhiteSpace(line)) continue;
                            //Desciframos el texto y lo separamos por ';'
                            var fields = LoginEncryption.Decrypt(line).Split(';');
                            //El nombre de la automatizacion esta en la ultima posición
                            var automatizacion = fields.Last();
                            //El usuario está en el primer indice
                            var user = fields.First();
                            //creamos un nuevo registro que despliega la información de la automatizacion y su usuario
                            myEnabledLogin.Add(new EnabledLogin() { Name = automatizacion,  Username = user });
                        }
                }
                LoginAutosDataGrid.ItemsSource = myEnabledLogin;
            }
            catch (Exception e)
            {

                Log.StaticError("SettingsWindow", "GetEnabledLogins", e.Message);
            }
        }

        private void DeleteRow_OnClick(object sender, RoutedEventArgs e)
        {
            try
            {
                // With no row selected, unboxing a null SelectedItem throws; the catch below only
                // logs it, and nothing is deleted.
                var selectedEnabledLogin = (EnabledLogin)LoginAutosDataGrid.SelectedItem;
                // Only Yes continues; No and Cancel both leave the file unchanged.
                if (MessageBox.Show("¿Está seguro que desea eliminar la información de inicio de sesión automático para la automatización \"" + selectedEnabledLogin.Name + "\" ?",
                        "Agility Información", MessageBoxButton.YesNoCancel,
                        MessageBoxImage.Information) != MessageBoxResult.Yes) return;

                // Keeps every line whose automation differs from the selected one, so all matching
                // lines are removed and blank lines are dropped.
                List<string> newConfiFile = new List<string>();
                foreach (var line in File.ReadAllLines(currentDirectory + "login.agt"))
                {
                    if (string.IsNullOrWhiteSpace(line)) continue;
                    //Desciframos el texto y lo separamos por ';'
                    var fields = LoginEncryption.Decrypt(line).Split(';');
                    //El nombre de la automatizacion esta en la ultima posición
                    var automatizacion = fields.Last();
                    if (automatizacion != selectedEnabledLogin.Name)
                        newConfiFile.Add(line);
                }
                // Overwrites the whole file with the kept lines.
                File.WriteAllLines(currentDirectory + "login.agt", newConfiFile);
                MessageBox.Show("Registro eliminado exitosamente", "Agility Información", MessageBoxButton.OK,
                        MessageBoxImage.Information);
                GetEnabledLogins();
            }
            catch (Exception exception)
            {
                Log.StaticError("Delete Login", "On Delete", exception.Message);
            }
        }


        /// <summary>
        /// Returns false when the file does not exist. Names are compared with ==, which is
        /// case-sensitive, so "Bot" and "bot" count as different automations.
        /// </summary>
        private bool ExistLoginAuto(string automationName)
        {
            if (!File.Exists(currentDirectory + "login.agt")) return false;
            //Leemos el archivo
            foreach (var line in File.ReadAllLines(currentDirectory + "login.agt"))
            {
                if (string.IsNullOrWhiteSpace(line)) continue;
                //Desciframos el texto y lo separamos por ';'
                var fields = LoginEncryption.Decrypt(line).Split(';');
                //El nombre de la automatizacion esta en la ultima posición
                var automatizacion = fields.Last();
                if (automationName == automatizacion) return true;
            }

            return false;

        }
        #endregion
    }
}
