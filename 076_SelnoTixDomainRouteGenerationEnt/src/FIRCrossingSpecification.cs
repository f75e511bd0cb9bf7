/*
 * Names one FIR together with the via points given for crossing it.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FIRCrossingSpecification : EntityBase
    {
        public FIR FIR { get; set; }

        public IEnumerable<RouteNodeIdentifier> FIRViaPoints { get; set; }
    }
}
