using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;

namespace SelnoTix.Domain.RouteOptimization.Entity
{
    /// <summary>
    /// Definition of an OptimizedRoute KPI value, this is really what we store in the database.
    /// </summary>
    public class EKPIDefinition : IEKPIDefinition
    {
        /// <summary>
        /// Stored as its integer value, so the enum numbers must match the database ids.
        /// </summary>
        public KPIType KPIType { get; set; } 
    }
}
