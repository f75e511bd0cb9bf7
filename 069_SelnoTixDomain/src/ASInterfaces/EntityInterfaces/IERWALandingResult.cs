/*
 * Holds a list of per-airport landing results.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWALandingResult
    {
        List<IERWALandingAirportResult> LandingAirportResultList { get; set; }
    }
}
