/*
 * Exposes the assembly's internal resource strings as public static properties. Each getter reads
 * its string through the resource manager at the time of access, so it follows the resource
 * culture current at that moment.
 */
namespace SelnoTix.FlightPlanning.Layout.Resources
{
    public static class TextResourceStatic
    {
        public static string Cancel
        {
            get { return TextResources.Cancel; }
        }
        public static string InsertLayoutName
        {
            get { return TextResources.InsertLayoutName; }
        }

        /// <summary>
        /// Format string with one argument, the path of the unreadable layout file.
        /// </summary>
        public static string LayoutCannotBeRead
        {
            get { return TextResources.LayoutCannotBeRead; }
        }
        public static string LayoutCannotBeOverwritten
        {
            get { return TextResources.LayoutCannotBeOverwritten; }
        }
        /// <summary>
        /// Formatted with the deleted layout's name first and the name of the layout applied next
        /// second.
        /// </summary>
        public static string LayoutDeleted
        {
            get { return TextResources.LayoutDeleted; }
        }
        /// <summary>
        /// The data provider formats this with a file path, while LayoutHandler formats the same
        /// underlying text with a layout name.
        /// </summary>
        public static string LayoutNameFailure
        {
            get { return TextResources.LayoutNameFailure; }
        }
        public static string LayoutSaved
        {
            get { return TextResources.LayoutSaved; }
        }
        public static string LayoutWillBeOverwritten
        {
            get { return TextResources.LayoutWillBeOverwritten; }
        }

        public static string Load
        {
            get { return TextResources.Load; }
        }

        public static string MessageBoxDeleteLayoutAreYouSure
        {
            get { return TextResources.MessageBoxDeleteLayoutAreYouSure; }
        }
        /// <summary>
        /// Formatted with the name of the layout about to be deleted; the dialog's title comes from
        /// MessageBoxDeleteLayoutAreYouSure.
        /// </summary>
        public static string MessageBoxWouldYouLikeToDeleteLayout
        {
            get { return TextResources.MessageBoxWouldYouLikeToDeleteLayout; }
        }
        public static string RibbonButtonDeleteLayout
        {
            get { return TextResources.RibbonButtonDeleteLayout; }
        }

        public static string RibbonButtonLoadLayout
        {
            get { return TextResources.RibbonButtonLoadLayout; }
        }

        public static string RibbonButtonResetCurrentLayout
        {
            get { return TextResources.RibbonButtonResetCurrentLayout; }
        }

        public static string RibbonButtonSaveLayout
        {
            get { return TextResources.RibbonButtonSaveLayout; }
        }

        public static string RibbonOptionsGroupTitle
        {
            get { return TextResources.RibbonOptionsGroupTitle; }
        }
        public static string RibbonPageGroupTitle
        {
            get { return TextResources.RibbonPageGroupTitle; }
        }
        public static string RibbonPageTitle
        {
            get { return TextResources.RibbonPageTitle; }
        }

        /// <summary>
        /// Also serves as the title of the save-layout dialog.
        /// </summary>
        public static string Save
        {
            get { return TextResources.Save; }
        }

        public static string SelectLayoutToLoad
        {
            get { return TextResources.SelectLayoutToLoad; }
        }

        /// <summary>
        /// Formatted with the file path when a layout file's Content element yields no layout text.
        /// </summary>
        public static string LayoutXtraSerializerFailure
        {
            get { return TextResources.LayoutXtraSerializerFailure; }
        }
    }
}
