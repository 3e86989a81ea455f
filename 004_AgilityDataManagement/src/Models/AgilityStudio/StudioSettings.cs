namespace AgilityDataManagement.Models.AgilityStudio
{
    /// <summary>
    /// Entrega la configuración de Automation Studio.
    /// </summary>
    public class StudioSettings
    {
        /// <summary>
        /// Delega la propiedad de la dirección del workspace del Agility Studio.
        /// </summary>
        public string PathWorkSpace { get; set; }
    }
}
