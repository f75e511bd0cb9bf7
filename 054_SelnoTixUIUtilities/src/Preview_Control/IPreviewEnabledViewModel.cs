namespace SelnoTix.UIUtilities.Preview_Control
{
    /// <summary>
    /// A view model that shows a document as one of the shell's preview tabs through its preview item.
    /// </summary>
    public interface IPreviewEnabledViewModel
    {
        ASPreviewItem PreviewItem { get; }
    }
}
