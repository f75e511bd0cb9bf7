/*
 * Builds the preparation page view model for a "PreparationPage" element. The element's Header and
 * StepName attributes and its Description child override the preparation defaults below; the base
 * class resolves them when the creator is constructed.
 */
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators
{
    public class PreparationPageCreator : XmlWizardPageCreator
    {
        public PreparationPageCreator(XElement element) : base(element) { }

        public override WizardPageViewModelBase CreateWizardPage()
        {
            PreparationPageViewModel page = new PreparationPageViewModel(Header, StepName, PageDescription);
            return page;
        }

        /// <summary>
        /// The base constructor falls back to this when the element has no Header attribute.
        /// </summary>
        public override string DefaultHeader
        {
            get { return DefaultStrings.PREPARATION_PAGE_DEFAULT_HEADER; }
        }

        public override string DefaultStepName
        {
            get { return DefaultStrings.PREPARATION_PAGE_DEFAULT_STEPNAME; }
        }

        public override string DefaultPageDescription
        {
            get { return DefaultStrings.PREPARATION_PAGE_DEFAULT_DESCRIPTION; }
        }
    }
}
