using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    /// <summary><para>General Comment</para>
    /// <para>Optimized Route class that prepresents the optimized route table structure.</para>
    /// <para>An OptimizedRoute is one of a number found on (the given, original) route between an origin and an destination waypoint, based on the inventory KPI cost-drivers, minimal time, minimal distance and minimal fuel-consumption.</para>
    /// <para>Range: N/A</para>
    /// <para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>ERouteChallenge</term>
    ///    <description>holds the optimized route and the flight-log reference for a flight</description>
    ///  </item>
    ///</list>
    /// <para>The following entities reference type ERouteChallenge for the use that follows.</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>IERouteChallenge</term>
    ///    <description>OptimizedRouteId, get/set, gets or sets optimized route id, the OPS_ID.<br/>TriggerType, get/set, gets or sets the trigger type. A trigger is a KPI Value that will be a factor in the creation of a optimized-route alternative. Use a business-rule to determine the relative factor in the optimization of the route.</description>
    ///  </item>
    ///</list>
    ///</summary>
    public interface IEOptimizedRoute
    {
        /// <summary>
        ///gets or sets the id of the route alternative for the original route, optimized route id, the unique OPS_ID.
        /// </summary>
        int Id    {   get; set; }                                                               

        /// <summary>
        /// ATC route string of this alternative.
        /// </summary>
        string ATCRoute { get; set; }

        /// <summary>
        /// Processing state; it is independent of Result, which holds only the achieved
        /// improvement.
        /// </summary>
        OptimizedRouteStatus Status { get; set; }                              

        /// <summary>
        /// Improvement class relative to the original route.
        /// </summary>
        OptimizationResultStatus Result { get; set; }                          

        /// <summary>
        /// Cost figures of this alternative, one for each KPIType. Each value carries
        /// OptimizedRouteId, which should match Id.
        /// </summary>
        IEnumerable<IEKPIValue> KPIValues { get; set; }                        

        /// <summary>
        /// Trigger kind that led to this route being calculated.
        /// </summary>
        TriggerType TriggerType { get; set; }                                  
    }
}
