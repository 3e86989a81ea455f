/*
 * Edits the menu settings and keeps an encrypted list of stored logins. On opening, the form is
 * filled from the shared MenuSettings object and from User.dll in the application folder, and
 * saving copies the controls back into that object. Each stored login is one encrypted line
 * 'username;domain;password;name'. A line is appended only after a successful credential check,
 * listed by its first and last fields, and removed by rewriting the file without the lines whose
 * name matches. Every reader of the file skips blank lines and splits the decrypted text on ';'.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using AgilityFramework;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using AgilityTransversal.Windows;
using Application = System.Windows.Application;
using AgilityDataManagement.Models.MenuAgility;
using AgilityLog;
using ModalMessageBox = System.Windows.MessageBox;
using Menu_Agility;

namespace Agility.Desktop
{
    /// <summary>
    ///     Lógica de interacción para SettingsWindow.xaml
    /// </summary>
    public sealed partial class SettingsWindow : Window
    {
        /// <summary>
        /// Folder of User.dll; every read and write of the login file builds its path from this.
        /// </summary>
        private readonly string _baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// Read once when the window is built. Save_Click writes into this same object and assigns
        /// it back, so it must not be null by then.
        /// </summary>
        private MenuSettings _settings = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings;

        public SettingsWindow(AgilityConnection agilityApi, List<string> instances = null)
        {
            InitializeComponent();
            if (instances != null)
                UserComboBox.ItemsSource = instances;
            ControlRoomPanel.ValidateControlRoomLogin(agilityApi.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection.IsConnected,
            agilityApi, agilityApi.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection);
            // Defaults the domain to the user's domain name, or to the machine name when that is
            // blank.
            DomainBox.Text = string.IsNullOrWhiteSpace(Environment.UserDomainName) ? Environment.MachineName : Environment.UserDomainName;
            // The controls are filled before the login grid, and each step catches and logs its
            // own errors.
            LoadToLogin();
            LoadTheData();
        }

        /// <summary>
        ///     Cargar Para el Primer Login
        /// </summary>
        private void LoadToLogin()
        {
            try
            {
                Log.LogEvent("Settings", "LoadToLogin", "Se creo Nuevo Login", Log.LogSeverity.Information, string.Empty);
                // When MenuSettings is null each control gets a default: proxy and automatic
                // update checked, text boxes empty, and the other check boxes cleared.
                ProxyCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseProxy ?? true;
                AutoUpdateCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.AutomaticUpdate ?? true;
                ProxyServerBox.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.ProxyServer ?? string.Empty;
                InstancesBox.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.Instances ?? string.Empty;
                RecorderPathBox.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.PathScreenRecorder ?? string.Empty;
                SocketServerBox.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.SocketServer ?? string.Empty;
                ScheduleTimePicker.Text = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.ScheduleUpdate ?? string.Empty;
                MultiInstanceCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.MultiInstance ?? false;
                UseSocketCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseSocket ?? false;
                TitleValidatorCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseTitleValidator ?? false;
                MonitorCheckBox.IsChecked = MenuConstants.DataManagement.AgilityConfiguration.MenuSettings?.UseMonitor ?? false;
            }
            catch (Exception ex)
            {
                // Any exception is only logged, and controls filled before it keep their values.
                Log.StaticError("LoadTheData", "Settings", ex.Message, string.Empty);
            }

        }

        /// <summary>
        ///     Guardar los Datos del Configurador
        /// </summary>
        private void Save_Click(object sender, RoutedEventArgs e)
        {
            // IsChecked is null for an indeterminate box, which is saved as false.
            _settings.AutomaticUpdate = AutoUpdateCheckBox.IsChecked != null && Convert.ToBoolean(AutoUpdateCheckBox.IsChecked);
            _settings.ProxyServer = ProxyServerBox.Text;
            // Stores a normalised HH:mm time or an empty string; see ValidateScheduleDate.
            _settings.ScheduleUpdate = ValidateScheduleDate();
            _settings.Instances = InstancesBox.Text;
            _settings.PathScreenRecorder = RecorderPathBox.Text;
            _settings.UseProxy = ProxyCheckBox.IsChecked != null && Convert.ToBoolean(ProxyCheckBox.IsChecked);
            _settings.SocketServer = SocketServerBox.Text;
            _settings.MultiInstance = MultiInstanceCheckBox.IsChecked != null && Convert.ToBoolean(MultiInstanceCheckBox.IsChecked);
            _settings.UseSocket = UseSocketCheckBox.IsChecked != null && Convert.ToBoolean(UseSocketCheckBox.IsChecked);
            _settings.UseTitleValidator = TitleValidatorCheckBox.IsChecked != null && Convert.ToBoolean(TitleValidatorCheckBox.IsChecked);
            _settings.UseMonitor = MonitorCheckBox.IsChecked != null && Convert.ToBoolean(MonitorCheckBox.IsChecked);
            // Only the shared configuration object is updated; nothing in this method writes it to
            // disk.
            MenuConstants.DataManagement.AgilityConfiguration.MenuSettings = _settings;
            Log.LogEvent("Settings", "Settings", "Los datos fueron salvados correctamente", Log.LogSeverity.Information, string.Empty);
            ModalMessageBox.Show("Los datos se guardaron correctamente ...", "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Information);

        }
        private string ValidateScheduleDate()
        {
            // Returns an empty string when the text is blank, when the picker's
            // IsInvalidTextAllowed is set, or when parsing with the current culture fails.
            if (string.IsNullOrWhiteSpace(ScheduleTimePicker.Text) || ScheduleTimePicker.IsInvalidTextAllowed
                || !DateTime.TryParse(ScheduleTimePicker.Text, System.Globalization.CultureInfo.CurrentCulture
                        , System.Globalization.DateTimeStyles.AllowWhiteSpaces | System.Globalization.DateTimeStyles.AssumeLocal, out var dateTime))
            {
                return string.Empty;
            }
            // Keeps only the 24-hour time: '7:30 PM' under an en-US culture becomes '19:30'.
            return dateTime.ToString("HH:mm");
        }
        /// <summary>
        ///     Guardar los datos de usuario para el login
        /// </summary>
        private void Add_User(object sender, RoutedEventArgs e)
        {
            // Nothing is stored unless Login accepts the four fields and the credentials.
            if (!Login())
                return;
            // Duplicates are detected by the name, the last field of each line, not by the
            // username.
            if (UserExists(UserComboBox.Text))
            {
                ModalMessageBox.Show("El Usuario ya se encuentra registrado ...", "Agility Menu", MessageBoxButton.OK,
                    MessageBoxImage.Error);
                return;
            }

            // Field order matters, because readers take the first field as the username and the
            // last as the name. A ';' inside the name would make the last field only its final
            // piece.
            var encode = LoginEncryption.Encrypt(UsernameBox.Text + ";" + DomainBox.Text + ";" + PasswordInput.Password + ";" +
                                                 UserComboBox.Text);
            // One encrypted record per line, appended, and AppendAllText creates the file if it is
            // absent.
            File.AppendAllText(_baseDirectory + @"\User.dll", encode + Environment.NewLine);
            // Reloads so the grid shows the new record before the inputs are cleared.
            LoadTheData();
            UsernameBox.Clear();
            PasswordInput.Clear();
            UserComboBox.SelectedIndex = -1;
            ModalMessageBox.Show("Usuario fue  agregado ...", "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Information);


        }

        private void Login_UserClick(object sender, RoutedEventArgs e)
        {
            // Only checks the credentials; nothing is stored.
            if (Login())
                ModalMessageBox.Show("Autenticación exitosa ...", "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Information);
        }


        private void PathRecord_Click(object sender, RoutedEventArgs e)
        {
            var folderDialog = new FolderBrowserDialog
            {
                ShowNewFolderButton = true,

            };

            var result = folderDialog.ShowDialog();
            // Cancelling the dialog leaves the current path unchanged.
            if (result == System.Windows.Forms.DialogResult.OK)
            {
                RecorderPathBox.Text = folderDialog.SelectedPath;
            }

        }

        private bool Login()
        {
            try
            {
                // All four inputs are required, including the combo text, although only the
                // username, password and domain are passed to the check.
                if (string.IsNullOrWhiteSpace(UsernameBox.Text) || string.IsNullOrWhiteSpace(DomainBox.Text) ||
                    string.IsNullOrWhiteSpace(UserComboBox.Text) || string.IsNullOrWhiteSpace(PasswordInput.Password))
                {
                    ModalMessageBox.Show("Llene todos los datos correctamente ...", "Agility Menu", MessageBoxButton.OK,
                        MessageBoxImage.Error);
                    return false;
                }

                // Returns true only when Auth.LoginUser accepts the credentials; a false result
                // shows an error.
                if (Auth.LoginUser(UsernameBox.Text, PasswordInput.Password, DomainBox.Text))
                    return true;
                ModalMessageBox.Show("Usuario Invalido ...", "Agility Menu", MessageBoxButton.OK,
                    MessageBoxImage.Error);
                return false;
            }
            catch (Win32Exception win32Exception)
            {
                // A Win32Exception from the check is shown with its error code but not logged. Any
                // other exception is both shown and logged. Both return false.
                ModalMessageBox.Show("El Error Code: " + win32Exception.ErrorCode + Environment.NewLine + win32Exception.Message, "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Error);
                return false;
            }
            catch (Exception ex)
            {
                ModalMessageBox.Show("Ocurrio un error al realizar la operación comuníquese con los administradores " +
                                     "Mensaje: " + ex.Message + " ...", "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Error);
                Log.StaticError("Login", "Crash Unexpected", ex.Message, string.Empty);
                return false;
            }
        }
        private void LoadTheData()
        {
            try
            {
                // Cleared first so that, if reading fails, the grid is left empty rather than
                // showing the old list.
                UsersGrid.ItemsSource = null;
                var list = new List<StoredLogin>();
                // A missing file gives an empty list.
                if (File.Exists(_baseDirectory + @"\User.dll"))
                    foreach (var line in File.ReadAllLines(_baseDirectory + @"\User.dll"))
                    {
                        if (string.IsNullOrWhiteSpace(line))
                            continue;
                        // Each line is decrypted and split: 'user1;DOMAIN;pass;Bot1' becomes
                        // Username 'user1' and Name 'Bot1', and the password is never put in the
                        // grid.
                        var fields = LoginEncryption.Decrypt(line).Split(';');
                        var name = fields.Last();
                        var userName = fields.First();
                        list.Add(new StoredLogin { Name = name, Username = userName });

                    }
                UsersGrid.ItemsSource = list;
            }
            catch (Exception ex)
            {
                // A line that cannot be decrypted ends the whole load here, so no row is shown.
                Log.StaticError("LoadTheData", "Crash Unexpected", ex.Message, string.Empty);
            }
        }


        private void Eliminate_User(object sender, RoutedEventArgs e)
        {
            try
            {
                // With no row selected, the unboxing to a struct throws, and the catch below only
                // logs it.
                var item = (StoredLogin)UsersGrid.SelectedItem;
                // Only Yes proceeds; No and Cancel leave the file untouched.
                if (ModalMessageBox.Show("Esta Seguro de que desea eliminar el Usuario " + item.Name + " ?", "Agility Menu", MessageBoxButton.YesNoCancel, MessageBoxImage.Information) != MessageBoxResult.Yes)
                    return;
                var listAux = new List<string>();
                foreach (var line in File.ReadAllLines(_baseDirectory + @"\User.dll"))
                {
                    if (string.IsNullOrWhiteSpace(line))
                        continue;
                    var fields = LoginEncryption.Decrypt(line).Split(';');
                    // Every line with the selected name is dropped, so all duplicates by name go,
                    // and blank lines are dropped too because they are not copied.
                    if (fields.Last() != item.Name)
                        listAux.Add(line);
                }

                // The file is rewritten whole from the kept encrypted lines, which are copied
                // unchanged.
                File.WriteAllLines(_baseDirectory + @"\User.dll", listAux);
                ModalMessageBox.Show("El Usuario fue Eliminado ..", "Agility Menu", MessageBoxButton.OK, MessageBoxImage.Information);
                LoadTheData();
            }
            catch (Exception ex)
            {
                Log.StaticError("Eliminate", "Crash Unexpected", ex.Message, string.Empty);
            }

        }

        private bool UserExists(string userName)
        {
            // No file means no stored users.
            if (!File.Exists(_baseDirectory + @"\User.dll")) return false;
            foreach (var line in File.ReadAllLines(_baseDirectory + @"\User.dll"))
            {
                if (string.IsNullOrWhiteSpace(line))
                    continue;
                var fields = LoginEncryption.Decrypt(line).Split(';');
                // Exact, case-sensitive comparison with the last field.
                if (userName == fields.Last())
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Row shown in the users grid, holding only the name and username taken from a decrypted
        /// line.
        /// </summary>
        private struct StoredLogin
        {
            public string Name { get; set; }
            public string Username { get; set; }
        }
    }
}
