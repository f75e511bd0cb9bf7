using System;
using System.Data;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    /// <summary>
    /// Upload type whose recipient can be picked from a data row or typed in.
    /// </summary>
    public interface IEDocumentUploadTypeSelectable : IEDocumentUploadType
    {
        /// <summary>
        /// Given a DataRow, grabbed from the underlying datatable source in the companyselection form, 
        /// this function returns the rows' "display name" depending on the underlying logic necessary to
        /// determine which datafield to choose that qualifies it approriately as a display name
        /// for the given Upload Type.
        /// </summary>
        string GetDataRowName(DataRow row);

        /// <summary>
        /// Given a datarow grabbed from the datasource table depending on the specific Upload Type that is selected.
        /// The returned identifiers shall constitute the primary key of the row that the user is about to select.
        /// </summary>
        string[] GetDataRowKey(DataRow row);

        /// <summary>
        /// When true, the recipient is typed instead of picked from a list.
        /// </summary>
        bool SelectByTyping { get; }

        /// <summary>
        /// Validate the text with GetRecipientError before calling this.
        /// </summary>
        IEDocumentUploadItem GetRecipientFromString(string recipient);

        /// <summary>
        /// Takes the key values returned by GetDataRowKey.
        /// </summary>
        IEDocumentUploadItem GetDocumentKey(string[] keyValue);

        /// <summary>
        /// Returns an empty string if the text in the 'recipient' field parameter passes validation depending on the specific Upload Type,
        /// otherwise an error message is returned, and the text entered
        /// in the recipient field string is considered invalid.
        /// </summary>
        string GetRecipientError(string recipient);
    }
}
