/*
 * Gathers fuel and calculation settings for one flight: approach and minimum alternate fuel
 * weights, a contingency strategy, a fuel policy, gain-loss prices, SID/STAR handling, taxi fuel
 * and flight level optimisation options. It also holds Disable flags that switch off optional
 * steps. Those flags start false when left unset.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightCalculationOptions : EntityBase
    {
        public Weight AlternateApproachFuel { get; set; }

        public ContingencyStrategy ContingencyStrategy { get; set; }

        public Weight DestinationApproachFuel { get; set; }

        public bool DisableAdequateAirportSearch { get; set; }

        public bool DisableFlightLevelOptimizationTable { get; set; }

        public bool DisableOverflightCostCalculation { get; set; }

        public FlightLevelOptimizationOptions FlightLevelOptimizationOptions { get; set; }

        public FuelPolicy FuelPolicy { get; set; }

        public GainLossCalculationInfo GainLossCalculation { get; set; }

        public Weight MinimumAlternateFuel { get; set; }

        public FlightCalculationSIDSTAROptions SIDSTAROptions { get; set; }

        public TaxiFuelSpecification TaxiFuelSpecification { get; set; }
    }
}
