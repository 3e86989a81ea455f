using System;

namespace AgilityFramework {
    /// <summary>
    /// A variable of the automation, as listed in <see cref="AliasDictionairy.Variables"/>.
    /// </summary>
    public class Variable {
        public enum TypeVariable {
            Number,
            Boolean,
            Datetime,
            Json,
            Xml,
            List,
            Object,
            String
        }

        public string Name { get; set; }

        public string Type { get; set; }

        public string FirstValue { get; set; }

        public string Description { get; set; }

        /// <summary>
        /// The kind named by <see cref="Type"/>; a text that names none is a String.
        /// </summary>
        public TypeVariable TypeVar =>
            Enum.TryParse(Type, true, out TypeVariable typeVariable) ? typeVariable : TypeVariable.String;
    }
}
