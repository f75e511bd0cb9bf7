/*
 * Shows AirportInformationViewModel as the module's current view and opens the contact popup when
 * the popup handler raises its events. BuildUpViewModel subscribes to three handler events and
 * TearDownViewModel removes those same three, so the calls must come in pairs; building up twice
 * would open a popup twice per event. Creating and updating a contact both reuse one popup view
 * model and differ only in its mode.
 */
using MvvmFoundation;
using MvvmFoundation.PopupHandling;
using MvvmFoundation.PopupHandling.Enums;
using WPFModule.AirportInformation.PopupHandling;
using WPFModule.AirportInformation.Services;
using WPFModule.AirportInformation.Services.DataAccess;

namespace WPFModule.AirportInformation.ViewModels
{
    /// <summary>
    /// This is the main viewmodel for this module. It requires a popup handler.
    /// </summary>
    public class MainViewModel : AbstractMainViewModel
    {
        /// <summary>
        /// Reads the base class's handler as the module-specific interface that declares the
        /// contact events.
        /// </summary>
        private IPopupHandler _popupHandler => (IPopupHandler)_basePopupHandler;

        public MainViewModel(ViewModelCollection viewModels, IPopupHandler popupHandler) : base(viewModels, popupHandler)
        {
        }

        public override void SetInitialViewModel()
        {
            CurrentViewModel = ViewModels.GetViewModel(typeof(AirportInformationViewModel)) as AirportInformationViewModel;
        }

        public override void BuildUpViewModel()
        {
            _popupHandler.ClosePopup += ClosePopup;
            _popupHandler.CreateContact += CreateContact;
            _popupHandler.UpdateContact += UpdateContact;
        }

        private void ClosePopup(object sender)
        {
            // Setting the popup view model to null closes the current popup.
            CurrentPopupViewModel = null;
        }

        public override void TearDownViewModel()
        {
            _popupHandler.ClosePopup -= ClosePopup;
            _popupHandler.CreateContact -= CreateContact;
            _popupHandler.UpdateContact -= UpdateContact;

        }

        private void CreateContact(IContact data)
        {
            var popup = ViewModels.GetViewModel(typeof(PopupContactViewModel)) as PopupContactViewModel;
            popup.PopupMode = EPopupMode.Create;
            // The cast requires the event to pass a Contact; any other IContact implementation
            // throws InvalidCastException here.
            popup.Data = (Contact)data;
            // Assigned last, so the popup is shown only after its mode and data are already set.
            CurrentPopupViewModel = popup;
        }

        private void UpdateContact(IContact data)
        {
            var popup = ViewModels.GetViewModel(typeof(PopupContactViewModel)) as PopupContactViewModel;
            popup.PopupMode = EPopupMode.Edit;
            popup.Data = (Contact)data;
            CurrentPopupViewModel = popup;
        }
    }
}
