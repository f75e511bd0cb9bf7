/*
 * Holds only a settable free-text description, which is null until assigned.
 */
namespace UploadDocuments.ViewModel
{
    public class StandardDocument
    {
        #region public 

        public string Description { get; set; }
        #endregion
    }
}
