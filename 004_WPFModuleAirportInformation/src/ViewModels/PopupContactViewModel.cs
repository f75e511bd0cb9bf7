/*
 * Backs the contact popup: it holds the contact being edited and the popup mode, and each of its
 * three buttons ends in a single closing call on the popup handler with a mode, a result and the
 * contact. Save sends the current mode with Ok, Delete always sends Delete with Ok, and Cancel
 * sends the current mode with Cancel. TearDownViewModel clears Data and resets the mode to None,
 * so a reused instance starts empty.
 */
using MvvmFoundation;
using MvvmFoundation.PopupHandling;
using MvvmFoundation.PopupHandling.Enums;

namespace WPFModule.AirportInformation.ViewModels
{
    public class PopupContactViewModel: NotifyPropertyChanged, IPopupViewModel
    {
        #region Fields
        private WPFModule.AirportInformation.Services.Contact  _data;
        private EPopupMode _popupMode;

        private PopupHandling.IPopupHandler _popupHandler;
        #endregion


        #region Properties
        public WPFModule.AirportInformation.Services.Contact Data
        {
            get { return _data; }
            set { Set(() => Data, ref _data, value); }
        }

        public EPopupMode PopupMode
        {
            get { return _popupMode; }
            set { Set(() => PopupMode, ref _popupMode, value); }
        }
        #endregion

        public PopupContactViewModel(PopupHandling.IPopupHandler popupHandler)
        {
            _popupHandler = popupHandler;
        }

        #region IPopupViewModel Members
        public void BuildUpViewModel()
        {
        }
        
        public void TearDownViewModel()
        {
            Data = null;
            PopupMode = EPopupMode.None;
        }
        #endregion

        #region commands
        public SyncCommand CommandSaveAndClose
        {
            // Each read of the property builds a new SyncCommand bound to the same execute and
            // can-execute methods.
            get { return new SyncCommand(CommandSaveAndCloseExecute, CommandSaveAndCloseCanExecute); }
        }

        private bool CommandSaveAndCloseCanExecute()
        {
            // Save is enabled only for a dirty contact; with no Data the null-conditional yields
            // null, and ?? turns it into false.
            return Data?.IsDirty()??false;
        }

        private void CommandSaveAndCloseExecute()
        {
            _popupHandler.RaiseContactPopupClosing(PopupMode, EPopupResult.Ok, Data);
        }




        public SyncCommand CommandDeleteAndClose
        {
            get { return new SyncCommand(CommandDeleteAndCloseExecute, CommandDeleteAndCloseCanExecute); }
        }

        private bool CommandDeleteAndCloseCanExecute()
        {
            return true;
        }

        private void CommandDeleteAndCloseExecute()
        {
            // The Delete mode is sent whatever PopupMode holds, so the handler sees a deletion
            // even from a Create popup.
            _popupHandler.RaiseContactPopupClosing(EPopupMode.Delete, EPopupResult.Ok, Data);
        }





        public SyncCommand CommandCancelAndClose
        {
            get { return new SyncCommand(CommandCancelAndCloseExecute, CommandCancelAndCloseCanExecute); }
        }

        private bool CommandCancelAndCloseCanExecute()
        {
            return true;
        }

        internal void CommandCancelAndCloseExecute()
        {
            // Data is passed along with the Cancel result, so the receiver gets the edited
            // instance and decides what to do with it.
            _popupHandler.RaiseContactPopupClosing(PopupMode, EPopupResult.Cancel, Data);
        }
        #endregion
    }
}
