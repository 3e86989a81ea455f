using System;
using System.Reflection;
using System.Xml.Serialization;

namespace AgilityFramework {
    public class FilteredPropertyInfo {
        [XmlIgnore] private Type propertyType;

        [XmlIgnore]readonly object baseClass;
        [XmlIgnore]readonly PropertyInfo propertyInfo;

        [XmlIgnore] private string propertyTypeAsString;

        public FilteredPropertyInfo()
            : this(null, null) {
        }

        public FilteredPropertyInfo(PropertyInfo propertyInfo, object sender) {
            if (propertyInfo == null) return;

            this.propertyInfo = propertyInfo;

            Name = propertyInfo.Name;

            if (Name.Contains("	->")) return;

            PropertyAttributes = propertyInfo.Attributes;
            Value = null;

            if (sender != null) {
                baseClass = sender;
                Value = propertyInfo.GetValue(sender, null);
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
                var type = propertyType;
                return type;
            }

            set {
                propertyType = value;

                var type = PropertyTypeAsString;

                if (value != null && !value.FullName.Equals(type))
                    PropertyTypeAsString = value.FullName;
            }
        }

        /// <summary>
        /// Property Type 
        /// </summary>
        public string PropertyTypeAsString {
            get {
                var type = propertyTypeAsString;
                return type;
            }
            set {
                propertyTypeAsString = value;

                var type = PropertyType;

                if (value != null && !value.Equals(type?.FullName))
                    PropertyType = Type.GetType(value);
            }
        }

        public void SetValue(string value) {
            if (propertyInfo == null) return;

            propertyInfo.SetValue(baseClass, value);
        }
    }
}
