using GalaSoft.MvvmLight;

namespace SelnoTix.UIInfrastructure.ViewModels
{
    /// <summary>
    /// Base of the shell's and the modules' view models. The shell calls OnClose when it closes
    /// the tab that shows the view model.
    /// </summary>
    public abstract class ASViewModelBase : ViewModelBase
    {
        public virtual void OnClose()
        {
        }

        /// <summary>
        /// Called when the main window is closing.
        /// </summary>
        public virtual void OnClosing()
        {
        }
    }
}
