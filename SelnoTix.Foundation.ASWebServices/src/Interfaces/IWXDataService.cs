using System;
using System.Data;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.WXDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IWXDataServiceFactory
    {
        IWXDataService GetWXDataService();
    }

    /// <summary>
    /// The WX data service, called with the given user's credentials; an XxxAsync call reports on
    /// the XxxCompleted event of Client.
    /// </summary>
    public interface IWXDataService : IDisposable
    {
        WXDataClient Client { get; }
        string TestConnect(string text);
        void LoadWXForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, IUser user);
        string GetWXForAptICAO(IUser user, string aptICAO);
    }
}
