using System;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Automation
{
    /// <summary>
    /// Delega la clase que contiene la información del proceso de gestión.
    /// </summary>
    public class AutomationProgress
    {
        /// <summary>
        /// Constructor de clase.
        /// </summary>
        public AutomationProgress()
        {
            AutomationId = "AUTOMATION_ID";
            FirstTime = "T";
            Realtime = "F";
            DomainName = Environment.UserDomainName;
            MachineName = Environment.MachineName;
            Username = Environment.UserName;
        }

        /// <summary>
        /// Constructor de clase.
        /// </summary>
        public AutomationProgress(AutomationProgress baseProgress)
        {
            if (baseProgress == null) return;

            //Machine Id
            MachineId = baseProgress.MachineId;

            //Automation Id
            AutomationId = baseProgress.AutomationId;

            //Automation Name
            AutomationName = baseProgress.AutomationName;

            //Username
            Username = baseProgress.Username;

            //Automation_group Id
            GroupId = baseProgress.GroupId;

            //Company Id
            CompanyId = baseProgress.CompanyId;

            //Automation group Name
            GroupName = baseProgress.GroupName;

            //Domain Name
            DomainName = baseProgress.DomainName;

            //Machine Name
            MachineName = baseProgress.MachineName;

            //Username
            Username = baseProgress.Username;

            //ProgressPercentage
            ProgressInstance = baseProgress.ProgressInstance;

            //Realtime
            Realtime = baseProgress.Realtime;

            //First Time
            FirstTime = baseProgress.FirstTime;
        }

        /// <summary>
        /// Entrega o define el Dominio de red de la máquina.
        /// </summary>
        [JsonProperty("domain")]
        public string DomainName { get; set; }

        /// <summary>
        /// Entrega o define el nombre de la maquina.
        /// </summary>
        [JsonProperty("machine")]
        public string MachineName { get; set; }

        /// <summary>
        /// Entrega o define el Identificador de la maquina.
        /// </summary>
        [JsonProperty("machine_id")]
        public int MachineId { get; set; }

        /// <summary>
        /// Entrega o define el nombre del proceso.
        /// </summary>
        [JsonProperty("automation_name")]
        public string AutomationName { get; set; }

        /// <summary>
        /// Entrega o define el Identificador del proceso.
        /// </summary>
        [JsonProperty("automation_id")]
        public string AutomationId { get; set; }

        /// <summary>
        /// Obtiene o define el nombre de usuario con el que se ejecutó la automatización.
        /// </summary>
        [JsonProperty("username")]
        public string Username { get; set; }

        /// <summary>
        /// Entrega o define el Identificador de Grupo del proceso.
        /// </summary>
        [JsonProperty("automation_group_id")]
        public string GroupId { get; set; }

        /// <summary>
        /// Entrega o define el nombre del grupo del proceso.
        /// </summary>
        [JsonProperty("automation_group_name")]
        public string GroupName { get; set; }

        /// <summary>
        /// Entrega o define el Identificador de la compania del proceso.
        /// </summary>
        [JsonProperty("company_id")]
        public string CompanyId { get; set; }

        /// <summary>
        /// Entrega o define el Indicador de Numero de tareas en paralelo del proceso.
        /// </summary>
        [JsonProperty("nested_task")]
        public int NestedTask { get; set; }

        /// <summary>
        /// Entrega o define el Identificador de la tarea del proceso que se está ejecutando.
        /// </summary>
        [JsonProperty("task")]
        public string Task { get; set; }

        /// <summary>
        /// Entrega o define el nombre del nodo que está ejecutando la tarea.
        /// </summary>
        [JsonProperty("node")]
        public string NodeName { get; set; }

        /// <summary>
        /// Entrega o define el porcentaje de progreso del proceso.
        /// </summary>
        [JsonProperty("progress")]
        public int ProgressPercentage { get; set; }

        /// <summary>
        /// Entrega o define el comentario que entrega el proceso.
        /// </summary>
        [JsonProperty("comments")]
        public string Comments { get; set; }

        /// <summary>
        /// Entrega o define el tiempo de creación del progreso.
        /// </summary>
        [JsonProperty("progress_created_at")]
        public string ProgressCreatedAt { get; private set; } = DateTime.Now.ToString("O");

        /// <summary>
        /// Entrega o define la instancia de envió de la información a la ruta del API.
        /// </summary>
        [JsonProperty("progress_instance")]
        public int ProgressInstance { get; set; }

        /// <summary>
        /// Entrega o Determina se el envió de los resultados se pregunta antes de procesar.
        /// </summary>
        [JsonProperty("realtime")] 
        public string Realtime { get; set; }

        /// <summary>
        /// Entrega o Determina si se deja continuar la ultima automatización en el servidor, para la orquestación.
        /// </summary>
        [JsonProperty("first_time")]
        public string FirstTime { get; set; }
    }
}
