/*
 * Declares the EROPS alternates client and its factory, which manage named areas and each area's
 * airports. Through them an area is created, renamed or deleted, its airports are set and read
 * back as a delimited ICAO string, codes and names are loaded, and NOTAMs are fetched. Every
 * blocking area call has a void Async twin. Airport-code lookup and area-wide NOTAMs exist only as
 * Async calls, while single-airport NOTAMs and TestConnect exist only as blocking calls.
 */
using System;
using System.Data;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IEROPSAltsSpecifierServiceFactory
    {
        IEROPSAltsSpecifierService GetEROPSAltsSpecifierService();
    }

    /// <summary>
    /// The EROPS alternates service; each call is made with the given user's credentials. An
    /// XxxAsync call reports on the XxxCompleted event of Client.
    /// </summary>
    public interface IEROPSAltsSpecifierService : IDisposable
    {
        DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, IUser user);
        void InsertAreaNameInDB(string areaName, IUser user);
        /// <summary>
        /// The area is found by its old name and given the new one.
        /// </summary>
        void UpdateAreaNameInDB(string oldAreaName, string newAreaName, IUser user);
        void DeleteAreaNameInDB(string areaName, IUser user);
        void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, IUser user);
        string GetEROPSAreaAptICAOsFromDB(string areaName, IUser user);
        DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, IUser user);
        /// <summary>
        /// The generated client is exposed so that callers can attach to its Completed events
        /// before they start an Async call, since the Async members themselves return nothing.
        /// </summary>
        EROPSAltsSpecifierClient Client { get; }
        string TestConnect(string text);
        void GetEROPSAreaNamesFromDBAsync(bool boForm_SpecifyApts, IUser user);
        void GetEROPSAreaAptICAOsFromDBAsync(string areaName, IUser user);
        void LoadAreaAptsCodesAndNamesAsync(string aptICAOsDelimited, bool boForm_SpecifyApts, IUser user);
        void AptCodeValidationAndLookupAsync(string aptICAOorIATA, IUser user);
        void LoadNOTAMsForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, IUser user);
        void InsertAreaNameInDBAsync(string areaName, IUser user);
        void UpdateAreaNameInDBAsync(string oldAreaName, string newAreaName, IUser user);
        void DeleteAreaNameInDBAsync(string areaName, IUser user);
        void UpdateAreaNameAptsInDBAsync(string areaName, string aptICAOsDelimited, IUser user);
        string LoadNOTAMsForAptICAO(string aptICAO, IUser user);
    }
}
