namespace SelnoTix.Utilities.ASDesignPatterns
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class StringRessources
    {

        private static System.Resources.ResourceManager resourceMan;

        private static System.Globalization.CultureInfo resourceCulture;

        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal StringRessources()
        {
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    resourceMan = new System.Resources.ResourceManager("SelnoTix.Utilities.ASDesignPatterns.StringRessources", typeof(StringRessources).Assembly);
                }
                return resourceMan;
            }
        }
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static string ERR_EVENT_NOT_REGISTERED
        {
            get
            {
                return ResourceManager.GetString("ERR_EVENT_NOT_REGISTERED", resourceCulture);
            }
        }

        internal static string ERR_ALREADY_REGISTERED
        {
            get
            {
                return ResourceManager.GetString("ERR_ALREADY_REGISTERED", resourceCulture);
            }
        }

        internal static string ERR_NOT_SUBSCRIBING_FOR_EVENT
        {
            get
            {
                return ResourceManager.GetString("ERR_NOT_SUBSCRIBING_FOR_EVENT", resourceCulture);
            }
        }
        internal static string ERR_RE_ENTRY_DURING_NOTIFICATION
        {
            get
            {
                return ResourceManager.GetString("ERR_RE_ENTRY_DURING_NOTIFICATION", resourceCulture);
            }
        }

        internal static string ERR_DURING_NOTIFICATION
        {
            get
            {
                return ResourceManager.GetString("ERR_DURING_NOTIFICATION", resourceCulture);
            }
        }
    }
}
