using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    ///<summary><para>General Comment</para>
    /// <para>Range: N/A</para>
    /// <para>Route calculation result status codes that can be used.</para>
    /// <para>The following entities reference this type for the use that follows.</para>
    /// <para><list type="table">
    ///  <listheader>
    ///    <term>Entity</term>
    ///    <description>Usage</description>
    ///  </listheader>
    ///  <item>
    ///    <term>EOptimizedRoute</term>
    ///    <description>Result type.</description>
    ///  </item>
    ///</list></para>
    ///</summary>
    public enum OptimizationResultStatus
    {
        /// <summary>
        /// Outcome of one optimisation, separate from the processing state in OptimizedRouteStatus.
        /// Zero is not defined, so a default value holds no valid member.
        /// </summary>
        NoImprovement = 1,
        InsignificantImprovement = 2,
        Improved = 3,
    }
}
