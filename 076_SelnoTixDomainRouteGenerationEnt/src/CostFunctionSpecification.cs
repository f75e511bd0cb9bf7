/*
 * Defines how routes are scored. CostFunctionSpecification holds a CostFunction, and only its
 * subtype picks CALVELIA or distance cost, since neither subtype adds members. It also carries
 * avoidance flags, a land preference and search tuning values.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CostFunction : EntityBase
    {
    }

    public class CALVELIACostFunction : CostFunction
    {
    }

    public class DistanceCostFunction : CostFunction
    {
    }

    public class CostFunctionSpecification : EntityBase
    {
        public bool AvoidAllTFRs { get; set; }

        public bool AvoidMOAs { get; set; }

        public CostFunction CostFunction { get; set; }

        /// <summary>
        /// HeuristicLevel and PreferLand are doubles and SearchAggressivenessLevel is an int; no
        /// range is set here.
        /// </summary>
        public double HeuristicLevel { get; set; }

        public bool IgnoreAirspaceElevation { get; set; }

        public bool IgnoreConstraints { get; set; }

        public bool MustUseOTS { get; set; }

        public double PreferLand { get; set; }

        public int SearchAggressivenessLevel { get; set; }

        public bool StayOverLand { get; set; }
    }
}
