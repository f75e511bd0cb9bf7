using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;

namespace SelnoTix.Domain.RouteOptimization.Entity
{
    /// <summary>
    /// Represents the Entity data, really what we store in the database.
    /// </summary>
    public class EOptimizedRoute : IEOptimizedRoute
    {
        /// <summary>
        /// Identifies the existing row that SaveResult updates, and is also the key under which
        /// each KPI value is inserted.
        /// </summary>
        public int Id { get; set; }

        public string ATCRoute { get; set; }

        public OptimizedRouteStatus Status { get; set; }

        public OptimizationResultStatus Result { get; set; }

        /// <summary>
        /// May be null, in which case SaveResult stores no KPI rows. Each value is inserted as a
        /// new row under Id.
        /// </summary>
        public IEnumerable<IEKPIValue> KPIValues { get; set; }

        public TriggerType TriggerType { get; set; }
    }
}
