using System;
using System.Windows;
using System.Xml.Serialization;

namespace AgilityDataManagement.Models.AgilityProject
{
    /// <summary>
    /// Delega la configuración del read.json del agente.
    /// </summary>
    [Serializable, XmlRoot("ProjectProperties")]
    public class AutomationProperties
    {
        private bool agilityRunAutoExecute = true;
        private bool agilityRunAutoClose = true;
        private double agilityRunWindowHeight = 600;
        private double agilityRunWindowWidth = 500;
        private bool agilityRunShowNodeStart = true;
        private bool agilityRunShowNodeAction = true;
        private bool agilityRunShowNodeUi = true;
        private bool agilityRunShowNodeDecision = true;
        private bool agilityRunShowNodeSubProcess = true;
        private bool agilityRunShowNodeTask = true;
        private bool agilityRunShowNodeWait = true;
        private bool agilityRunShowNodeParallel = true;
        private bool agilityRunShowNodeEnd = true;
        private bool agilityRunShowNodeSubStart = true;

        /// <summary>
        /// Delega la propiedad de identificador del proyecto.
        /// </summary>
        [XmlElement(ElementName = "ProjectID")]
        public string ProjectID { get; set; }

        /// <summary>
        /// Delega la propiedad del nombre del proyecto.
        /// </summary>
        [XmlElement(ElementName = "ProjectName")]
        public string ProjectName { get; set; }

        /// <summary>
        /// Delega la propiedad del autor del proyecto.
        /// </summary>
        [XmlElement(ElementName = "NameAuthor")]
        public string NameAuthor { get; set; }

        /// <summary>
        /// Delega la propiedad del nombre de la compañia del proyecto.
        /// </summary>
        [XmlElement(ElementName = "NameCompany")]
        public string NameCompany { get; set; }

        /// <summary>
        /// Delega la propiedad del identificador del proceso.
        /// </summary>
        [XmlElement(ElementName = "ProcessId")]
        public string ProcessId { get; set; }

        /// <summary>
        /// Delega la propiedad de la versión de la automatización.
        /// </summary>
        [XmlElement(ElementName = "AutomationVersion")]
        public string AutomationVersion { get; set; }

        /// <summary>
        /// Delega la propiedad que indica el contenido es encriptado.
        /// </summary>
        [XmlElement(ElementName = "AutomationPassword")]
        public string AutomationPassword { get; set; }

        /// <summary>
        /// Delega la propiedad de la fecha de creación del proyecto.
        /// </summary>
        [XmlElement(ElementName = "DateCreation")]
        public DateTime DateCreation { get; set; }

        /// <summary>
        /// Delega la propiedad de la última fecha de guardado del proyecto.
        /// </summary>
        [XmlElement(ElementName = "LastSave")]
        public DateTime LastSave { get; set; }

        /// <summary>
        /// Delega la propiedad de estado de la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunWindowsState")]
        public string AgilityRunWindowsState { get; set; }

        /// <summary>
        /// Delega la propiedad de posición de la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunStartupLocation")]
        public Point AgilityRunStartupLocation { get; set; }

        /// <summary>
        /// Delega la propiedad de estilo de borde de la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunWindowStyle")]
        public string AgilityRunWindowStyle { get; set; }

        /// <summary>
        /// Delega la propiedad estilo de posición de la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunAlwaysOnTop")]
        public bool AgilityRunAlwaysOnTop { get; set; }

        /// <summary>
        /// Delega la propiedad sobre si se visualiza el boton de inicio de proceso en la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowExecuteButton")]
        public bool AgilityRunShowExecuteButton { get; set; }

        /// <summary>
        /// Delega la propiedad sobre si se visualiza la apertura de objetos en la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowOpenButton")]
        public bool AgilityRunShowOpenButton { get; set; }

        /// <summary>
        /// Delega la propiedad de titulo de la ventana WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunWindowsTitle")]
        public string AgilityRunWindowsTitle { get; set; }

        /// <summary>
        /// Delega la propiedad que indica si el esta en ejecución automáticamente.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunAutoExecute")]
        public bool AgilityRunAutoExecute
        {
            get => agilityRunAutoExecute;
            set => agilityRunAutoExecute = value;
        }

        /// <summary>
        /// Delega la propiedad que indica que si el proyecto es cerrado automáticamente.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunAutoClose")]
        public bool AgilityRunAutoClose
        {
            get => agilityRunAutoClose;
            set => agilityRunAutoClose = value;
        }

        /// <summary>
        /// Delega la propiedad que indica el tipo de acciones que soporta gestionar el tamaño de la ventana.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunResizeMode")]
        public string AgilityRunResizeMode { get; set; }

        /// <summary>
        /// Delega el ancho de la ventana del Agente de Automatización.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunWindowWidth")]
        public double AgilityRunWindowWidth
        {
            get => agilityRunWindowWidth;
            set => agilityRunWindowWidth = value;
        }

        /// <summary>
        /// Delega la altura de la ventana del Agente de Automatización.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunWindowHeight")]
        public double AgilityRunWindowHeight
        {
            get => agilityRunWindowHeight;
            set => agilityRunWindowHeight = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de inicio se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeStart")]
        public bool AgilityRunShowNodeStart
        {
            get => agilityRunShowNodeStart;
            set => agilityRunShowNodeStart = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de acción se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeAction")]
        public bool AgilityRunShowNodeAction
        {
            get => agilityRunShowNodeAction;
            set => agilityRunShowNodeAction = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de UI se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeUi")]
        public bool AgilityRunShowNodeUi
        {
            get => agilityRunShowNodeUi;
            set => agilityRunShowNodeUi = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de decisión se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeDecision")]
        public bool AgilityRunShowNodeDecision
        {
            get => agilityRunShowNodeDecision;
            set => agilityRunShowNodeDecision = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de inicio secundario se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeSubStart")]
        public bool AgilityRunShowNodeSubStart
        {
            get => agilityRunShowNodeSubStart;
            set => agilityRunShowNodeSubStart = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de subproceso se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeSubProcess")]
        public bool AgilityRunShowNodeSubProcess
        {
            get => agilityRunShowNodeSubProcess;
            set => agilityRunShowNodeSubProcess = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de tareas se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeTask")]
        public bool AgilityRunShowNodeTask
        {
            get => agilityRunShowNodeTask;
            set => agilityRunShowNodeTask = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de espera se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeWait")]
        public bool AgilityRunShowNodeWait
        {
            get => agilityRunShowNodeWait;
            set => agilityRunShowNodeWait = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de paralelo se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeParallel")]
        public bool AgilityRunShowNodeParallel
        {
            get => agilityRunShowNodeParallel;
            set => agilityRunShowNodeParallel = value;
        }

        /// <summary>
        /// Delega la propiedad que indica si el nodo de fin se visualiza.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunShowNodeEnd")]
        public bool AgilityRunShowNodeEnd
        {
            get => agilityRunShowNodeEnd;
            set => agilityRunShowNodeEnd = value;
        }

        /// <summary>
        /// Delega la propiedad que indica el modo de presentación del contenido de WinForm.
        /// </summary>
        [XmlElement(ElementName = "AgilityRunPresentationMode")]
        public string AgilityRunPresentationMode { get; set; }
    }
}
