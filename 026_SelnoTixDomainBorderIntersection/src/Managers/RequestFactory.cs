/*
 * Builds the service request from the caller's user, flight specification and parameters. It
 * copies the two PPS identity strings and both calculation flags and converts the flight
 * specification. A null user, specification or parameters object fails with an exception instead
 * of producing a partial request.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Domain.BorderIntersection.Managers.Translation;
using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using System.Linq;

namespace SelnoTix.Domain.BorderIntersection.Managers
{
    public class RequestFactory
    {
        public static BorderIntersectionRequest CreateBorderIntersectionRequest(User user, EFlightSpecification flightSpecification, BorderIntersectionParameters borderIntersectionParameters)
        {
            return new BorderIntersectionRequest
            {
                FlightSpecification = flightSpecification.ConvertFlightSpecification(),
                CalculateAllFIRIntersections = borderIntersectionParameters.CalculateAllFIRIntersections,
                CalculateCountryBorderIntersections = borderIntersectionParameters.CalculateCountryBorderIntersections,
                FirsToCalculateIntersections = borderIntersectionParameters.FirsToCalculateIntersections.ToList(),
                PPSName = user.PPSName,
                PPSUserName = user.PPSUserName
            };
        }
    }
}
