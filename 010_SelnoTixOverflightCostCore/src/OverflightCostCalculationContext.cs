/*
 * Context for one overflight segment. After the base constructor runs, it marks itself invalid
 * with a warning when the FIR is empty or no authority was found, and both checks can fire
 * together. It produces only overflight result items; asking it for a terminal charge result
 * throws NotSupportedException.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    internal class OverflightCostCalculationContext : CalculationContextBase
    {
        internal OverflightCostCalculationContext(Guid executionId, Guid contextId,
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
            if (string.IsNullOrEmpty(FIR))
            {
                IsValid = false;
                Warning("No FIR specified in calculation context");
            }
            if (!HasAuthority)
            {
                IsValid = false;
                Warning("No authority specified for FIR: " + FIR);
            }
            logger.Debug($"Context created for FIR '{FIR}', Authority: '{Authority?.Code}'");
        }

        public override IOverflightCostResultItem CreateResult() => new OverflightCostResultItem(this);

        public override ITerminalChargeResultItem CreateTerminalChargeResult() => throw new NotSupportedException();
    }
}
