namespace SelnoTix.Domain.ServiceInterfaces.Resources
{
    using System.ComponentModel;
    using System.Globalization;
    using System.Resources;

    [System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCode]
    internal class DTOFlightDraftTextResources
    {
        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        internal DTOFlightDraftTextResources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("SelnoTix.Domain.ServiceInterfaces.Resources.DTOFlightDraftTextResources", typeof(DTOFlightDraftTextResources).Assembly);
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string IN_PROGRESS
        {
            get { return ResourceManager.GetString("IN_PROGRESS", resourceCulture); }
        }

        internal static string NOT_READY
        {
            get { return ResourceManager.GetString("NOT_READY", resourceCulture); }
        }

        internal static string PERMIT_MISSING
        {
            get { return ResourceManager.GetString("PERMIT_MISSING", resourceCulture); }
        }

        internal static string READY
        {
            get { return ResourceManager.GetString("READY", resourceCulture); }
        }

        internal static string WAITING
        {
            get { return ResourceManager.GetString("WAITING", resourceCulture); }
        }
    }
}
