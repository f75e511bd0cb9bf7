using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{ 
    /// <summary><para>General Comment</para>
    /// <para>The key performance indicator (KPI) cost driver definition to determine which KPI must be calculated.</para>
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
    /// <para>The following entities reference this type for the use that follows.</para>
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
    public interface IEKPIDefinition
    {
        /// <summary>
        /// Get the KPI type of this definition. Use to set the type.
        /// </summary>
        KPIType KPIType { get; set; }                                       
    }
}
