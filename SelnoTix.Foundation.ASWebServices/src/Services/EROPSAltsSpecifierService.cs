/*
 * Wraps the EROPS alternates client so callers hand over an IUser instead of separate credentials.
 * Every call that takes a user adds its user name and password as the last two arguments, after
 * the call's own values. Area names and their airport ICAO lists are read, added, renamed, deleted
 * and reassigned this way, alongside airport NOTAM lookups and a connection test. The methods
 * ending in Async are void here, so any value the client's call returns is dropped.
 */
using System.Data;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class EROPSAltsSpecifierService : WebServiceClientOwner<EROPSAltsSpecifierClient>, IEROPSAltsSpecifierService
    {
        public EROPSAltsSpecifierService(EROPSAltsSpecifierClient client) : base(client)
        {
        }

        /// <summary>
        /// The credentials are read from the user directly, so a null user throws
        /// NullReferenceException before the client is called. This holds for every method here
        /// that takes an IUser.
        /// </summary>
        public DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, IUser user) => Client.GetEROPSAreaNamesFromDB(boForm_SpecifyApts, user.UserNameString, user.Password);
        public void InsertAreaNameInDB(string areaName, IUser user) => Client.InsertAreaNameInDB(areaName, user.UserNameString, user.Password);
        public void UpdateAreaNameInDB(string oldAreaName, string newAreaName, IUser user) => Client.UpdateAreaNameInDB(oldAreaName, newAreaName, user.UserNameString, user.Password);
        public void DeleteAreaNameInDB(string areaName, IUser user) => Client.DeleteAreaNameInDB(areaName, user.UserNameString, user.Password);
        public void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, IUser user) => Client.UpdateAreaNameAptsInDB(areaName, aptICAOsDelimited, user.UserNameString, user.Password);
        public string GetEROPSAreaAptICAOsFromDB(string areaName, IUser user) => Client.GetEROPSAreaAptICAOsFromDB(areaName, user.UserNameString, user.Password);
        public DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, IUser user) => Client.LoadAreaAptsCodesAndNames(aptICAOsDelimited, boForm_SpecifyApts, user.UserNameString, user.Password);
        /// <summary>
        /// This is an explicit interface implementation, so the raw client is reachable only
        /// through an IEROPSAltsSpecifierService reference and not through this class's public
        /// members.
        /// </summary>
        EROPSAltsSpecifierClient IEROPSAltsSpecifierService.Client => Client;
        /// <summary>
        /// Takes no user and passes the text straight through, so it needs no credentials.
        /// </summary>
        public string TestConnect(string text) => Client.TestConnect(text);
        /// <summary>
        /// This wrapper is void, so whatever the client's Async call returns is discarded; the same
        /// holds for every Async wrapper below.
        /// </summary>
        public void GetEROPSAreaNamesFromDBAsync(bool boForm_SpecifyApts, IUser user) => Client.GetEROPSAreaNamesFromDBAsync(boForm_SpecifyApts, user.UserNameString, user.Password);
        public void GetEROPSAreaAptICAOsFromDBAsync(string areaName, IUser user) => Client.GetEROPSAreaAptICAOsFromDBAsync(areaName, user.UserNameString, user.Password);
        public void LoadAreaAptsCodesAndNamesAsync(string aptICAOsDelimited, bool boForm_SpecifyApts, IUser user) => Client.LoadAreaAptsCodesAndNamesAsync(aptICAOsDelimited, boForm_SpecifyApts, user.UserNameString, user.Password);
        public void AptCodeValidationAndLookupAsync(string aptICAOorIATA, IUser user) => Client.AptCodeValidationAndLookupAsync(aptICAOorIATA, user.UserNameString, user.Password);
        /// <summary>
        /// Takes the airport ICAOs as a DataSet, unlike the delimited string the other area calls
        /// take.
        /// </summary>
        public void LoadNOTAMsForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, IUser user) => Client.LoadNOTAMsForAllAptICAOsInAnAreaAsync(aptICAOs, user.UserNameString, user.Password);
        public void InsertAreaNameInDBAsync(string areaName, IUser user) => Client.InsertAreaNameInDBAsync(areaName, user.UserNameString, user.Password);
        public void UpdateAreaNameInDBAsync(string oldAreaName, string newAreaName, IUser user) => Client.UpdateAreaNameInDBAsync(oldAreaName, newAreaName, user.UserNameString, user.Password);
        public void DeleteAreaNameInDBAsync(string areaName, IUser user) => Client.DeleteAreaNameInDBAsync(areaName, user.UserNameString, user.Password);
        public void UpdateAreaNameAptsInDBAsync(string areaName, string aptICAOsDelimited, IUser user) => Client.UpdateAreaNameAptsInDBAsync(areaName, aptICAOsDelimited, user.UserNameString, user.Password);
        public string LoadNOTAMsForAptICAO(string aptICAO, IUser user) => Client.LoadNOTAMsForAptICAO(aptICAO, user.UserNameString, user.Password);
    }
}
