using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace AgilityFramework.PipeManager
{
    /// <summary>
    /// Clase que identifica la inicialización de los pipes en los procesos externos.
    /// Contiene las rutas de los archivos de los procesos externos que se requieren utilizar.
    /// </summary>
    public static class PipeProcess
    {
        public static readonly Dictionary<string, string> PipeProcesses = new Dictionary<string, string>
        {
            { nameof(PipeServerName.ServerMenuAgility), Program.AGILITY_PATH + @"\Agility.MenuAgility.exe"},
            { nameof(PipeServerName.ServerSnippingTool), Program.AGILITY_PATH + @"\Agility.SnippingTool.exe"},
            { nameof(PipeServerName.ServerOpenOfficeWriter), Program.AGILITY_PATH + @"\Agility.WriterDocument.exe"},
            { nameof(PipeServerName.ServerSap), Program.AGILITY_PATH + @"\Agility.SAPConnector.exe"},
            { nameof(PipeServerName.ServerOpenOfficeCalc), Program.AGILITY_PATH + @"\AgilityCalcManager.exe"},
            { nameof(PipeServerName.ServerHelpers), Program.AGILITY_PATH + @"\AgilityHelpers.exe"}
        };

        public static readonly Dictionary<string, int> Processes = new Dictionary<string, int> {
            { nameof(PipeServerName.ServerMenuAgility), 0},
            { nameof(PipeServerName.ServerSnippingTool), 0},
            { nameof(PipeServerName.ServerOpenOfficeWriter), 0},
            { nameof(PipeServerName.ServerSap), 0},
            { nameof(PipeServerName.ServerOpenOfficeCalc), 0},
            { nameof(PipeServerName.ServerHelpers), 0}
        };

        /// <summary>
        /// Incializa el proceso requerido.
        /// </summary>
        /// <param name="processName">Nombre del proceso -> <see cref="PipeServerName"/></param>
        public static void Start(string processName, string assemblyName)
        {
            var procesos = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(PipeProcesses[processName]));
            // Only the host this program started is reached on its pipe (name + its id): another program's host is not.
            if (procesos.Any(p => p.Id == Processes[processName] && p.Responding)) return;

            try
            {
                var process = new Process
                {
                    StartInfo =
                    {
                        FileName = PipeProcesses[processName],
                        Arguments = assemblyName,
                        WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
                    }
                };
                process.Start();
                process.WaitForInputIdle();
                Processes[processName] = process.Id;
            }
            catch (Exception e)
            {
                throw new Exception(e.Message + "Please check if the Agility path is correct.");
            }
        }

        /// <summary>
        /// Permite detener el servicio por nombre del proceso indicado.
        /// </summary>
        /// <param name="processName">Nombre del proceso -> <see cref="PipeServerName"/></param>
        public static void Stop(string processName)
        {
            KillProcesses(Process.GetProcessesByName(Path.GetFileNameWithoutExtension(PipeProcesses[processName])));
        }

        /// <summary>
        /// Elimina todos los procesos en ejecución que se requieran de todos los registrados en PipeProcess.
        /// </summary>
        public static void StopAll()
        {
            foreach (var process in PipeProcesses)
            {
                KillProcesses(Process.GetProcessesByName(Path.GetFileNameWithoutExtension(process.Value)));
            }
        }

        /// <summary>
        /// Eliminar los procesos idnicados por parámetros.
        /// </summary>
        /// <param name="processList">Lista de los procesos a eliminar.</param>
        private static void KillProcesses(Process[] processList)
        {
            foreach (var process in processList)
            {
                process.Kill();
            }
        }
    }
}
