using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using AgilityFramework;
using AgilityLanguage;
using AgilityLog;
using AgilityLogViewer.Controls;
using AgilityLogViewer.Models;
using AgilityLogin;
using Microsoft.Win32;

namespace AgilityLogViewer
{
    /// <summary>
    ///     Lógica de interacción para MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        public System.Windows.Controls.TabControl TabControl;

        /// <summary>
        ///     Get o Set the Agility Connection
        /// </summary>
        private AgilityConnection AgilityConnection { get; set; }

        /// <summary>
        ///     Get o Set the language
        /// </summary>
        private string Language { get; set; }

        /// <summary>
        ///     Get or set the path of log opened with Responsive Engine
        /// </summary>
        private string PathLogArg { get; set; }

        private string PathLogOpenFile { get; set; }


        /// <summary>
        ///     Get or Set User Control UcFiltersLog
        /// </summary>
        private UcFiltersLog filtersLog;

        /// <summary>
        ///     Get or Set ActionTabItem
        /// </summary>
        private ActionTabItem actionTabItem;

        /// <summary>
        ///     Main Windows Constructor
        /// </summary>
        // Constructors
        public MainWindow()
        {
            LanguageManager.LoadLanguageFiles(AgilityMode.Client);
            LanguageSettings();
            InitializeComponent();
            OpenLogArg(Environment.GetCommandLineArgs());
        }

        /// <summary>
        ///     If whe Log Viewer has been open with Responsive engine...
        /// </summary>
        private void OpenLogArg(string[] arguments)
        {
            try
            {
                var pathOpenFile = AgilityTransversal.Cryptograpy.ServiceEncryption.InternalEncryption.Decrypt(arguments[1].Trim('"', '\'').Trim());
                PathLogArg = pathOpenFile;
                if (!File.Exists(PathLogArg ?? ""))
                    return;
                AddNewTabItem(Path.GetFileName(PathLogArg));
                filtersLog.PathLogArgument = pathOpenFile;
                var logLines = filtersLog.LoadedLogViewer(PathLogArg);
                if (logLines != null)
                    filtersLog.lbLogviewer.ItemsSource = logLines;
            }
            catch (Exception ex)
            {
                Log.LogEvent("OpenLogArg", "Agility Log Viewer", ex.Message, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        ///     Set Language
        /// </summary>
        private void LanguageSettings()
        {
            var languageSelect = "En";

            if (!string.IsNullOrWhiteSpace(AgilityConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences?.Language))
            {
                languageSelect = AgilityConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences.Language;
            }
            else if (!string.IsNullOrWhiteSpace(AuthUtility.UserAuthenticated?.Preferences?.Language))
            {
                languageSelect = AuthUtility.UserAuthenticated?.Preferences?.Language;
            }
            else if (!string.IsNullOrWhiteSpace(Language))
            {
                languageSelect = Language;
            }
            LanguageManager.SetLanguage(languageSelect);
        }

        /// <summary>
        ///     Add a new tab item with user control
        /// </summary>
        /// <param name="fileName">Name file</param>
        private void AddNewTabItem(string fileName)
        {
            filtersLog = new UcFiltersLog();
            actionTabItem = new ActionTabItem
            {
                Header = fileName,
                Content = filtersLog
            };
            FilterTabControl.Items.Add(actionTabItem);
            filtersLog.TabControl = FilterTabControl;
        }


        /// <summary>
        ///     Action browse file dialog
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void OpenFileTab_OnClick(object sender, RoutedEventArgs e)
        {
            var browseFile = new OpenFileDialog
            {
                Multiselect = false,
                Filter = "Log Files|*.log|Text Files|*.txt|All Files|*.*",
                DefaultExt = ".log"
            };
            if (browseFile.ShowDialog() != true)
                return;
            PathLogOpenFile = browseFile.FileName;
            AddNewTabItem(Path.GetFileName(PathLogOpenFile));

            filtersLog.NewTabItem = true;
            filtersLog.PathLogOpenFile = PathLogOpenFile;
            var logLines = filtersLog.LoadedLogViewer(browseFile.FileName);

            if (logLines != null)
                filtersLog.lbLogviewer.ItemsSource = logLines;
        }

        /// <summary>
        ///     Action close file log
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void CloseTabItem_Click(object sender, RoutedEventArgs e)
        {
            if (FilterTabControl.SelectedIndex < 0)
                return;
            FilterTabControl.Items.RemoveAt(FilterTabControl.SelectedIndex);
        }

        //Events
        /// <summary>
        ///     Close all
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            try
            {
                if (MessageBox.Show(LanguageManager.GetString("AgilityLogViewer_Close_Message"),
                        LanguageManager.GetString("Global_Warning_MessageTitle"), MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.No) !=
                    MessageBoxResult.Yes)
                {
                    e.Cancel = true;
                    if (filtersLog != null)
                        GC.SuppressFinalize(filtersLog);
                    return;
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("Window_Closing", "Agility Log Viewer", ex.Message, Log.LogSeverity.Critical);
            }
            Environment.Exit(0);
        }

        /// <summary>
        ///     Load About modal
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void AboutWindow_OnClick(object sender, RoutedEventArgs e)
        {
            var aboutWindow = new AboutWindow();
            aboutWindow.ShowDialog();
        }

        /// <summary>
        ///     Action Exit App
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void ExitApp_OnClick(object sender, RoutedEventArgs e)
        {
            if (MessageBox.Show(LanguageManager.GetString("AgilityLogViewer_Close_Message"), LanguageManager.GetString("Global_Warning_MessageTitle"),
                    MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.No) !=
                MessageBoxResult.Yes)
                return;

            if (filtersLog != null)
                GC.SuppressFinalize(filtersLog);
            Environment.Exit(0);
        }

        /// <summary>
        ///     Close Tab File Log
        /// </summary>
        /// <param name="sender">object</param>
        /// <param name="e">RoutedEventArgs</param>
        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            var tabItem = (sender as System.Windows.Controls.Button)?.DataContext as ActionTabItem;
            if (FilterTabControl.Items.Count < 1)
                return;

            // get selected tab index
            var selected = FilterTabControl.Items.IndexOf(tabItem);

            // if last tab was selected then select newly last tab
            if (selected == FilterTabControl.Items.Count - 1)
                FilterTabControl.SelectedIndex--;

            // remove tab
            FilterTabControl.Items.RemoveAt(selected);
        }
    }
}
