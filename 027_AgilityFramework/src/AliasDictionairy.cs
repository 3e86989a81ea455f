/*
 * Keeps process-wide static state for alias handling: a map from AliasId (sequence, step,
 * property) to an alias name, the declared Variable list, and name-to-value stores for global,
 * form and config-parameter variables. RegisterOutputs2 reflects over a step's public properties
 * and looks up each one's alias in the map. It checks the value against the matching Variable
 * through ValidateTypeVariable and writes the string result into the global store. Every member is
 * static, so all callers share the same collections.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace AgilityFramework
{
    /// <summary>
    /// Manages the aliases.
    /// </summary>
    public class AliasDictionairy
    {
        /// <summary>
        /// Raised by RegisterOutputs2 with the alias and a "value is type" message whenever
        /// ValidateTypeVariable rejects a value; the value is still stored afterwards.
        /// </summary>
        public static EventHandler<string> OnVariableTypeError;

        /// <summary>
        /// One list shared by both string properties below, so each get clears and refills it, and
        /// a reference returned earlier changes on the next get.
        /// </summary>
        private static List<string> variablesString = new List<string>();

        private static List<Variable> variables;

        public static List<string> VariablesString
        {
            get
            {
                // Yields an empty entry plus the global-variable prefix joined to every Variable
                // name. The blank default Variable also contributes the bare prefix.
                variablesString.Clear();
                variablesString.Add(string.Empty);

                Variables.ForEach(variable => variablesString.Add(Constants.SigGlobalVarible + variable.Name));
                variablesString.Sort();
                return variablesString;
            }
        }
        public static List<string> AllowedVariablesString
        {
            get
            {
                variablesString.Clear();
                variablesString.Add(string.Empty);

                Variables.ForEach(variable => variablesString.Add(Constants.SigGlobalVarible + variable.Name));
                variablesString.Sort();
                return variablesString;
            }
        }
        /// <summary>
        /// Created on first read holding one blank Variable, so lookups and the string lists never
        /// see a null collection unless a caller assigns null.
        /// </summary>
        public static List<Variable> Variables
        {
            get => variables ??
                   (variables = new List<Variable>
                   {
                    new Variable {
                        Name = string.Empty,
                        Type = string.Empty,
                        FirstValue = string.Empty,
                        Description = string.Empty
                    }
                   });
            set => variables = value;
        }

        private static List<DebugVariable> debugvariables;

        /// <summary>
        /// Same lazy pattern as Variables: the first read creates a list with one blank
        /// DebugVariable.
        /// </summary>
        public static List<DebugVariable> DebugVariables
        {
            get => debugvariables ??
                   (debugvariables = new List<DebugVariable>
                   {
                    new DebugVariable {
                        Name = string.Empty,
                        Value = string.Empty,
                    }
                   });
            set => debugvariables = value;
        }
        [XmlIgnore] private static readonly Dictionary<AliasId, string> AliasIdToAliasDictionaryInstance =
            SingletonHelper<Dictionary<AliasId, string>>.Instance;
        private static readonly object LockObject = new object();

        [XmlIgnore]
        public static Dictionary<AliasId, string> GetAliasIdToAliasDictionaryInstance
        {
            get
            {
                // The lock covers only handing out the reference; reads or writes made through the
                // returned dictionary happen outside it.
                lock (LockObject) { return AliasIdToAliasDictionaryInstance; }
            }
            // Merges rather than replaces. Keys in value are added or overwritten, keys absent
            // from value stay, and a null value is ignored.
            set
            {
                if (value == null)
                {
                    return;
                }

                lock (LockObject)
                {
                    foreach (KeyValuePair<AliasId, string> pair in value)
                    {
                        if (AliasIdToAliasDictionaryInstance.TryGetValue(pair.Key, out string currentValue))
                        {
                            if (currentValue == pair.Value)
                                continue;

                            AliasIdToAliasDictionaryInstance[pair.Key] = pair.Value;
                        }
                        else
                        {
                            AliasIdToAliasDictionaryInstance[pair.Key] = pair.Value;
                        }
                    }
                }
            }
        }

        [XmlIgnore]
        public static Dictionary<string, string> GetGlobalVariables
        {
            get
            {
                return GlobalVariables;
            }
        }

        [XmlIgnore]
        public static Dictionary<string, string> GetFormVariables
        {
            get
            {
                return FormVariables;
            }
        }

        [XmlIgnore]
        public static Dictionary<string, string> GetConfigParamsVariables
        {
            get
            {
                return ConfigParamsVariables;
            }
        }


        [XmlIgnore] private static readonly Dictionary<string, string> GlobalVariables = new Dictionary<string, string>();
        [XmlIgnore] private static readonly Dictionary<string, string> FormVariables = new Dictionary<string, string>();
        [XmlIgnore] private static readonly Dictionary<string, string> ConfigParamsVariables = new Dictionary<string, string>();

        static AliasDictionairy()
        {
        }

        private AliasDictionairy()
        {
        }

        /// <summary>
        /// Register all output variables of the specified process step.
        /// </summary>
        /// <param name="processStep">The process step whose output should be registered.</param>
        /// <param name="startNodeGuid">The GUID of the process step that starts executing.</param>
        public static void RegisterOutputs2(IProcessStep processStep, Guid startNodeGuid)
        {

            Type stepType = processStep.GetType();

            // Get the list of property infos for the process step identified by the two guids (a process step type can have many instances)
            PropertyInfo[] propertyInfos = stepType.GetProperties(); ;

            foreach (PropertyInfo propertyInfo in propertyInfos)
            {
                // Keys for outputs carry no sequence GUID, so only map entries registered with a
                // null sequence part match here.
                var aliasId = new AliasId(null, processStep.ProcessStepId, propertyInfo.Name);

                // Properties with no alias entry, or a blank alias, are not outputs and are
                // skipped.
                if (!GetAliasIdToAliasDictionaryInstance.ContainsKey(aliasId))
                    continue;

                if (!GetAliasIdToAliasDictionaryInstance.TryGetValue(aliasId, out string alias) || string.IsNullOrWhiteSpace(alias))
                    continue;

                var instanceValue = propertyInfo.GetValue(processStep, null);
                // The alias may carry the global-variable prefix; its first character is dropped
                // before comparing it with Variable names, which are stored without the prefix.
                var variable = Variables.FirstOrDefault(x => x?.Name?.Equals(alias.StartsWith(Constants.SigGlobalVarible) ? alias.Substring(1) : alias) == true);

                // On failure, value holds a fallback (for example "0" for a Number), or the raw
                // string when no Variable matched. It is logged and reported but still written
                // below.
                if (!ValidateTypeVariable(variable, instanceValue, out string value, out string type))
                {
                    AgilityLog.Log.StaticError("Type variabe invalid", "AliasDictionairy.RegisterOutputs2",
                        $"Type invalid,the value's type is not match with varible's type,value:{instanceValue},buy it is {type}, alias [{alias}]", String.Empty);
                    OnVariableTypeError?.Invoke(alias, instanceValue + " is " + type);
                }

                if (alias.StartsWith(Constants.SigGlobalVarible))
                    alias = alias.Substring(1);

                // Remove before Add replaces any earlier value for the name without Add throwing
                // on a duplicate key.
                GetGlobalVariables.Remove(alias);
                GetGlobalVariables.Add(alias, value);
            }
        }

        /// <summary>
        /// Converts propertysValue to the string stored for variable and reports whether it fits
        /// variable.TypeVar. type receives the declared type, or "null" when there is no named
        /// variable. Example: Number with "abc" yields value "0" and false; Number with "12.5"
        /// yields "12.5" and true.
        /// </summary>
        public static bool ValidateTypeVariable(Variable variable, object propertysValue, out string value, out string type)
        {
            value = Convert.ToString(propertysValue);
            type = "null";

            bool isValid = true;

            // No matching Variable, or one without a name: value stays the plain conversion and
            // the result is false.
            if (variable?.Name == null)
                return false;

            type = variable.Type;

            // A null String value is valid and becomes an empty string, not the text of null.
            if (variable.TypeVar == Variable.TypeVariable.String && propertysValue == null)
            {
                value = string.Empty;
                return true;
            }

            switch (variable.TypeVar)
            {
                case Variable.TypeVariable.Number:
                    // Parsing uses the current culture, so decimal separators follow the machine's
                    // settings.
                    if (!Decimal.TryParse(propertysValue?.ToString(), out _))
                    {
                        propertysValue = 0;
                        isValid = false;
                    }
                    break;
                case Variable.TypeVariable.Boolean:
                    if (!Boolean.TryParse(propertysValue?.ToString(), out _))
                    {
                        // Convert.ToString turns this fallback into "False".
                        propertysValue = false;
                        isValid = false;
                    }
                    break;
                case Variable.TypeVariable.Datetime:
                    if (!DateTime.TryParse(propertysValue?.ToString(), out _))
                    {
                        propertysValue = (DateTime.Now.Ticks).ToString();
                        isValid = false;
                    }
                    break;
                // A null value makes ToString throw inside the try, so null Json, like unparsable
                // text, falls back to "{}" with false.
                case Variable.TypeVariable.Json:
                    try
                    {
                        Newtonsoft.Json.Linq.JObject.Parse(propertysValue.ToString());
                    }
                    catch (Exception)
                    {
                        propertysValue = "{}";
                        isValid = false;
                    }
                    break;
                case Variable.TypeVariable.Xml:
                    try
                    {
                        var xml = new System.Xml.XmlDocument();
                        // Used only to test that the text parses as XML; the document is then
                        // discarded. A null value is caught the same way as malformed text.
                        xml.LoadXml(propertysValue.ToString());
                        xml = null;
                    }
                    catch (Exception)
                    {
                        propertysValue = "<xmlString></xmlString>";
                        isValid = false;
                    }
                    break;
                // List and Object values are accepted as is and stored through Convert.ToString.
                case Variable.TypeVariable.List:
                    break;
                case Variable.TypeVariable.Object:
                    break;
                case Variable.TypeVariable.String:
                    if (propertysValue.ToString() == null)
                    {
                        propertysValue = string.Empty;
                        isValid = false;
                    }
                    break;

                // An unrecognised TypeVar returns true with value left as the plain conversion
                // from the top of the method.
                default:
                    return isValid;
            }

            // Re-converts because propertysValue may have been replaced by a fallback in the
            // switch.
            value = Convert.ToString(propertysValue);
            return isValid;
        }

        public static void RemoveAllStoredVariables()
        {
            List<string> keys = GetGlobalVariables.Keys.ToList();
            foreach (string key in keys)
            {
            }
        }

        /// <summary>
        /// Only the global and form stores are emptied; config-parameter values and the alias map
        /// are kept.
        /// </summary>
        public static void Clear()
        {
            AliasDictionairy.GetGlobalVariables.Clear();
            AliasDictionairy.GetFormVariables.Clear();
        }
    }
}
