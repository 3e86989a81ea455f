using System;
using System.Collections.Generic;

namespace AgilityDataManagement.Models.AgilityProject
{
    /// <summary>
    /// Delega la configuración de la automatización a ejecutar en caso de ser multi tarea.
    /// </summary>
    public class AutomationSetting
    {
        private string _id = Guid.NewGuid().ToString();
        private string _type = "List";
        private static readonly List<string> ComboBoxItemsDefinition = new List<string>
        {
            "String",
            "WorkQueue",
            "List",
            "Integer",
            "Dictionary",
        };

        /// <summary>
        /// Obtiene una lista current de los tipos de variables seleccionables.
        /// </summary>
        public static List<string> ComboBoxItems => ComboBoxItemsDefinition;

        /// <summary>
        /// Obtiene o define el identificador de la configuración.
        /// </summary>
        public string Id
        {
            get => _id;
            set => _id = value;
        }

        /// <summary>
        /// Obtiene o define el tipo de configuración.
        /// </summary>
        public string Type
        {
            get => _type;
            set => _type = value;
        }

        /// <summary>
        /// Obtiene o define el nombre de la propiedad de configuración.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Obtiene o define el valor de la configuración.
        /// </summary>
        public string Value { get; set; }
    }
}
