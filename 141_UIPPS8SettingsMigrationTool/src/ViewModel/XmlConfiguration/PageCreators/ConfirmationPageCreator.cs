/*
 * Builds the confirmation page view model for a "ConfirmationPage" element in the wizard XML. It
 * passes on the header, step name and description that the base class resolved from the element.
 * The three default properties supply the values the element leaves out.
 */
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators
{
    public class ConfirmationPageCreator : XmlWizardPageCreator
    {
        public ConfirmationPageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            ConfirmationPageViewModel page = new ConfirmationPageViewModel(Header, StepName, PageDescription);
            return page;
        }
        /// <summary>
        /// The base constructor reads this whenever the element has no Header attribute.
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
