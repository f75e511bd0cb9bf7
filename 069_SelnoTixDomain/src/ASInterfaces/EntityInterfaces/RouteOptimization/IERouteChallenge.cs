using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{ 
    /// <summary><para>General Comment</para>
    /// <para>A RouteChallenge is the instance that requires optimization.</para>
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
    ///    <description>OptimizedRouteId, get/set, gets or sets optimized route id, the OPS_ID.<br/>TriggerType, get/set, gets or sets the trigger type. A trigger is a KPI Value that will be a factor in the creation of a optimized-route alternative. Use a business-rule to determine the relative factor in the optimization of the route.</description>
    ///  </item>
    ///  <item>
    ///    <term>IERouteChallenge</term>
    ///    <description>The route challenge.</description>
    ///  </item>
    ///</list>
    ///</summary>
    public interface IERouteChallenge
    {
        // Route reference id. Pointer to OPS_ID.
        int OptimizedRouteId { get; set; }    
        // Flight-log reference. Pointer to FLIGHTID 
        int FlightLogId { get; set; }                              
        // Flight call sign and flight-log identity reference. Used if no FLIGHTID 
        string FLT { get; set; }                                            
        /// <summary>
        /// Condition that started this challenge. The three members above identify the route and
        /// the flight, and FLT is the fallback when there is no FlightLogId.
        /// </summary>
        IEOptimalTrigger OptimalTrigger { get; set; } // A challenge must have a trigger. 
    }
}
