/*
 * Builds the exit page view model for an "ExitPage" element. Its header, step name and description
 * come from the element or, where the element lacks them, from the default strings below.
 */
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators
{
    public class ExitPageCreator : XmlWizardPageCreator
    {
        public ExitPageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            // The three values were already resolved by the base constructor before this is
            // called.
            return new ExitPageViewModel(Header, StepName, PageDescription);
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
