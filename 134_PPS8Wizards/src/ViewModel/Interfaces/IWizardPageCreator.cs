/*
 * Creates one wizard page view model each time it is called.
 */
using MVVMWizard;

namespace PPS8Wizards.ViewModel.Interfaces
{
    public interface IWizardPageCreator
    {
        WizardPageViewModelBase CreateWizardPage();
    }
}
