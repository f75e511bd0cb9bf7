/*
 * Turns a ConfirmationPage element from the wizard XML into a ConfirmationPageViewModel. The base
 * class has already resolved the header, step name and description from the element or from these
 * defaults.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class ConfirmationPageCreator : XmlWizardPageCreator
    {
        public ConfirmationPageCreator(XElement element) : base(element)
        {
        }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // Called by XmlWizardFactory right after construction, so the three values are already
            // final.
            return new ConfirmationPageViewModel(this.Header, this.StepName, this.PageDescription);
        }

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
