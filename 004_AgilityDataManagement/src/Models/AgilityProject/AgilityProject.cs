using System.Collections.ObjectModel;

namespace AgilityDataManagement.Models.AgilityProject
{
    /// <summary>
    /// Maneja los proyectos del agente.
    /// </summary>
    public class AgilityProject
    {
        /// <summary>
        /// Delega las configuraciones del read.json del agente, del agente que esta corriendo.
        /// </summary>
        public ObservableCollection<AutomationSetting> AutomationSettings { get; set; } =
            new ObservableCollection<AutomationSetting>();
    }
    
    /// <summary>
    /// Delega la configuración del read.json del agente.
    /// </summary>
    public class AutomationConfig
    {
        /// <summary>
        /// Obtiene la información de las propiedades del proyecto.
        /// </summary>
        public AutomationProperties ProjectProperties { get; set; }
    }
}
