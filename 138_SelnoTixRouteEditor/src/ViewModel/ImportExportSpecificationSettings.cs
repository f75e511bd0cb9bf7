using RouteImportExportUtility;

namespace SelnoTix.RouteEditor.ViewModel
{
    using SelnoTix.RouteEditor.ViewModel.Helpers;

    using SelnoTix.Utility.ASIoUtility;

    /// <summary>
    /// The import export specification settings.
    /// </summary>
    public class ImportExportSpecificationSettings
    {
        /// <summary>
        /// Gets or sets a value indicating whether should ok button be visible.
        /// </summary>
        public bool ShouldOkButtonBeVisible { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether should cancel button be visible.
        /// </summary>
        public bool ShouldCancelButtonBeVisible { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether should save as button be visible.
        /// </summary>
        public bool ShouldSaveAsButtonBeVisible { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether should browse specifications button be visible.
        /// </summary>
        public bool ShouldBrowseSpecificationsButtonBeVisible { get; set; }

        /// <summary>
        /// Gets or sets the default specifications folder.
        /// </summary>
        public ASDirectory DefaultSpecificationsFolder { get; set; }
    }
}
