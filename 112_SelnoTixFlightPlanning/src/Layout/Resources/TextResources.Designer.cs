using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

namespace SelnoTix.FlightPlanning.Layout.Resources
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [DebuggerNonUserCode]
    internal class TextResources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal TextResources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("SelnoTix.FlightPlanning.Layout.Resources.TextResources", typeof(TextResources).Assembly);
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

        internal static string Cancel
        {
            get { return ResourceManager.GetString("Cancel", resourceCulture); }
        }

        internal static string InsertLayoutName
        {
            get { return ResourceManager.GetString("InsertLayoutName", resourceCulture); }
        }

        internal static string LayoutCannotBeOverwritten
        {
            get { return ResourceManager.GetString("LayoutCannotBeOverwritten", resourceCulture); }
        }

        internal static string LayoutCannotBeRead
        {
            get { return ResourceManager.GetString("LayoutCannotBeRead", resourceCulture); }
        }

        internal static string LayoutDeleted
        {
            get { return ResourceManager.GetString("LayoutDeleted", resourceCulture); }
        }

        internal static string LayoutNameFailure
        {
            get { return ResourceManager.GetString("LayoutNameFailure", resourceCulture); }
        }

        internal static string LayoutSaved
        {
            get { return ResourceManager.GetString("LayoutSaved", resourceCulture); }
        }

        internal static string LayoutWillBeOverwritten
        {
            get { return ResourceManager.GetString("LayoutWillBeOverwritten", resourceCulture); }
        }

        internal static string LayoutXtraSerializerFailure
        {
            get { return ResourceManager.GetString("LayoutXtraSerializerFailure", resourceCulture); }
        }

        internal static string Load
        {
            get { return ResourceManager.GetString("Load", resourceCulture); }
        }

        internal static string MessageBoxDeleteLayoutAreYouSure
        {
            get { return ResourceManager.GetString("MessageBoxDeleteLayoutAreYouSure", resourceCulture); }
        }

        internal static string MessageBoxWouldYouLikeToDeleteLayout
        {
            get { return ResourceManager.GetString("MessageBoxWouldYouLikeToDeleteLayout", resourceCulture); }
        }

        internal static string RibbonButtonDeleteLayout
        {
            get { return ResourceManager.GetString("RibbonButtonDeleteLayout", resourceCulture); }
        }

        internal static string RibbonButtonLoadLayout
        {
            get { return ResourceManager.GetString("RibbonButtonLoadLayout", resourceCulture); }
        }

        internal static string RibbonButtonResetCurrentLayout
        {
            get { return ResourceManager.GetString("RibbonButtonResetCurrentLayout", resourceCulture); }
        }

        internal static string RibbonButtonSaveLayout
        {
            get { return ResourceManager.GetString("RibbonButtonSaveLayout", resourceCulture); }
        }

        internal static string RibbonOptionsGroupTitle
        {
            get { return ResourceManager.GetString("RibbonOptionsGroupTitle", resourceCulture); }
        }

        internal static string RibbonPageGroupTitle
        {
            get { return ResourceManager.GetString("RibbonPageGroupTitle", resourceCulture); }
        }

        internal static string RibbonPageTitle
        {
            get { return ResourceManager.GetString("RibbonPageTitle", resourceCulture); }
        }

        internal static string Save
        {
            get { return ResourceManager.GetString("Save", resourceCulture); }
        }

        internal static string SelectLayoutToLoad
        {
            get { return ResourceManager.GetString("SelectLayoutToLoad", resourceCulture); }
        }
    }
}
