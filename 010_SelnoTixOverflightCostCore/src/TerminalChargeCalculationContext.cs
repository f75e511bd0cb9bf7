/*
 * Context for a terminal charge at one airport. After the base constructor runs, it marks itself
 * invalid with a warning when the airport code is empty or no authority was found, and both checks
 * can fire. Its FIR stays empty because the factory passes none. It produces only terminal charge
 * result items, and CreateResult throws NotSupportedException.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    internal class TerminalChargeCalculationContext : CalculationContextBase
    {
        internal TerminalChargeCalculationContext(Guid executionId, Guid contextId,
            IParameterRepository parameterRepository,
            IParameterSpeculatorService parameterSpeculatorService,
            IParameterValueConverter valueConverter,
            string fir, string airportICAO, Authority authority, LoggerWrapper logger)
            : base(
                executionId, contextId,
                  parameterRepository,
                  parameterSpeculatorService,
                  valueConverter,
                  fir, airportICAO, authority, logger)
        {
            if (string.IsNullOrEmpty(AirportICAO))
            {
                IsValid = false;
                Warning("No Airport ICAO specified in calculation context");
            }
            if (!HasAuthority)
            {
                IsValid = false;
                Warning("No authority specified for airport: " + AirportICAO);
            }
            logger.Debug($"Context created for airport '{AirportICAO}', Authority: '{Authority?.Code}'");
        }

        public override IOverflightCostResultItem CreateResult() => throw new NotSupportedException();

        public override ITerminalChargeResultItem CreateTerminalChargeResult() => new TerminalChargeResultItem(this);
    }
}
