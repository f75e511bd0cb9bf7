/*
 * Plain data holder for one route point: identifier, latitude and longitude, point id, flight
 * level, airway, connection type, a user-defined flag and FirIdentifier. It has no behaviour of
 * its own.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper
{
    public class AutorouteStartRouteItem
    {
        public string Identifier { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public int PointId { get; set; }
        public int Flightlevel { get; set; }
        public string AirwayId { get; set; }
        public string ConnectionType { get; set; }
        public bool IsPointUserDefined { get; set; }
        public string FirIdentifier { get; set; }
    }
}
