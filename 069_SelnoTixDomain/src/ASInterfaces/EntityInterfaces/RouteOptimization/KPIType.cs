using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

    ///<summary><para>General Comment</para>
    ///<para>Range: N/A</para>
    ///<para>Route inventory cost drivers (KPIs) available.</para>
    ///<para>A Key Performance Indicator (KPI) is a measurable value that demonstrates how effectively a company is achieving key business objectives.</para>
    ///<para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    ///<para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EKPIValue</term>
    ///    <description>to determine a cost driver value</description>
    ///  </item>
    ///</list></para>
    ///<para>The following entities reference this type for the use that follows.</para>
    ///<para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>IEKPIValue</term>
    ///    <description>KPIType, get/set, gets or sets the KPI type of this value.<br/>Add or update a KPI value based on the KPIType.</description>
    ///  </item>
    ///  <item>
    ///    <term>IEKPIDefinition</term>
    ///    <description>KPIType, get/set, gets or sets the KPI type of this definition.<br/>Add or update a KPI definition based on the KPIType.</description>
    ///  </item>
    ///</list></para>
    ///</summary>
    public enum KPIType
    {
        /// <summary>
        /// Numbering has gaps (2 and 3 are unused), so values must not be treated as contiguous or
        /// used as array indexes. Persisted values depend on these numbers.
        /// </summary>
        Distance = 1,
        Time = 4,
        Fuel = 5,
        OverFlightCost = 6,
        TotalCost = 7,

        // The names the flight list gives the same KPIs.
        FlightTime = Time,
        CO2Savings = Fuel,
        OverflightCosts = OverFlightCost,
        StatisticalOperatingCosts = TotalCost
    }
}
