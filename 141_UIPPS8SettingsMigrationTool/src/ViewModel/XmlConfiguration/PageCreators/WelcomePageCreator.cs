/*
 * Builds the welcome page view model for a "WelcomePage" element. Its header, step name and
 * description come from the element's attributes and Description child where present, and
 * otherwise from the welcome defaults below.
 */
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators
{
    public class WelcomePageCreator : XmlWizardPageCreator
    {
        public WelcomePageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            WelcomePageViewModel page = new WelcomePageViewModel(Header, StepName, PageDescription);
            return page;
        }

        /// <summary>
        /// The base constructor uses this when the element has no Header attribute.
        /// </summary>
        public override string DefaultHeader
        {
            get { return DefaultStrings.WELCOME_PAGE_DEFAULT_HEADER; }
        }

        public override string DefaultStepName
        {
            get { return DefaultStrings.WELCOME_PAGE_DEFAULT_STEPNAME; }
        }

        public override string DefaultPageDescription
        {
            get { return DefaultStrings.WELCOME_PAGE_DEFAULT_DESCRIPTION; }
        }
    }
}
