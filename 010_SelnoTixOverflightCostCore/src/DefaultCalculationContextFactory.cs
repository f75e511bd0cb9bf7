/*
 * Builds calculation contexts from caller input. Each method upper-cases the key, looks up the
 * authority in the repository, creates a new context id and wraps the logger. It then copies each
 * supplied value into the context by parameter code. A failure while copying is recorded on the
 * context through Fail instead of escaping, so the caller always receives a context and decides
 * what to do from its state.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    public class DefaultCalculationContextFactory : ICalculationContextFactory
    {
        private readonly IParameterValueConverter valueConverter;
        private readonly IParameterSpeculatorService parameterSpeculatorService;
        private readonly IParameterRepository parameterRepository;
        private readonly IAuthorityRepository authorityRepository;
        public DefaultCalculationContextFactory(IParameterValueConverter valueConverter,
            IParameterSpeculatorService parameterSpeculatorService,
            IParameterRepository parameterRepository,
            IAuthorityRepository authorityRepository)
        {
            this.valueConverter = valueConverter;
            this.parameterSpeculatorService = parameterSpeculatorService;
            this.parameterRepository = parameterRepository;
            this.authorityRepository = authorityRepository;
        }

        public ICalculationExecutionContext CreateOverflightCostContext(OverflightCostSegmentParameters segment, ICalculationLogger logger, Guid executionId = default(Guid))
        {
            // A null FIR becomes an empty string, which the context then treats as invalid.
            var fir = (segment.FIR ?? string.Empty).ToUpper();
            var authority = authorityRepository.GetCountryByFIR(fir);
            var contextId = Guid.NewGuid();

            // The wrapped logger prefixes every forwarded message with both ids: with ids E and C,
            // a message M reaches the caller's logger as "E / C: M", while the context's
            // LogEntries keep M unprefixed.
            var context = new OverflightCostCalculationContext(
                executionId,
                contextId,
                parameterRepository,
                parameterSpeculatorService,
                valueConverter,
                fir,
                string.Empty,
                authority,
                new LoggerWrapper(logger, s => $"{executionId} / {contextId}: {s}"));

            try
            {
                foreach (var parameter in segment.ValuedParameters)
                {
                    // Values are re-added by Code, so the context looks each one up in its own
                    // repository and keys it by definition code.
                    context.AddParameterValue(parameter.Parameter.Code, parameter.Value);
                }
            }
            catch (Exception ex)
            {
                context.Fail(ex);
            }

            return context;
        }

        public ICalculationExecutionContext CreateTerminalChargeContext(TerminalChargeParameters parameter, ICalculationLogger logger, Guid executionId = default(Guid))
        {
            // The upper-cased code is used only for the authority lookup. The context receives
            // AirportIcao as given, and turns null into an empty string.
            var icao = (parameter.AirportIcao ?? string.Empty).ToUpper();
            var authority = authorityRepository.GetAirportByIcao(icao);
            var contextId = Guid.NewGuid();

            var context = new TerminalChargeCalculationContext(
                executionId,
                contextId,
                parameterRepository,
                parameterSpeculatorService,
                valueConverter,
                string.Empty,
                parameter.AirportIcao,
                authority,
                new LoggerWrapper(logger, s => $"{executionId} / {contextId}: {s}"));

            try
            {
                foreach (var param in parameter.ValuedParameters)
                {
                    context.AddParameterValue(param.Parameter.Code, param.Value);
                }
            }
            catch (Exception ex)
            {
                context.Fail(ex);
            }

            return context;
        }
    }
}
