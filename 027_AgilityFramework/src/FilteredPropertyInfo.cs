/*
 * Snapshots one reflected property of an object: its name, attributes, current value and type, in
 * a form XmlSerializer can write, with the type also kept as a full-name string. The two type
 * properties update each other, and SetValue writes back through the stored PropertyInfo.
 */
using System;
using System.Reflection;
using System.Xml.Serialization;

namespace AgilityFramework {
    public class FilteredPropertyInfo {
        [XmlIgnore] private Type propertyType;

        [XmlIgnore]readonly object owner;
        [XmlIgnore]readonly PropertyInfo propertyInfo;

        [XmlIgnore] private string propertyTypeAsString;

        public FilteredPropertyInfo()
            : this(null, null) {
        }

        public FilteredPropertyInfo(PropertyInfo propertyInfo, object owner) {
            if (propertyInfo == null) return;

            this.propertyInfo = propertyInfo;

            Name = propertyInfo.Name;

            // Names containing this marker keep only Name; attributes, value and type are left
            // unset.
            if (Name.Contains("	->")) return;

            PropertyAttributes = propertyInfo.Attributes;
            Value = null;

            if (owner != null) {
                this.owner = owner;
                // Runs the getter now, so Value is the value at construction time; a throwing
                // getter makes the constructor throw.
                Value = propertyInfo.GetValue(owner, null);
            }

            PropertyType = propertyInfo.PropertyType;
        }

        public string Name { get; set; }

        public PropertyAttributes PropertyAttributes { get; set; }

        public object Value { get; set; }

        /// <summary>
        /// The type of Property.
        /// </summary>
        [XmlIgnore]public Type PropertyType {
            get {
                return propertyType;
            }

            set {
                propertyType = value;

                // The equality checks stop the two setters calling each other endlessly: setting
                // typeof(int) stores "System.Int32", whose setter sees it already matches and
                // stops.
                if (value != null && !value.FullName.Equals(PropertyTypeAsString))
                    PropertyTypeAsString = value.FullName;
            }
        }

        /// <summary>
        /// Property Type 
        /// </summary>
        public string PropertyTypeAsString {
            get {
                return propertyTypeAsString;
            }
            set {
                propertyTypeAsString = value;

                if (value != null && !value.Equals(PropertyType?.FullName))
                    PropertyType = Type.GetType(value);
            }
        }

        public void SetValue(string value) {
            if (propertyInfo == null) return;

            // The value is passed as a string, so only string-typed properties accept it; other
            // types make PropertyInfo.SetValue throw ArgumentException.
            propertyInfo.SetValue(owner, value);
        }
    }
}
