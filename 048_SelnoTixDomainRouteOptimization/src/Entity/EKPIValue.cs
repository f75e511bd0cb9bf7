using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;

namespace SelnoTix.Domain.RouteOptimization.Entity
{
    /// <summary>
    /// Represents the OptimizedRoute KPI value data, really what we store in the database.
    /// </summary>
    public class EKPIValue : EKPIDefinition, IEKPIValue
    {

        /// <summary>
        /// The optimized figure. OriginalValue holds the figure before optimization, in the same
        /// unit.
        /// </summary>
        public double Value { get; set; }

        public double OriginalValue { get; set; }
    
        public UnitType UnitType { get; set; }

        /// <summary>
        /// SaveResult ignores this and uses the owning route's Id instead.
        /// </summary>
        public int OptimizedRouteId { get; set; }    
    }
}
