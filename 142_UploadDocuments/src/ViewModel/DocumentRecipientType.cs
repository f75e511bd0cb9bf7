/*
 * Empty class with no members, so its instances carry no data.
 */
namespace UploadDocuments.ViewModel
{
    public class DocumentRecipientType
    {
        #region public
        #endregion
    }
}
