/*
 * Strips a leading "RW" prefix from a runway identifier, so "RW27L" yields "27L"; other
 * identifiers come back unchanged.
 */
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    public static class RunwayExtensionMeethods
    {
        public static string GetRunwayDirection(this ERunway runway)
        {
            if (!runway.Identifier.StartsWith("RW"))
            {
                return runway.Identifier;
            }

            return runway.Identifier.Substring(2);
        }
    }
}
