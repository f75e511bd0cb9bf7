/*
 * Runs cost calculations. Each call reads the data source references and starts an execution with
 * a fresh id, which is logged together with those references. For each segment it then builds a
 * context through the factory, runs the engine only when the context is valid, applies the
 * selected rule and turns the context into a result item. Exceptions from the engine or from rule
 * application are recorded on the context instead of escaping, so every segment yields an item.
 * Terminal charges follow the same path for a single airport.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SelnoTix.OverflightCost.Core
{

    public class OverflightCostCalculator : IOverflightCostCalculator
    {
        private readonly ICalculationContextFactory contextFactory;
        private readonly IParameterRepository parameterRepository;
        private readonly ICalculationEngine calculationEngine;
        private readonly IDataSourceReferenceProvider dataSourceReferenceProvider;

        public OverflightCostCalculator(
            ICalculationContextFactory contextFactory,
            IParameterRepository parameterRepository,
            ICalculationEngine calculationEngine,
            IDataSourceReferenceProvider dataSourceReferenceProvider)
        {
            this.contextFactory = contextFactory;
            this.parameterRepository = parameterRepository;
            this.calculationEngine = calculationEngine;
            this.dataSourceReferenceProvider = dataSourceReferenceProvider;
        }

        public IEnumerable<Parameter> KnownParameters => parameterRepository.GetAllParameters();

        public IOverflightCostResult Calculate(OverflightCostSegmentParameters parameter, ICalculationLogger logger = null)
        {
            return Calculate(new[] { parameter }, logger);
        }

        public IOverflightCostResult Calculate(OverflightCostSegmentParameters[] segments, ICalculationLogger logger = null)
        {
            // A null logger is replaced here and passed on to the factory, which wraps it for each
            // context.
            logger = logger ?? EmptyLogger.Instance;
            var refs = dataSourceReferenceProvider.GetDataSourceReferences();
            var executionId = StartExecution(logger, refs);

            // Items keep the order of the input segments, one item per segment.
            var results = new IOverflightCostResultItem[segments.Length];
            var success = true;

            for (int i = 0; i < segments.Length; i++)
            {
                var context = contextFactory.CreateOverflightCostContext(segments[i], logger, executionId);
                try
                {
                    // An invalid context skips the engine, so its Success stays false because only
                    // ApplyCost sets it.
                    if (context.IsValid)
                    {
                        var result = calculationEngine.Execute(context);
                        context.ApplyRuleSelection(result);
                    }
                }
                catch (Exception ex)
                {
                    context.Fail(ex);
                }

                var item = context.CreateResult();
                // Overall success stays true only while every item so far succeeded. After the
                // first failure it stays false, but the remaining segments are still calculated.
                if (success)
                {
                    success = item.Success;
                }
                results[i] = item;
            }
            return new OverflightCostResult(executionId, success, results, refs);
        }

        public ITerminalChargeResult CalculateTerminalCharge(TerminalChargeParameters parameter, ICalculationLogger logger = null)
        {
            logger = logger ?? EmptyLogger.Instance;
            var refs = dataSourceReferenceProvider.GetDataSourceReferences();
            var executionId = StartExecution(logger, refs);

            var context = contextFactory.CreateTerminalChargeContext(parameter, logger, executionId);
            try
            {
                if (context.IsValid)
                {
                    var result = calculationEngine.Execute(context);
                    context.ApplyRuleSelection(result);
                }
            }
            catch (Exception ex)
            {
                context.Fail(ex);
            }

            var item = context.CreateTerminalChargeResult();
            return new TerminalChargeResult(executionId, item, refs);
        }

        private Guid StartExecution(ICalculationLogger logger, IReadOnlyDictionary<string, Guid> references)
        {
            var sb = new StringBuilder(2048);
            var executionId = Guid.NewGuid();

            // Writes a header with the count and then one indented "key: value" line per
            // reference; for two references the header shows (2) and two lines follow.
            sb.AppendLine($"Calculation start {executionId} with data source references ({references.Count}):");
            foreach (var r in references)
            {
                sb.AppendLine($"  {r.Key}: {r.Value}");
            }
            logger.Debug(sb.ToString());
            return executionId;
        }

        public Parameter FindParameter(string code)
        {
            return parameterRepository.GetParameter(code, false, false);
        }

        public Parameter FindParameter(string definitionCode, string unitCode)
        {
            return parameterRepository.GetParameter(definitionCode, unitCode, false, false);
        }
    }
}
