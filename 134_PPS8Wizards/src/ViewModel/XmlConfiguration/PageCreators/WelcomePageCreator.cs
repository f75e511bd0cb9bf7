/*
 * Builds the welcome page, which takes only the header, step name and description from the
 * configuration and supplies welcome-page defaults for them.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class WelcomePageCreator : XmlWizardPageCreator
    {
        public WelcomePageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // No child elements are read for this page.
            return new WelcomePageViewModel(Header, StepName, PageDescription);
        }

        public override string DefaultHeader { get { return DefaultStrings.WELCOME_PAGE_DEFAULT_HEADER; } }

        public override string DefaultStepName { get { return DefaultStrings.WELCOME_PAGE_DEFAULT_STEPNAME; } }

        public override string DefaultPageDescription { get { return DefaultStrings.WELCOME_PAGE_DEFAULT_DESCRIPTION; } }
    }
}
