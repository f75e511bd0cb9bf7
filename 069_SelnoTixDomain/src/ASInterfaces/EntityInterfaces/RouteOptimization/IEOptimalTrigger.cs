using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{  
    /// <summary><para>General Comment</para>
    /// <para>The optimal trigger represents a value (distance in nm, time in min, and cost in USD) that triggers an optimized route-calculation. The trigger is a (validation-)condition that can be applied for an optimal route evaluation.</para>
    /// <para>Range: N/A</para>
    /// <para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>ERouteChallenge</term>
    ///    <description>formaly known as EOPS_Result, holds the optimized route and the flight-log reference for a flight</description>
    ///  </item>
    ///</list>
    /// <para>The following entities reference this type for the use that follows.</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>IEOptimizedRoute</term>
    ///    <description>TriggerType, get/set, gets or sets the trigger type for the optimized route.</description>
    ///  </item>
    ///  <item>
    ///    <term>IERouteChallenge</term>
    ///    <description>OptimalTrigger, get/set, gets or sets the optimal trigger of the route challenge.</description>
    ///  </item>
    ///</list>
    ///</summary>
    public interface IEOptimalTrigger
    {
        /// <summary>
        /// Type, Unit and Value must agree. For example, a Distance trigger goes with NauticalMiles
        /// and a Cost trigger with a currency; the unit is not checked here.
        /// </summary>
        TriggerType Type { get; set; }                                      // Performance indicator value that triggers an optimized route calculation.
        UnitType Unit { get; set; }                                         // The unit of the trigger value
        double Value { get; set; }                                          // The trigger value
    }
}
