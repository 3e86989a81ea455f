using System;
using System.IO;
using AgilityFramework.EventArgs;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using AgilityLog;

namespace AgilityIntercommunication.Application
{
    /// <summary>
    /// Client class that listens for action files written by the server engine.
    /// </summary>
    public class ClientEngine
    {
        /// <summary>Watcher that control the queue of jobs.</summary>
        private FileSystemWatcher ActionWatcher;
        /// <summary>Action File directory.</summary>
        private readonly string ActionDirectory;
        /// <summary>Action file name (<c>Agility.action</c>).</summary>
        private readonly string ActionFileName;
        /// <summary>Action file path.</summary>
        private readonly string ActionFilePath;
        /// <summary>Event fired when <see cref="ActionFileName"/> is created.</summary>
        public event EventHandler<ActionEventArgs> OnActionReceived;

        /// <summary>
        /// Building the class with the default path
        /// </summary>
        public ClientEngine() :
            this($@"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\Agility.action")
        {
        }

        /// <summary>
        /// Building the class with the actionPath
        /// </summary>
        /// <param name="actionPath"></param>
        public ClientEngine(string actionPath)
        {
            ActionDirectory = Path.GetDirectoryName(actionPath);
            ActionFileName = Path.GetFileName(actionPath);
            ActionFilePath = actionPath;
        }

        /// <summary>
        /// Starts listening.
        /// It creates the <see cref="FileSystemWatcher"/> from the Action
        /// Directory Path and registers the created and changed event handlers.
        /// </summary>
        public void Listen()
        {
            ActionWatcher = new FileSystemWatcher(ActionDirectory ?? throw new InvalidOperationException())
            {
                EnableRaisingEvents = true,
                IncludeSubdirectories = false
            };
            ActionWatcher.Created += OnFileCreated;
            ActionWatcher.Changed += OnFileCreated;

            Log.LogEvent("Intercommunication Client", "Listen", "Service is listening now...", Log.LogSeverity.Trace);
        }

        /// <summary>
        /// Stops the <see cref="ActionWatcher"/> and unregisters all events.
        /// </summary>
        public void Stop()
        {
            if ( ActionWatcher == null ) return;

            ActionWatcher.Created -= OnFileCreated;
            ActionWatcher.Changed -= OnFileCreated;

            ActionWatcher.Dispose();
            ActionWatcher = null;

            Log.LogEvent("Intercommunication Client", "Stop", "Service Stopped successfully", Log.LogSeverity.Trace);
        }

        /// <summary>
        /// Event fired when action file is created or changed.
        /// This will decrypt the command,
        /// trigger the <see cref="OnActionReceived"/> event and delete
        /// the action file.
        /// </summary>
        private void OnFileCreated(object sender, FileSystemEventArgs fileSystemEventArgs)
        {
            if (!fileSystemEventArgs.Name.Equals(ActionFileName)) return;

            try
            {
                var encryptedCommand = File.ReadAllText(ActionFilePath);
                Log.LogEvent("Client Engine", "OnFileCreated", "Action Received", Log.LogSeverity.Trace);
                var args = Newtonsoft.Json.JsonConvert.DeserializeObject<ActionEventArgs>(MenuAgilityEncryption.Decrypt(encryptedCommand));

                OnActionReceived?.Invoke(this, args);
                File.Delete(ActionFilePath);
            }
            catch ( FileNotFoundException )
            {

            }
            catch ( Exception e )
            {
                Log.LogEvent("Intercommunication Client - OnFileCreated", "Action Received", e, Log.LogSeverity.Error);
            }
        }
    }
}
