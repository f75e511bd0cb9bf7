/*
 * Builds the account-selection page view model for a "SelectAccountsToMigratePage" element. It
 * uses the header, step name and description the base class took from the element, with the
 * default properties below covering any that are missing.
 */
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators
{
    public class SelectAccountsToMigratePageCreator : XmlWizardPageCreator
    {
        public SelectAccountsToMigratePageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            SelectAccountsToMigratePageViewModel page = new SelectAccountsToMigratePageViewModel(Header, StepName, PageDescription);
            return page;
        }

        /// <summary>
        /// The base constructor reads this only when the element has no Header attribute.
        /// </summary>
        public override string DefaultHeader
        {
            get { return DefaultStrings.EXIT_PAGE_DEFAULT_HEADER; }
        }

        public override string DefaultStepName
        {
            get { return DefaultStrings.EXIT_PAGE_DEFAULT_STEPNAME; }
        }

        public override string DefaultPageDescription
        {
            get { return DefaultStrings.EXIT_PAGE_DEFAULT_DESCRIPTION; }
        }
    }
}
