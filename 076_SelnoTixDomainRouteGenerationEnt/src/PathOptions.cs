/*
 * Groups path constraints for route generation: FIRs to avoid, FIR crossings with their via
 * points, and points the path should or should not pass. RouteSpecification also holds its own
 * AvoidFIRS, NotViaPoints and ViaPoints alongside this.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PathOptions : EntityBase
    {
        public IEnumerable<AirspaceIdentifier> AvoidFIRS { get; set; }
        
        public IEnumerable<FIRCrossingSpecification> FIRCrossings { get; set; }
        
        public IEnumerable<RouteNodeIdentifier> NotViaPoints { get; set; }
        
        public IEnumerable<RouteNodeIdentifier> ViaPoints { get; set; }
    }
}
