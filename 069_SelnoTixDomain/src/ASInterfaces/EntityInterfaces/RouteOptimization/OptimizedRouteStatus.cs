using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{ 
    ///<summary><para>General Comment</para>
    /// <para>Range: N/A</para>
    /// <para>Route calculation is one of four distinct route-states in a OptimizedRouteStatus.</para>
    /// <para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    /// <para>The following entities reference this type for the use that follows.</para>
    /// <para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EOptimizedRoute</term>
    ///    <description>Route calculation status.</description>
    ///  </item>
    ///</list></para>
    ///</summary>
    public enum OptimizedRouteStatus
    {
        /// <summary>
        /// Processing state of an optimized route. IOptimizedRouteAdapter sets each of these states
        /// through its own MarkAs method. Zero is undefined.
        /// </summary>
        Open = 1,
        Closed = 2,
        InProgress = 3,
        Error = 4
    }
}
