namespace WPFModule.AirportInformation.PopupHandling
{
    using AirportInformation.Services;
    using MvvmFoundation.PopupHandling;
    using MvvmFoundation.PopupHandling.Enums;
    using System.Windows;

    #region "CONTACT POPUP"
    /// <summary>
    /// 
    /// </summary>
    /// <param name="mode"></param>
    /// <param name="result"></param>
    /// <param name="data"></param>
    /// <returns></returns>
    public delegate bool ContactPopupClosingEventHandlerDelegate(EPopupMode mode, EPopupResult result, IContact data);

    /// <summary>
    /// 
    /// </summary>
    /// <param name="data"></param>
    public delegate void CreateContactEventHandlerDelegate(IContact data);

    /// <summary>
    /// 
    /// </summary>
    /// <param name="data"></param>
    public delegate void UpdateContactEventHandlerDelegate(IContact data);
    #endregion "CONTACT POPUP"

    /// <summary>
    /// Registry of events for popup.
    /// </summary>
    public interface IPopupHandler : IBasicPopupHandler
    {
        #region "MESSAGEBOX"
        /// <summary>
        /// 
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        MessageBoxResult ShowMessageBoxYesNo(string title, string message);
        #endregion "MESSAGEBOX"

        #region "CONTACT POPUP"
        /// <summary>
        /// 
        /// </summary>
        event ContactPopupClosingEventHandlerDelegate ContactPopupClosing;

        /// <summary>
        /// Raises the popup closing event.
        /// </summary>
        /// <param name="mode">Popup mode (Add/Edit).</param>
        /// <param name="result">Popup result (OK/Cancel).</param>
        /// <param name="data"></param>
        void RaiseContactPopupClosing(EPopupMode mode, EPopupResult result, IContact data);

        /// <summary>
        /// 
        /// </summary>
        event CreateContactEventHandlerDelegate CreateContact;

        /// <summary>
        /// Raises the CreateContact event.
        /// </summary>
        /// <param name="data"></param>
        void RaiseCreateContact(IContact data);

        /// <summary>
        /// 
        /// </summary>
        event UpdateContactEventHandlerDelegate UpdateContact;

        /// <summary>
        /// Raises the UpdateContact event.
        /// </summary>
        /// <param name="data"></param>
        void RaiseUpdateContact(IContact data);
        #endregion "CONTACT POPUP"
    }
}
