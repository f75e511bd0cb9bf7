using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.MelDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IMelDataServiceFactory
    {
        /// <summary>
        /// A client of the MEL data service that calls under the given user's credentials.
        /// </summary>
        IMelDataService GetMelDataDataService(IUser user);
    }
}
