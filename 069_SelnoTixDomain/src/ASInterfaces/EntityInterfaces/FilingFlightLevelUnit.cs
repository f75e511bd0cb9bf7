namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Describes the different flight level units
	/// </summary>
	public enum FilingFlightLevelUnit
	{
        /// <summary>
        /// Unit in which a filed flight level is expressed; implicit values from 0 follow
        /// declaration order.
        /// </summary>
        FlightLevel,
        PlainAltitude,
        StandardMetric,
        VisualFlightRules,
        M = StandardMetric,
        // 112's name of the metric level.
        FLM = StandardMetric,
	}
}
