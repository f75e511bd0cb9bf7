using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{ 
    ///<summary><para>General Comment</para>
    /// <para>Range: N/A</para>
    /// <para>Route calculation trigger types.</para>
    /// <para>A RouteChallenge is a specific case that requires optimization.</para>
    /// <para>A RouteChallenge can be triggered for optimization because of distance of time difference or cost difference between two routes.</para>
    /// <list type="table">
    ///  <listheader>
    ///    <term>Condition</term>
    ///    <description>Route alternative</description>
    ///  </listheader>
    ///  <item>
    ///    <term>Maximal allowed</term>
    ///    <description>Maximal of the range on which the value of an alternative route can be.</description>
    ///  </item>
    ///  <item>
    ///    <term>Minimal allowed</term>
    ///    <description>Minimal of the range on which the value of an alternative route can be.</description>
    ///  </item>
    ///</list><para>General Comment continuing.</para>
    ///<para>Specifically used for the main entities of the waypoint-optimization functional:</para>
    ///<para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EOptimalTrigger</term>
    ///    <description>to determine the trigger type of the cost difference between two routes when the difference is caused by a cost driver.</description>
    ///  </item>
    ///</list></para>
    ///<para>The following entities reference this type for the use that follows.</para>
    ///<para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>IEOptimizedRoute</term>
    ///    <description>TriggerType, get/set, gets or sets the trigger type for the optimized route.</description>
    ///  </item>
    ///  <item>
    ///    <term>IEOptimalTrigger</term>
    ///    <description>Type, get/set, gets or sets the trigger type of this optimal trigger.</description>
    ///  </item>
    ///</list></para>
    ///</summary>
    public enum TriggerType
    {
        /// <summary>
        /// Kind of value that starts an optimisation. Its numbers differ from KPIType, where Time
        /// is 4, so the two enums must not be cast into each other. The unit of the trigger value
        /// comes from IEOptimalTrigger.Unit.
        /// </summary>
        Distance = 1,
        Time = 2,
        Cost = 3
    }
}
