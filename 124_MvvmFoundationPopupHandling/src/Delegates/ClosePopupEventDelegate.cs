namespace MvvmFoundation.PopupHandling.Delegates
{
    /// <summary>
    /// Asks the module's main view model to close its popup.
    /// </summary>
    public delegate void ClosePopupEventDelegate(object sender);
}
