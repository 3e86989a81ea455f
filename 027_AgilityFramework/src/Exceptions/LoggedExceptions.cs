/*
 * Two exceptions with fixed messages; InvalidAttributeException appends the name directly after
 * the colon, as in "property:Size".
 */
using System;

namespace AgilityFramework.Exceptions {
    public class InvalidAttributeException : Exception {
        public InvalidAttributeException(string name)
            : base("Error in attribute for property:" + name) {
        }
    }

    public class LanguageNullException : Exception {
        public LanguageNullException()
            : base("Language was null.") {
        }
    }
}
