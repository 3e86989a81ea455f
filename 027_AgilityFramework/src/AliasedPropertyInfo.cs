/*
 * Links one property of a process step to its AliasId and alias name, together with its filtered
 * property info and property type. Assigning AliasId raises AliasUpdatedEventhandler with the old
 * and new ids.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace AgilityFramework
{
    public class AliasedPropertyInfo
    {
        public delegate void AliasUpdatedDelegate(object sender, System.EventArgs e, AliasId oldAliasId, AliasId newAliasId);

        public event AliasUpdatedDelegate AliasUpdatedEventhandler;

        public AliasedPropertyInfo()
        {
        }

        /// <summary>
        /// Builds the AliasId from the sequence and step GUIDs plus the property's name;
        /// propertyInfo must not be null.
        /// </summary>
        public AliasedPropertyInfo(Guid? sequenceGuid, Guid? stepGuid, FilteredPropertyInfo propertyInfo, PropertieType type, string propertyAlias) : this(new AliasId(sequenceGuid, stepGuid, propertyInfo.Name), propertyInfo, type, propertyAlias)
        {
        }

        private AliasedPropertyInfo(AliasId aliasId, FilteredPropertyInfo filteredPropertyInfo, PropertieType type, string propertyAlias)
        {
            this.aliasId = aliasId;
            this.filteredPropertyInfo = filteredPropertyInfo;
            this.PropertyType = type;
            this.PropertyAlias = propertyAlias;
        }

        public AliasId AliasId
        {
            // Raises the event on every assignment, even when the new id equals the old one, with
            // null EventArgs.
            set
            {
                var oldAliasId = aliasId;
                aliasId = value;
                AliasUpdated(this, null, oldAliasId,value);
            }
            get => aliasId;
        }

        /// <summary>
        /// Returns the shared list from AliasDictionairy, so its contents change whenever any
        /// caller reads either variable-string property there.
        /// </summary>
        public List<string> VariablesString => AliasDictionairy.AllowedVariablesString;

        public FilteredPropertyInfo FilteredPropertyInfo
        {
            get => this.filteredPropertyInfo;
            set => this.filteredPropertyInfo = value;
        }

        /// <summary>
        /// Get-only, so it is set only by the constructors; the parameterless one leaves it at its
        /// default.
        /// </summary>
        public PropertieType PropertyType { get; }

        public string PropertyAlias { get; }
        private AliasId aliasId;
        private FilteredPropertyInfo filteredPropertyInfo;

        private void AliasUpdated(object sender, System.EventArgs e, AliasId oldAliasId, AliasId newAliasId)
        {
            if (AliasUpdatedEventhandler != null)
            {
                AliasUpdatedEventhandler(sender, e, oldAliasId, newAliasId);
            }
        }
    }
}
