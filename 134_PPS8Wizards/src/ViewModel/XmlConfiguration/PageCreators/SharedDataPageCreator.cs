/*
 * Builds the shared-data-folder page from its XML element. It reads the path label, browse button
 * text and auto-import text from child elements of those names, and uses DefaultStrings values
 * when a lookup yields null.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class SharedDataPageCreator : XmlWizardPageCreator
    {
        private readonly string DefaultPathTxtBoxName = DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_PATH_TEXTBOX_TITLE;
        private readonly string DefaultBrowseButtonContent = DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_BROWSE_BUTTON_CONTENT;
        private readonly string DefaultAutoImportContent = DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_AUTO_IMPORT_CONTENT;

        public SharedDataPageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // The view model's constructor runs first, including its registered-folder lookup and
            // account listing, and only then does the object initializer assign these labels.
            return new ConfigureSharedDataPathViewModel(Header, StepName, PageDescription)
            {
                PathTextBoxName = TryGetElementValue("PathTextBoxName") ?? DefaultPathTxtBoxName,
                BrowseButtonContent = TryGetElementValue("BrowseButtonContent") ?? DefaultBrowseButtonContent,
                AutoImportContent = TryGetElementValue("AutoImportContent") ?? DefaultAutoImportContent
            };
        }

        public override string DefaultHeader { get { return DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_HEADER; } }

        public override string DefaultStepName { get { return DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_STEPNAME; } }

        public override string DefaultPageDescription { get { return DefaultStrings.SHARED_FOLDER_CONFIG_PAGE_DEFAULT_DESCRIPTION; } }
    }
}
