using MvvmFoundation.PopupHandling.Delegates;

namespace MvvmFoundation.PopupHandling
{
    /// <summary>
    /// The events every module's popup handler carries: a popup asks to be closed.
    /// </summary>
    public interface IBasicPopupHandler
    {
        event ClosePopupEventDelegate ClosePopup;

        void RaiseClosePopup(object sender);
    }

    /// <summary>
    /// A view model shown as the main view model's popup.
    /// </summary>
    public interface IPopupViewModel : IViewModel
    {
    }
}
