/*
 * Button sets a message can offer, from a single Ok up to Yes, No and Cancel.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public enum MessageType
    {
        Ok,
        OkCancel,
        Yes,
        YesNo,
        YesNoCancel
    }
}
