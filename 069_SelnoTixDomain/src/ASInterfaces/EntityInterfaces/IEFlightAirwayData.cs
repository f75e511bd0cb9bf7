/*
 * Declares airway data for a route position: identifier, course, minimum and maximum flight
 * levels, cruise table and compulsory point flag.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightAirwayData
    {
        string AirWayId { get; set; }
        double AirWayCourse { get; set; }
        int AirWayMinFL { get; set; }
        int AirWayMaxFL { get; set; }
        int AirWayCruiseTable { get; set; }
        bool AirWayCompulsaryPoint { get; set; }
    }
}
