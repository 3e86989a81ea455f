    /// <summary>
    /// Lazily creates and caches a ResourceManager for this assembly, with its base name taken from
    /// StringTable. It also keeps a culture setting that callers can read and replace through
    /// static methods.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal sealed class ResourceText
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal ResourceText()
        {
        }

        internal static global::System.Resources.ResourceManager GetResourceManager()
        {
            if ((resourceMan == null))
            {
                global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager(StringTable.GetString(1622782563), typeof(ResourceText).Assembly);
                resourceMan = temp;
            }
            return resourceMan;
        }

        internal static global::System.Globalization.CultureInfo GetCulture()
        {
            return resourceCulture;
        }

        /// <summary>
        /// Only stores the value. GetCulture returns it, and nothing in this class passes it to the
        /// resource manager.
        /// </summary>
        internal static void SetCulture(global::System.Globalization.CultureInfo value)
        {
            resourceCulture = value;
        }
    }
