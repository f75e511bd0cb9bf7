// Client proxy of the PPS-to-crew-briefing service, route optimization and dispatch part: the
// code lists of route optimization (units, status, result, KPI types, triggers), the optimized
// routes that the back end found for the account's uploaded flights (by flight log id) and the
// automatic/manual dispatch flag of an uploaded flight.
namespace SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference
{
    using System.Runtime.Serialization;

    [DataContract]
    public class RouteOptimizationUnit
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string Name { get; set; }
    }

    [DataContract]
    public class RouteOptimizationStatusCode
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string Description { get; set; }
    }

    [DataContract]
    public class RouteOptimizationResultCode
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string Description { get; set; }
    }

    [DataContract]
    public class RouteOptimizationKPIType
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string Description { get; set; }
    }

    /// <summary>What started an optimization: 1 distance, 2 time, 3 overflight cost.</summary>
    [DataContract]
    public class RouteOptimizationTrigger
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string Description { get; set; }
    }

    /// <summary>A KPI of the optimized route (Value) against the flight's own route (OriginalValue).</summary>
    [DataContract]
    public class RouteOptimizationKPIValue
    {
        [DataMember] public RouteOptimizationKPIType KPIType { get; set; }
        [DataMember] public double Value { get; set; }
        [DataMember] public double OriginalValue { get; set; }
        [DataMember] public RouteOptimizationUnit Unit { get; set; }
    }

    [DataContract]
    public class OptimizedRoute
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public int FlightLogId { get; set; }
        [DataMember] public RouteOptimizationStatusCode Status { get; set; }
        [DataMember] public RouteOptimizationResultCode Result { get; set; }
        [DataMember] public RouteOptimizationTrigger Trigger { get; set; }
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public RouteOptimizationKPIValue[] KPIValues { get; set; }
    }
}
