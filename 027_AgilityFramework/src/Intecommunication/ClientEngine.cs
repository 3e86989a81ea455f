using System;
using System.IO;
using AgilityFramework.EventArgs;
using AgilityFramework.Utility;
using AgilityLog;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;
using Newtonsoft.Json;

namespace AgilityFramework.Intecommunication
{
    /// <summary>
    /// Clase que escucha el fichero de acciones y notifica las acciones recibidas.
    /// </summary>
    public class ClientEngine
    {
        public event EventHandler<ActionEventArgs> OnActionReceived;

        private FileSystemWatcher _watcher;
        private readonly string _path;
        private readonly string _file;
        private readonly string _actionFilepath;

        /// <summary>
        /// Constructor del objeto <see cref="ClientEngine"/>.
        /// </summary>
        public ClientEngine()
            : this(string.Format(ConstantsUtility.IntercommunicationActionPath,
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)))
        {
        }

        /// <summary>
        /// Constructor del objeto <see cref="ClientEngine"/>.
        /// </summary>
        /// <param name="actionPath">Ruta del archivo en el que se escuchará la llamada.</param>
        public ClientEngine(string actionPath)
        {
            // Se extrae el path y el nombre del fichero.
            _path = Path.GetDirectoryName(actionPath);
            _file = Path.GetFileName(actionPath);
            _actionFilepath = actionPath;
        }

        /// <summary>
        /// Método que inicia la escucha del fichero de acciones.
        /// </summary>
        public void Listen()
        {
            this._watcher = new FileSystemWatcher(this._path ?? throw new InvalidOperationException())
            {
                EnableRaisingEvents = true,
                IncludeSubdirectories = false
            };
            this._watcher.Created += this.OnCreated;
            this._watcher.Changed += this.OnCreated;
            Log.LogEvent(
                SourceMethod: "Agility-> Method-> Listen",
                Title: "Listen",
                Message: "Client action was started.",
                Log.LogSeverity.Information);
        }

        /// <summary>
        /// Método que permite detener la escucha del fichero de acciones.
        /// </summary>
        public void Stop()
        {
            if (this._watcher is null) return;
            this._watcher.Created -= this.OnCreated;
            this._watcher.Changed -= this.OnCreated;
            this._watcher.Dispose();
            this._watcher = null;
            Log.LogEvent(
                SourceMethod: "Agility-> Method-> Stop",
                Title: "Stop",
                Message: "Client action was stopped.",
                Log.LogSeverity.Information);
        }

        /// <summary>
        /// Event <see cref="FileSystemWatcher"/>
        /// </summary>
        /// <remarks>
        /// Evento que escucha el fichero que contiene los datos de la acción a notificar.
        /// </remarks>
        /// <param name="sender"><see cref="object"/></param>
        /// <param name="e"><see cref="FileSystemEventArgs"/></param>
        private void OnCreated(object sender, FileSystemEventArgs e)
        {
            if (!e.Name.Equals(this._file)) return;
            try
            {
                string cryptFile = File.ReadAllText(this._actionFilepath);
                Log.LogEvent(
                    SourceMethod: "Agility-> ClientEngine-> OnCreated",
                    Title: "FileChange",
                    Message: "Enter to Crypt file.",
                    Log.LogSeverity.Information);
                ActionEventArgs actionEventArgs = JsonConvert.DeserializeObject<ActionEventArgs>(MenuAgilityEncryption.Decrypt(cryptFile, string.Empty));

                this.OnActionReceived?.Invoke(this, actionEventArgs);
                File.Delete(this._actionFilepath);
            }
            catch (FileNotFoundException)
            {
                return;
            }
            catch (Exception exception)
            {
                Log.LogEvent(
                    SourceMethod: "Agility-> ClientEngine-> OnCreated",
                    Title: "Error",
                    Message: exception,
                    Log.LogSeverity.Error);
            }
        }
    }
}
