/*
 * Tests an ATC route item for a speed and altitude part, extracts either component, or returns the
 * item without that part.
 */
namespace SelnoTix.Utility.AtcRouteResolver
{
    internal interface IAtcElementHandlerSpeedAltitude
    {
        bool ContainsSpeedAltitude(string atcItem);
        string ExtractSpeedComponent(string atcItem);
        string ExtractAltitudeComponent(string atcItem);

        string RemoveSpeedAltitude(string atcItem);
    }
}
