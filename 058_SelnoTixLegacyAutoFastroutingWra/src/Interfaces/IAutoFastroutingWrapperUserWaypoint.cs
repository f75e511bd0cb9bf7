/*
 * Declares a user-defined waypoint with coordinates as doubles; its identifier, ICAO, FIR, name,
 * magnetic variation and frequency are all strings, so no format or range is enforced here.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperUserWaypoint
    {
        string Identifier { get; set; }
        double Latitude { get; set; }
        double Longitude { get; set; }
        string ICAO { get; set; }
        string FIR { get; set; }
        string Name { get; set; }
        string MagneticVariation { get; set; }
        string Frequency { get; set; }
    }
}
