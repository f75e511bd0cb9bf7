using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    /// <summary><para>General Comment</para>
    /// <para>The key performance indicator (KPI) cost driver definition to determine which KPI must be calculated.</para>
    /// <para>For the usage of a route-cost-driver example, in the calculation of cost types: operation cost, over flight and total cost.</para>
    /// <para>Interesting fact: IEKPIValue inherits (extends) IEKPIDefinition.</para>
    /// <para>Range: N/A</para>
    /// <para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EOPS_Value</term>
    ///    <description>EKPIValue the cost driver value when the cost driver is determined.</description>
    ///  </item>
    ///</list>
    /// <para>The following entities reference a contract(interface) of this type for the use that follows.</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>IEKPIDefinition</term>
    ///    <description>The KPIType, get/set, gets or sets the KPI type of this definition. Use to set the type (Of a KPI definition).</description>
    ///  </item>
    ///</list>
    ///</summary>
    public interface IEKPIValue : IEKPIDefinition
    {
        /// <summary>
        /// Get or set the Value.
        /// </summary>
        double Value { get; set; }                                          
        /// <summary>
        /// Value before optimisation, kept next to Value so the change can be measured. For
        /// example, an original 1200 and a new 1150 give a difference of 50 in UnitType.
        /// </summary>
        double OriginalValue { get; set; }                                  
        /// <summary>
        /// Get or set the UnitType.
        /// </summary>
        UnitType UnitType { get; set; }                                     
        /// <summary>
        /// Get or set the OptimizedRouteId.
        /// </summary>
        int OptimizedRouteId { get; set; }                                  
    }
}
