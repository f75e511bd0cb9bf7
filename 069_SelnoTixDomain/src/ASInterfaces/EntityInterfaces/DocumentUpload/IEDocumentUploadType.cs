using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEDocumentUploadType: Identifiable<string>, IEquatable<IEDocumentUploadType>
    {
        /// <summary>
        /// Gets the current Upload Type Option (i.e. SpecificFlight, Tailnumber)
        /// </summary>
        UploadType Type { get; }

        /// <summary>
        /// Long, customer facing name for this Upload Type (i.e. "A specific flight")
        /// </summary>
        string Name { get; }

        /// <summary>
        /// The unique Id of this Upload Type
        /// </summary>
        int Id { get; }

        /// <summary>
        /// All Upload Types allow for an expiration date to be set by the user at the time of the Upload. If this boolean is set to false, 
        /// then the chosen Upload Type will not allow ExpirationDate to be set, and the value will be defaulted to Max(SqlServerDate)
        /// </summary>
        bool ExpirationDatePossible { get; }

        /// <summary>
        /// This method allows some specific recipient of the Type, as defined by the value selected on the GUI, and 
        /// the recipient text entered by the user, to be instantiated into a document key.
        /// </summary>
        IEDocumentUploadItem GetRecipient(IEDocumentRecipient selectedRecipient, string selectedRecipientText);

        /// <summary>
        /// This is the database id of the given upload type
        /// </summary>
        int UploadTypeId { get; }

        /// <summary>
        /// Returns true if the SCHTIMEDEP parameter is required in the protocol for the specific Upload Type
        /// at hand, user errors will be shown if the code does not supply it.
        /// </summary>
        bool SchTimeDepUsed { get; }
    }
}
