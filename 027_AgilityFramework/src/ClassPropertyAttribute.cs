/*
 * An attribute carrying one optional Alias string, null unless set; with no AttributeUsage
 * declared it may go on any target, once per target.
 */
using System;

namespace AgilityFramework {
    public class ClassPropertyAttribute : Attribute {
        #region global var

        private string AliasField;

        public ClassPropertyAttribute() { }

        #endregion

        #region global properties

        public string Alias {
            get {
                return AliasField;
            }
            set => AliasField = value;
        }

        #endregion
    }
}
