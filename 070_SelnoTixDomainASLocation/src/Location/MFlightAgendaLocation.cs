/*
 * Shared default-base location whose protected constructor keeps outside code on the static
 * factory.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location
{
    public class MFlightAgendaLocation : MDefaultBaseLocation
    {
        // Not directly instantiable
        // Use static factory functions: createDefaultAircraftLocation()
        protected MFlightAgendaLocation(MLocation location)
           : base(location, LocationType.Shared)
        {
        }

        /// <summary>
        /// Returns a plain MSharedCorporateLocation rather than an MFlightAgendaLocation, so the
        /// protected constructor is not used here.
        /// </summary>
        public static MSharedCorporateLocation createDefaultAircraftLocation(IAccount account)
        {
            return new MSharedCorporateLocation(account);
        }
    }
}
