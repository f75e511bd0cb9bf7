using System;
using System.Data;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IEROPSAltsSpecifierServiceFactory
    {
        IEROPSAltsSpecifierService GetEROPSAltsSpecifierService();
    }

    /// <summary>
    /// The EROPS alternates service; each call is made with the given user's credentials.
    /// </summary>
    public interface IEROPSAltsSpecifierService : IDisposable
    {
        DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, IUser user);
        void InsertAreaNameInDB(string areaName, IUser user);
        void UpdateAreaNameInDB(string oldAreaName, string newAreaName, IUser user);
        void DeleteAreaNameInDB(string areaName, IUser user);
        void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, IUser user);
        string GetEROPSAreaAptICAOsFromDB(string areaName, IUser user);
        DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, IUser user);
    }
}
