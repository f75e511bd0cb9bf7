/*
 * Converts an airport entity into its transfer object and finds the longest runway length of an
 * airport. The two static methods are independent: ToDTOAirport copies the identifier, codes, name
 * and position, while LongestRunwayLength compares the airport's stored figure against each
 * runway.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.Airport
{
    public static class ConvertExtensionMethods
    {
        public static EDTOAirport ToDTOAirport(this IAirport airport)
        {
            // Null comes back for a null airport or one without an identifier, so callers must
            // check the result.
            if ((airport != null) && (airport.Identifier != null))
            {
                EDTOAirport dtoAirport = new EDTOAirport();
                dtoAirport.Identifier = airport.Identifier;
                dtoAirport.IATACode = airport.IATA;
                dtoAirport.Name = airport.Name;
                if (airport.Position != null)
                {
                    EDTOSphericPoint dtoAirportLocation = new EDTOSphericPoint();
                    dtoAirportLocation.Latitude = airport.Position.Latitude;
                    dtoAirportLocation.Longitude = airport.Position.Longitude;
                    // Elevation is read from the airport itself, not from its position object.
                    dtoAirportLocation.Elevation = airport.AirportElevation;
                    dtoAirport.Position = dtoAirportLocation;
                }
                return dtoAirport;
            }
            return null;
        }


        public static ASLength LongestRunwayLength(IAirport airport)
        {
            ASLength length = ASLength.Create(new SelnoTix.Utility.ASUnits.Length.Feet(), 0d);
            if (airport != null)
            {
                // The stored value is scaled by 100 and read as feet, so a stored 85 starts the
                // search at 8500 ft, and any runway longer than that replaces it.
                length = ASLength.Create(new SelnoTix.Utility.ASUnits.Length.Feet(), airport.LongestRunwayLength * 100);
                foreach (IRunway runway in airport.Runways)
                {
                    if (runway.Length > length)
                    {
                        length = runway.Length;
                    }
                }
            }
            return length;
        }


    }
}
