namespace MvvmFoundation.PopupHandling.Enums
{
    /// <summary>
    /// What a popup was opened for.
    /// </summary>
    public enum EPopupMode
    {
        None,
        Add,
        Edit,
        Delete,
        Create = Add,
        Update = Edit
    }

    /// <summary>
    /// How the user left a popup.
    /// </summary>
    public enum EPopupResult
    {
        None,
        Ok,
        Cancel,
        Canceled = Cancel
    }
}
