/*
 * Reports the airspaces a generated route avoided and the warnings raised about its constraints.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RouteReport : EntityBase
    {
        public IEnumerable<Airspace> AvoidedAirspaces { get; set; }

        public IEnumerable<Warning> RouteWarnings { get; set; }
    }
}
