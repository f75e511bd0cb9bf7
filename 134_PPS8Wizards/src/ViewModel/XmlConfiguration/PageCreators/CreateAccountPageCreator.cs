/*
 * Maps a CreateAccountPage element of the wizard configuration to a CreateAccountPageViewModel,
 * supplying the default texts the base class falls back on when the element lacks a Header or
 * StepName attribute or a Description child.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration.PageCreators
{
    public class CreateAccountPageCreator : XmlWizardPageCreator
    {
        public CreateAccountPageCreator(XElement element) : base(element)
        {
        }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // Each call builds a fresh view model; the creator keeps no reference to it.
            return new CreateAccountPageViewModel(this.Header, this.StepName, this.PageDescription);
        }

        public override string DefaultHeader
        {
            get { return DefaultStrings.CREATE_ACCOUNT_PAGE_DEFAULT_HEADER; }
        }

        public override string DefaultStepName
        {
            get { return DefaultStrings.CREATE_ACCOUNT_PAGE_DEFAULT_STEPNAME; }
        }

        public override string DefaultPageDescription
        {
            get { return DefaultStrings.CREATE_ACCOUNT_PAGE_DEFAULT_DESCRIPTION; }
        }
    }
}
