namespace WPFModule.AirportInformation.PopupHandling
{
    using AirportInformation.Services;
    using MvvmFoundation.PopupHandling;
    using MvvmFoundation.PopupHandling.Delegates;
    using MvvmFoundation.PopupHandling.Enums;
    using System.Windows;

    /// <summary>
    /// Popup handler for details module.
    /// </summary>
    public class PopupHandler : IPopupHandler
    {
        #region "CONTACT POPUP"

        /// <summary>
        /// 
        /// </summary>
        public event CreateContactEventHandlerDelegate CreateContact;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="dataItem"></param>
        public void RaiseCreateContact(IContact dataItem)
        {
            CreateContact?.Invoke(dataItem);
        }

        /// <summary>
        /// 
        /// </summary>
        public event UpdateContactEventHandlerDelegate UpdateContact;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="dataItem"></param>
        public void RaiseUpdateContact(IContact dataItem)
        {
            UpdateContact?.Invoke(dataItem);
        }

        /// <summary>
        /// Raised when the user clicks the Ok or Save button in the popup.
        /// </summary>
        public event ContactPopupClosingEventHandlerDelegate ContactPopupClosing;


        /// <summary>
        /// Raises the PopupClosing event.
        /// By default, this handler method closes the popup.
        /// </summary>
        /// <param name="popupMode">Indicates whether the popup was opened in ADD or EDIT mode.</param>
        /// <param name="popupResult">The result produced by the popup.</param>
        /// <param name="dataItem"></param>
        public void RaiseContactPopupClosing(EPopupMode popupMode, EPopupResult popupResult, IContact dataItem)
        {
            // Each handler is invoked one by one rather than through a single multicast call,
            // because a multicast call would return only the last handler's bool.
            if (ContactPopupClosing != null)
            {
                // Get the delegate invocation list.
                // This is necessary if there is more than one popup handler registered for this event type.
                var invocationList = this.ContactPopupClosing.GetInvocationList();

                var atLeastOneInvocationFailed = false;
                foreach (ContactPopupClosingEventHandlerDelegate invocation in invocationList)
                {
                    //call all handlers
                    if (!invocation(popupMode, popupResult, dataItem))
                    {
                        // Mark the fact that at least one invocation failed.
                        atLeastOneInvocationFailed = true;
                    }
                }

                // If at least one invocation failed, then don't allow the currentview to close.
                if (atLeastOneInvocationFailed)
                {
                    // A single false from any handler keeps the popup open.
                    return;
                }
            }

            // By default, close the popup.
            RaiseClosePopup(null);
        }
        #endregion "CONTACT POPUP"

        #region "ALL POPUP"

        /// <summary>
        /// Occurs when the currentview should be closed.
        /// </summary>
        /// <example>
        /// Raised when the user presses the OK or Cancel button in an
        /// OK/Cancel popup.
        /// </example>
        public event ClosePopupEventDelegate ClosePopup;

        public void RaiseClosePopup(object sender)
        {
            this.ClosePopup?.Invoke(sender);
        }
        #endregion "ALL POPUP"

        #region "MESSAGEBOX"
        /// <summary>
        /// 
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        public MessageBoxResult ShowMessageBoxYesNo(string title, string message)
        {
            return MessageBox.Show(message, title, MessageBoxButton.YesNo, MessageBoxImage.Warning);
        } 
        #endregion "MESSAGEBOX"
    }
}
