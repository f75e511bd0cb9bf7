/*
 * Keeps the state of one calculation: the FIR or airport, the resolved authority, the supplied
 * parameter values keyed by definition code, the applied calculation, the final cost and the log.
 * Values enter through AddParameterValue. GetParameterValue resolves a parameter by code, falls
 * back to the speculator service when no value was supplied, and converts numeric values to the
 * requested unit. ApplyRuleSelection stores the chosen calculation, injects UNIT_RATE and
 * FIXED_CHARGES, runs the formula and stores a rounded, non-negative cost. Depending on the throw
 * flag, errors either become warnings or are recorded through Fail and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SelnoTix.OverflightCost.Core
{
    internal abstract class CalculationContextBase : ICalculationExecutionContext
    {
        private readonly IParameterRepository parameterRepository;
        /// <summary>
        /// Keyed by DefinitionCode rather than Code, so two parameter codes that share one
        /// definition cannot both be given a value.
        /// </summary>
        private readonly Dictionary<string, ValuedParameter> valuedParameters = new Dictionary<string, ValuedParameter>();
        private readonly IParameterSpeculatorService parameterSpeculatorService;
        private readonly IParameterValueConverter valueConverter;
        private readonly LoggerWrapper logger;

        internal CalculationContextBase(Guid executionId, Guid contextId,
            IParameterRepository parameterRepository,
            IParameterSpeculatorService parameterSpeculatorService,
            IParameterValueConverter valueConverter,
            string fir, string airportICAO, Authority authority, LoggerWrapper logger)
        {
            this.parameterRepository = parameterRepository;
            this.parameterSpeculatorService = parameterSpeculatorService;
            this.valueConverter = valueConverter;
            this.logger = logger;

            this.FIR = fir ?? string.Empty;
            this.AirportICAO = airportICAO ?? string.Empty;
            this.Authority = authority;

            this.ExecutionId = executionId;
            this.ContextId = contextId;

            // Starts valid; the derived constructors clear IsValid when the FIR, airport or
            // authority is missing.
            this.IsValid = true;
        }

        public string FIR { get; private set; }

        public string AirportICAO { get; private set; }

        public Authority Authority { get; private set; }

        public bool HasAuthority => Authority != null;

        public Guid ExecutionId { get; private set; }

        public Guid ContextId { get; private set; }

        public IReadOnlyDictionary<string, ValuedParameter> ValuedParameters => valuedParameters;

        public AuthorityCalculation AppliedCalculation { get; private set; }

        public bool HasAppliedCalculation => AppliedCalculation != null;

        public int Cost { get; private set; }

        /// <summary>
        /// False until ApplyCost runs and set back to false by Fail, so a context that never
        /// reached ApplyCost reports no success.
        /// </summary>
        public bool Success { get; private set; }

        public bool IsValid { get; protected set; }

        public Exception Exception { get; private set; }

        public ICalculationLogger Logger => logger;

        public IReadOnlyList<LogEntry> LogEntries => logger.Entries;

        private Parameter GetFormulaParameter(string parameterCode, bool throwIfNotFound = false)
        {
            var p = parameterRepository.GetParameter(parameterCode, false, false);
            if (p != null)
            {
                return p;
            }
            HandleContextError("Unknown parameter: " + parameterCode, throwIfNotFound);
            return null;
        }

        public ICalculationExecutionContext AddParameterValue(string code, object value)
        {
            var p = parameterRepository.GetParameter(code, false, true);
            if (p != null)
            {
                // A second value for the same definition code fails the context and throws an
                // OverflightCostException through HandleContextError.
                if (valuedParameters.ContainsKey(p.DefinitionCode))
                {
                    HandleContextError("A parameter with the specified definition code is already known: " + p.DefinitionCode, true);
                    return this;
                }
                Debug("Adding parameter '" + code + "' with value '" + value?.ToString() + "'");
                valuedParameters.Add(p.DefinitionCode, new ValuedParameter(p, value));
                return this;
            }
            HandleContextError("Unable to add parameter value. Unknown parameter: " + code, true);
            return this;
        }

        /// <summary>
        /// Returns null and only logs a warning when no value is present, unless throwIfNotFound is
        /// set, in which case the context fails and an exception is thrown.
        /// </summary>
        public ValuedParameter GetValuedParameterByDefintionCode(string definitionCode, bool throwIfNotFound = false)
        {
            if (valuedParameters.ContainsKey(definitionCode))
            {
                return valuedParameters[definitionCode];
            }
            HandleContextError("No value specified for the parameter: " + definitionCode, throwIfNotFound);
            return null;
        }

        public object GetParameterValue(string parameterName)
        {
            var p = GetFormulaParameter(parameterName, true);
            // This lookup does not throw, so a missing value just logs a warning before the
            // speculator is asked.
            var valuedParameter = GetValuedParameterByDefintionCode(p.DefinitionCode);
            if (valuedParameter == null)
            {
                valuedParameter = parameterSpeculatorService.FindSpeculativeParameter(p, this);
                if (valuedParameter != null)
                {
                    // Storing the speculated value means later calls for the same definition code
                    // reuse it instead of asking the speculator again.
                    valuedParameters.Add(valuedParameter.Parameter.DefinitionCode, valuedParameter);
                }
                else
                {
                    HandleContextError("Unable to find speculative parameter: " + p.Code, true);
                    return null;
                }
            }

            if (valuedParameter.IsString)
            {
                return valuedParameter.Value;
            }

            if (valuedParameter.IsNumeric)
            {
                if (valuedParameter.Parameter.Unit.Equals(p.Unit))
                {
                    return valuedParameter.Value;
                }
                // The converter turns the stored double into the requested unit, and the stored
                // value must be a boxed double or the cast throws. ValuedParameter caches the
                // result per unit: with a value stored in unit A and two requests in unit B, the
                // converter runs once and the second request is served from the cache.
                return valuedParameter.GetValue(p.Unit, (x, u) =>
                {
                    var v = (double)x.Value;
                    var u0 = x.Parameter.Unit;
                    var v2 = valueConverter.Convert(u0, u, v);
                    Debug($"Value conversion of {x.Parameter.Code}: {v}{u0} -> {v2}{u}");
                    return v2;
                });
            }

            HandleContextError("Unsupported datatype for parameter: " + valuedParameter.Parameter.DataType.ToString(), true);
            return null;
        }

        /// <summary>
        /// Clamps negative results to zero before storing: a cost of -3 is logged as negative and
        /// stored as 0. The context is marked successful in both cases.
        /// </summary>
        private void ApplyCost(int cost)
        {
            var result = cost;
            if (result < 0)
            {
                Info("Negative cost (" + cost.ToString("0.0", CultureInfo.InvariantCulture) + "). Result changed to zero.");
                result = 0;
            }
            Cost = result;
            Success = true;

            if (HasAppliedCalculation)
            {
                Debug($"Calculation completed with the cost of {AppliedCalculation.Currency} {Cost}");
            }
            else
            {
                Debug($"Calculation completed with the cost of {Cost}");
            }
        }

        public void ApplyRuleSelection(IRuleSelectionResult result)
        {
            void LogCalculation()
            {
                Debug("Using formula: " + (AppliedCalculation.Formula?.FormulaText ?? string.Empty));
                Debug("Using currency: " + AppliedCalculation.Currency);
                var rulepath = new List<AuthorityRule>(5);
                // Walks from the rule that owns the calculation up through each Parent to the
                // root. The list is then reversed so the logged path reads from root to leaf, with
                // empty formula text shown as [EMPTY RULE].
                var r = AppliedCalculation.Parent;
                while (r != null)
                {
                    rulepath.Add(r);
                    r = r.Parent;
                }
                var path = from x in rulepath.AsEnumerable().Reverse() select (x.Formula?.FormulaText ?? string.Empty) into x select string.IsNullOrEmpty(x) ? "[EMPTY RULE]" : x;
                Debug($"Using rule path ({rulepath.Count}): {string.Join(" -> ", path)}");
            }

            var resultValue = 0.0;

            if (result.HasCalculation)
            {
                AppliedCalculation = result.Calculation;
                LogCalculation();
                // UNIT_RATE and FIXED_CHARGES are added as ordinary parameter values before
                // Execute, so the formula can read them through GetParameterValue. If values with
                // the same definition codes were already supplied, AddParameterValue throws.
                // Calling this method twice on one context throws for the same reason.
                AddParameterValue("UNIT_RATE", AppliedCalculation.UnitRate);
                AddParameterValue("FIXED_CHARGES", AppliedCalculation.FixedCharges);
                resultValue = result.Execute();
            }
            else
            {
                Info("No matching rule found. Assuming zero cost.");
            }
            // Math.Round uses banker's rounding by default, so 2.5 becomes 2 and 3.5 becomes 4. A
            // result of -1.6 rounds to -2 and ApplyCost then clamps it to 0. The no-match branch
            // stores a cost of 0 and still counts as success.
            ApplyCost((int)Math.Round(resultValue));
        }

        public void Info(string message)
        {
            logger.Info(message);
        }

        public void Warning(string message)
        {
            logger.Warning(message);
        }

        public void Error(string message)
        {
            logger.Error(message);
        }

        /// <summary>
        /// Logs the full exception text, keeps the exception and clears Success; IsValid and Cost
        /// are left unchanged.
        /// </summary>
        public void Fail(Exception ex)
        {
            Error(ex.ToString());
            Exception = ex;
            Success = false;
        }

        public void Debug(string message)
        {
            logger.Debug(message);
        }

        private void HandleContextError(string msg, bool @throw)
        {
            if (@throw)
            {
                try
                {
                    throw new OverflightCostException(msg, null);
                }
                catch (Exception ex)
                {
                    Fail(ex);
                    throw;
                }
            }
            else
            {
                Warning(msg);
            }
        }

        public abstract IOverflightCostResultItem CreateResult();

        public abstract ITerminalChargeResultItem CreateTerminalChargeResult();
    }
}
