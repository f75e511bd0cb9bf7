using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    ///<summary><para>General Comment</para>
    ///<para>Range: N/A</para>
    ///<para>Route inventory measuring unit. The value is optional.</para>
    ///<para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    ///<para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EKPIValue</term>
    ///    <description>to determine the unit of the KPI value.</description>
    ///  </item>
    ///  <item>
    ///    <term>EOptimalTrigger</term>
    ///    <description>to determine the unit of the trigger value.</description>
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
    ///    <description>UnitType, get/set, gets or sets the unit of measure for this value.</description>
    ///  </item>
    ///  <item>
    ///    <term>IEOptimalTrigger</term>
    ///    <description>Unit, get/set, gets or sets the unit of this optimal trigger.</description>
    ///  </item>
    ///</list></para>
    ///</summary>
    public enum UnitType
    {
        /// <summary>
        /// Unit of a KPI or trigger value. Currency and mass each have two members, so values of
        /// different units must be converted before they are compared.
        /// </summary>
        Percent = 1,
        Minutes = 2,
        Euro = 3, 
        NauticalMiles = 4,
        Pound = 5,
        KiloGram = 6,
        USD = 7,
    }
}
