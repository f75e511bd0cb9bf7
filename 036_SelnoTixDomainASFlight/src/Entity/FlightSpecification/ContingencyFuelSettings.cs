/*
 * Carries integer contingency fuel percentages and two flags as plain settable properties, with no
 * logic of its own.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public class ContingencyFuelSettings
	{
		public int ContingencyFuelDepDestPercentage { get; set; }
		public int ContingencyFuelDepDestIfERAEnabledPercentage { get; set; }
		public int ContingencyFuelDestAltPercentage { get; set; }
		public bool IsERAAirportRequired { get; set; }
		public bool HaveSettingsBeenInitialized { get; set; }
	}
}
