using GalaSoft.MvvmLight;

namespace MVVMWizard
{
    /// <summary>
    /// Base of the wizard programs' view models.
    /// </summary>
    public abstract class BaseViewModel : ViewModelBase
    {
    }
}
