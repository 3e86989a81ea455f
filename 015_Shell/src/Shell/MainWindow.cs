/*
 * Runs an automation file given on the command line in player mode and hosts its playback tabs.
 * The constructor reads the file path from the second argument. Without "-c" it checks the licence
 * and exits on failure. With "-c" it needs a running psPIF process and starts a background loop
 * that polls a named pipe for login status; after more than five failed checks in a row it pauses
 * and stops playback. It then applies the optional "-p" payload and "-PASS" vault arguments, sets
 * the global path state in LoadFile and opens the file through OpenFileFromMainWindow, whose
 * SetFormSettings applies the project's window options and may start execution. Tabs raised by
 * task nodes are added to MainTabs by MainWindow_CreateTab on the UI thread.
 */
namespace Shell {
    using AgilityFramework;
    using AgilityFramework.Playback;
    using AgilityFramework.Utility;
    using AgilityLanguage;
    using AgilityLog;
    using AgilityLogin;
    using AgilityRecorderComponents;
    using AgilityRecorderComponents.Playback;
    using AgilityRecorderComponents.ProcessNodes;
    using AgilityRecorderComponents.SupportForms;
    using AgilityRecorderComponents.Utility;
    using FuntionsPipeInterface;
    using Newtonsoft.Json;
    using PipeMethodCalls;
    using PipeMethodCalls.NetJson;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Security.Cryptography;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Controls;
    using MessageBox = AgilityUiTheme.Windows.MessageBox;
    using ProjectProperties = AgilityDataManagement.Models.AgilityProject.AutomationProperties;
    
    
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public sealed partial class MainWindow : Window {
        
        /// <summary>
        /// Read and written only through GetPresentationMode and SetPresentationMode.
        /// SetFormSettings fills it from the project properties and then copies it to
        /// PlaybackControl.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PresentationMode presentationMode;

        private MasterKeyWindow masterKeyWindow = null;

        /// <summary>
        /// Shared singleton whose credentials are read at the start of the constructor, before any
        /// argument is handled.
        /// </summary>
        private readonly AuthControlRoom authControlRoom;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="MainWindow" /> class.
        /// </summary>
        public MainWindow() {
            authControlRoom = SingletonHelper<AuthControlRoom>.Instance;
            LanguageManager.LoadLanguageFiles(AgilityMode.Player);
            authControlRoom.ReadCredentials();
            HelpProvider.UpdateHelpFilesLocation();
            // The null-conditional chain falls back to a single-instance log when the menu data or
            // its configuration is null.
            Log logger = new Log(Log.AgilityApplication.RunAgility, ConstantsUtility.MenuDataManagement?.AgilityConfiguration?.MenuSettings.MultiInstance ?? false);
            // Inicializa los componentes definidos en el XAML
            InitializeComponent();
            // Obtiene los argumentos de la linea de comandos
            string[] commandLineArgs = Environment.GetCommandLineArgs();
            // A length of 1 means only the executable path was passed, so no file is opened and
            // the window stays empty.
            int commandLineArgsLenght = commandLineArgs.Length;
            // Player mode is set before any file is opened or checked.
            ConstantsUtility.AgilityMode = AgilityMode.Player;
            // Starts empty so the general catch handler can still log it if an exception happens
            // before the path is read.
            string file = string.Empty;
            try {
                if (commandLineArgsLenght > 1) {
                    // Obtiene el archivo de automatización del parámetro de la AgilityRun
                    file = commandLineArgs[1].Trim('"', '\'').Trim();
                    // The path has had quote characters and then blanks stripped from both ends,
                    // so an argument such as "C:\work\demo.run" in quotes becomes
                    // C:\work\demo.run.
                    logger.LogTrace("MainWindow", "MainWindow", $"El archivo de Automatización es: {file}");
                    // Evalua si esta es una ejecución desde consola
                    if (!commandLineArgs.Contains("-c")) {
                        // Evalua si no tiene licencia y la valida
                        if (!GlobalValidations.CheckLicensing(this, Path.GetFileNameWithoutExtension(file))) {
                            // Licensing is checked against the file name without its extension. On
                            // failure the process ends at once with the current exit code, so
                            // nothing after this point runs.
                            logger.LogInfo("MainWindow", "MainWindow", "No tiene Licencia");
                            logger.LogInfo("MainWindow", "MainWindow", "Closed Triggered");
                            Environment.Exit(Environment.ExitCode);
                        }
                        logger.LogInfo("MainWindow", "MainWindow", "Si tiene Licencia para ejecutar el Archivo");
                    } else {
                        // A console run ("-c") is allowed only while a psPIF process is running.
                        logger.LogTrace("MainWindow", "MainWindow","Verificando proceso PUff psPIF");
                        if(Process.GetProcessesByName("psPIF").Any()) 
                        {
                            logger.LogTrace("MainWindow", "MainWindow", "Proceso encontrado: psPIF");
                            // The fourth argument is decrypted with LogKey to get the pipe name. A
                            // CryptographicException goes to the first catch handler below. Fewer
                            // than four arguments makes the indexing throw, which goes to the
                            // general handler.
                            string prefix = AgilityTransversal.Cryptograpy.ServiceEncryption.MenuAgilityEncryption.Decrypt(commandLineArgs[3].Trim(), ConstantsUtility.LogKey);
                            // These three locals are captured by the background loop and changed
                            // only inside it after it starts.
                            bool Authorized = false;
                            int ValidationCount = 0;
                            bool ValidGuard = true;
                            // Not awaited, so the constructor goes on opening the file while the
                            // login check runs in the background.
                            Task.Run(async () => 
                            {
                                // Failures are counted in a row and a success resets the count to
                                // 0. Failures one to five keep the loop running; the sixth sets
                                // ValidGuard to false and ends it.
                                while (ValidGuard) 
                                {
                                    try 
                                    {
                                        // A new client is created for every check, using the
                                        // decrypted name and JSON serialization.
                                        var client = new PipeClient<IFunctionLoginStudio>(new NetJsonPipeSerializer(), prefix);
                                        await client.ConnectAsync(10000);
                                        Authorized = await client.InvokeAsync(x => x.GetStatusLogin());
                                        if (!Authorized) 
                                        {
                                            ValidationCount++;
                                            // Authorized is false in this branch, so the guard
                                            // becomes false.
                                            if (ValidationCount > 5)
                                                ValidGuard = Authorized;

                                            logger.LogTrace("MainWindow", "MainWindow", $"No Authorizado: {Authorized}");
                                        }   
                                        else 
                                            ValidationCount = 0;

                                        client.Dispose();

                                        await client.WaitForRemotePipeCloseAsync();
                                        // Waits 5000 ms between checks.
                                        await Task.Delay(5000);
                                    } catch (Exception ex) 
                                    {
                                        // A connection or call exception counts as a failed check,
                                        // just like a denied status.
                                        logger.LogTrace("MainWindow", "MainWindow", $"Debe autorizar: {ex}");
                                        ValidationCount++;
                                        if (ValidationCount > 5)
                                            ValidGuard = false;
                                    }
                                }

                                // This runs on the background thread, so pause and stop go through
                                // Dispatcher.Invoke because they act on PlaybackControl. The
                                // message is shown between the two calls.
                                if (!ValidGuard) 
                                    {
                                        Dispatcher.Invoke(PausePlayback);
                                        MessageBox.Show("el usuario ha sido deslogueado en Studio PIF", StringsUtility.Message, MessageBoxButton.OK, MessageBoxImage.Error);
                                        logger.LogTrace("MainWindow", "MainWindow", "el usuario ha sido deslogueado en Studio PIF");
                                        Dispatcher.Invoke(StopPlayback);
                                        return;
                                    }
                                }
                            );
                        }
                        else
                        {
                            // Without psPIF, execution is stopped, a message is shown and the
                            // constructor returns, leaving the window open with no file loaded.
                            PlaybackControl.StopExecution();

                            MessageBox.Show("Debe abrir un psPIf para validar la autorización", StringsUtility.Message, MessageBoxButton.OK, MessageBoxImage.Error);
                            logger.LogTrace("MainWindow", "MainWindow", "Debe abrir un psPIf para validar la autorización");
                            return;
                        }
                    }

                    // Parse the arguments
                    string languageFile = string.Empty;

                    // Argumentos de evaluación
                    if (commandLineArgs.Contains("-p")) {
                        // The "-p" payload is stored in RecorderConstants.Arguments before the
                        // file is opened.
                        ObtainPifPayload(commandLineArgs);
                    }

                    if (commandLineArgs.Contains("-PASS")) {
                        // This may end the process if the vault cannot be reached.
                        GetPassWordVault(commandLineArgs);
                    }

                    // Evalua si el archivo existe y lo abre
                    LoadFile(file);

                    // languageFile is still empty here. LoadFile runs both before this call and
                    // again after the handlers are wired.
                    if (OpenFileFromMainWindow(file, languageFile)) {
                        // Asocia el evento de creación de la ficha
                        TaskNode.CreateTabEventHandler += MainWindow_CreateTab;
                        // Sincroniza el control de ejecución y asigna el actual del control.
                        PlaybackControl.TabControl = MainTabs;
                        // Gives the notification manager the same playback control that now owns
                        // MainTabs.
                        NotificationManager.PlaybackInstance = PlaybackControl;
                        LoadFile(file);
                        logger.LogDebug("MainWindow", "ViewLoaded", string.Empty);
                    }
                }
            } catch (CryptographicException ex) {
                // Decryption failures of the pipe name are logged and shown. The window stays open
                // without a file.
                logger.LogError("MainWindow", "MainWindow", "Ha sucedido un error en la desencripción posiblemente asociado al LogKey");
                logger.LogMyEvent("MainWindow", "MainWindow", ex, Log.LogSeverity.Error);
                MessageBox.Show("Ha sucedido un error en la desencripción posiblemente asociado al LogKey", "MainWindow");
            } catch (Exception ex) {
                // Any other failure is only logged, together with the file path that was read.
                logger.LogError("MainWindow", "MainWindow", $"{ex.Message} archivo {file} error trace {ex.StackTrace}");
                logger.LogMyEvent("MainWindow", "MainWindow", ex, Log.LogSeverity.Error);
            }
        }
        public PresentationMode GetPresentationMode() {
            return presentationMode;
        }
        
        public void SetPresentationMode(PresentationMode value) {
            presentationMode = value;
        }
        
        /// <summary>
        /// Obtiene del json de argumentos los argumentos del portal Lanzador
        /// </summary>
        /// <param name="commandLineArgs"></param>
        private void ObtainPifPayload(string[] commandLineArgs) {
            try {
                // The value is the argument right after the flag. For the arguments exe, file,
                // "-p", "[...]", IndexOf gives 2 and the payload is index 3. If "-p" is the last
                // argument, the indexing throws and the error is logged.
                var indexOfTag = commandLineArgs.ToList().IndexOf("-p") + 1;
                var payload = commandLineArgs[indexOfTag];
                Log.LogEvent(StringsUtility.MainViewModel, StringsUtility.ObtainPifPayload, payload, Log.LogSeverity.Trace);
                // If the JSON cannot be parsed, the error is logged and Arguments keeps its
                // previous value.
                RecorderConstants.Arguments = JsonConvert.DeserializeObject<List<Argument>>(payload);
            } catch (Exception ex) {
                Log.LogEvent(StringsUtility.MainViewModel, StringsUtility.ObtainPifPayload, ex, Log.LogSeverity.Error);
            }
        }
        
        /// <summary>
        /// Valida el acceso al almacén de contraseñas indicado en los argumentos
        /// </summary>
        /// <param name="commandLineArgs"></param>
        private void GetPassWordVault(string[] commandLineArgs) {
            try {
                // Uses the same pattern as the payload: the argument after "-PASS" is the vault
                // value.
                var indexOfTag = commandLineArgs.ToList().IndexOf("-PASS") + 1;
                var value = commandLineArgs[indexOfTag];
                // If the vault check fails, notifications are disposed and the process exits with
                // code 0.
                if (!PasswordVault.CanGetPassWordVault(value, this)) {
                    NotificationManager.Dispose();
                    Environment.Exit(0);
                }
            } catch (Exception ex) {
                Log.LogEvent(StringsUtility.MainViewModel, StringsUtility.ObtainPifPayload, ex, Log.LogSeverity.Error);
            }
        }
        
        /// <summary>
        /// Loads the file.
        /// </summary>
        /// <param name="openFileParameter">The open file parameter.</param>
        private void LoadFile(string openFileParameter) {
            // FileInfo does not need the file to exist. For C:\work\demo.run, Name is "demo.run"
            // and DirectoryName is "C:\work". An empty path throws, which the constructor's
            // general handler catches.
            var automation = new FileInfo(openFileParameter);
            Global.AutomationName = automation.Name;
            Global.AutomationPath = automation.DirectoryName;
            RecorderConstants.ProjectFolder = automation.DirectoryName;
        }
        
        #region Métodos

        /// <summary>
        /// Abre el archivo de Automatización desde la Ventana principal
        /// </summary>
        /// <param name="openFileParameter"></param>
        /// <param name="runningOptions"></param>
        /// <param name="isPlayback"></param>
        /// <returns></returns>
        private bool OpenFileFromMainWindow(string openFileParameter, string runningOptions, bool isPlayback = false) {
            // A missing file returns false with no side effects.
            if (File.Exists(openFileParameter)) {
                // Makes the file's folder the current directory, so relative paths used during
                // playback resolve there.
                Directory.SetCurrentDirectory(Path.GetDirectoryName(openFileParameter));
                // Pasa el parámetro de apertura al abrir el formulario
                var sequenceFile = PlaybackControl.OpenFile(openFileParameter, isPlayback, languageFile: runningOptions, isOpeningFromCommandLine: true);
                // If PlaybackControl returns no sequence file, no window settings are applied and
                // the result is false.
                if (sequenceFile != null) {
                    SetFormSettings(sequenceFile.ProjectProperties);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Ajustes de ventana a partir del archivo.
        /// </summary>
        /// <param name="projectProperties">The project properties.</param>
        private void SetFormSettings(ProjectProperties projectProperties) {
            // With no properties, the window keeps its XAML defaults.
            if (projectProperties == null) {
                return;
            }

            // Each option is parsed ignoring case, so "maximized" gives Maximized. Empty or
            // unknown text leaves the current value unchanged.
            if (Enum.TryParse(projectProperties.AgilityRunWindowsState, true, out WindowState windowState)) {
                WindowState = windowState;
            }

            if (Enum.TryParse(projectProperties.AgilityRunWindowStyle, true, out WindowStyle windowStyle)) {
                WindowStyle = windowStyle;
            }

            if (Enum.TryParse(projectProperties.AgilityRunResizeMode, true, out ResizeMode resizeMode)) {
                ResizeMode = resizeMode;
            }

            // This local shadows the field, so the value is stored through SetPresentationMode.
            if (Enum.TryParse(projectProperties.AgilityRunPresentationMode, true, out PresentationMode presentationMode)) {
                SetPresentationMode(presentationMode);
            }

            Topmost = projectProperties.AgilityRunAlwaysOnTop;
            var applicationVersion = Assembly.GetExecutingAssembly().GetName().Version;
            // Writes the default version back into the project properties object.
            if (string.IsNullOrWhiteSpace(projectProperties.AutomationVersion)) {
                projectProperties.AutomationVersion = "4.1.2";
            }

            // For a title "Payroll" with a blank version, this gives "Payroll v(4.1.2)  Studio:
            // v(x.y.z.w)", where the last part is this assembly's version.
            Title = $"{projectProperties.AgilityRunWindowsTitle} v({projectProperties.AutomationVersion})  Studio: v({applicationVersion})";
            // Manual placement makes Windows use the Left and Top values set next.
            WindowStartupLocation = System.Windows.WindowStartupLocation.Manual;
            Left = projectProperties.AgilityRunStartupLocation.X;
            Top = projectProperties.AgilityRunStartupLocation.Y;
            // Auto-execution starts before the size and button options are applied. If it fails,
            // it is logged as catastrophic, notifications are disposed and the process exits with
            // code 1.
            if (projectProperties.AgilityRunAutoExecute) {
                var result = PlaybackControl.ExecuteAuto();
                if (!result) {
                    Log.LogEvent(StringsUtility.MainView, StringsUtility.SetFormSettings, StringsUtility.AutoExecError, Log.LogSeverity.CatastrophicFailure);
                    NotificationManager.Dispose();
                    Environment.Exit(1);
                }
            }

            Width = projectProperties.AgilityRunWindowWidth;
            Height = projectProperties.AgilityRunWindowHeight;
            // The project stores "show" flags, so they are inverted into "hide" flags.
            PlaybackControl.HideExecuteButton = !projectProperties.AgilityRunShowExecuteButton;
            PlaybackControl.HideOpenFileButton = !projectProperties.AgilityRunShowOpenButton;
            PlaybackControl.PresentationMode = this.GetPresentationMode();
        }
        
        private void MainWindow_Closed(object sender, EventArgs e) {
            // Disposes notifications when the window closes, as the vault and auto-execute exit
            // paths also do.
            NotificationManager.Dispose();
        }

        #endregion
        
        /// <summary>
        ///     Pausa o reanuda la ejecución del archivo de automatización
        /// </summary>
        private void PausePlayback() {
            // Called on the UI thread from the background login loop. The flag marks the pause as
            // coming from the application.
            PlaybackControl.PauseResumeExecution(pauseFromApplication: true);
        }
        
        private void StopPlayback() {
            PlaybackControl.StopExecution();
        }
        
        /// <summary>
        ///     Evento de creación de una pestaña
        /// </summary>
        /// <param name="sender">Instancia con el objeto que genera la pestaña</param>
        /// <param name="tabItem">Nodo de pestaña</param>
        private void MainWindow_CreateTab(object sender, TabItem tabItem)
        {
            // The sender must be a UcPlayback; any other sender throws an InvalidCastException.
            var ucPlayback = (UcPlayback)sender;
            // Get the dispatcher thread, and the new value not being a dependency property 
            if (!Dispatcher.CheckAccess())
            {
                Dispatcher.Invoke(() =>
                {
                    ucPlayback.TabControl = MainTabs;
                    ucPlayback.CurrentTabItem = tabItem;
                    MainTabs.Items.Add(tabItem);
                });
            }
            else
            {
                ucPlayback.TabControl = MainTabs;
                ucPlayback.CurrentTabItem = tabItem;
                MainTabs.Items.Add(tabItem);
            }
        }
    }
}
