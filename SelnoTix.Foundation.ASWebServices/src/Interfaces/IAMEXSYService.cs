using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public partial interface IAMEXSYServiceFactory
    {
        IAMEXSYService GetAMEXSYService();
    }

    public partial interface IAMEXSYService : IDisposable
    {
        /// <summary>The messages of the user's flight-list item fplId, oldest first.</summary>
        List<FPLMessage> GetMsgsForFlight(IUser user, int fplId);
    }
}
