/*
 * Holds the trigger type, unit and value that GetRouteChallenges reads from each challenge row.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;

namespace SelnoTix.Domain.RouteOptimization.Entity
{
    public class EOptimalTrigger : IEOptimalTrigger
    {
        public TriggerType Type { get; set; }

        public UnitType Unit { get; set; }

        public double Value { get; set; }
    }
}
