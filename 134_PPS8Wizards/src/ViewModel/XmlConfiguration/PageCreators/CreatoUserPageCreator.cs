/*
 * Maps a CreateUserPage element of the wizard XML to a CreateUserPageViewModel. XmlWizardFactory
 * registers it under that key, so the class name never appears in the configuration.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class CreatoUserPageCreator : XmlWizardPageCreator
    {
        public CreatoUserPageCreator(XElement element) : base(element)
        {
        }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // Header, StepName and PageDescription were filled by the base constructor from the
            // element or from the defaults below.
            return new CreateUserPageViewModel(this.Header, this.StepName, this.PageDescription);
        }

        public override string DefaultHeader
        {
            get { return DefaultStrings.CREATE_USER_PAGE_DEFAULT_HEADER; }
        }

        public override string DefaultStepName
        {
            get { return DefaultStrings.CREATE_USER_PAGE_DEFAULT_STEPNAME; }
        }

        public override string DefaultPageDescription
        {
            get { return DefaultStrings.CREATE_USER_PAGE_DEFAULT_DESCRIPTION; }
        }
    }
}
