/*
 * Maps an ExitPage element of the wizard XML to an ExitPageViewModel. The exit-page default
 * strings cover a missing Header or StepName attribute or a missing Description child.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class ExitPageCreator : XmlWizardPageCreator
    {
        public ExitPageCreator(XElement element) : base(element)
        {
        }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // The values passed here were fixed when the base constructor read the element.
            return new ExitPageViewModel(this.Header, this.StepName, this.PageDescription);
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
