/*
 * Contract for producing the collection of scheduled flights for a given user.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Controller.AutoUploadService.Interfaces
{
    public interface IScheduledFlightSource
    {
        CScheduledFlightAutoCollection GetScheduledFlights(IUser user);
    }
}
