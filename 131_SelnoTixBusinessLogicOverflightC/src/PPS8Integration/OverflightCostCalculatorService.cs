/*
 * Builds a ready calculator from an overflight-cost package and prices routes with it.
 * CreateCalculator loads the package and wraps its data sets in one static XML source. It then
 * stacks the repositories, speculators and context factory on that source and hands them to the
 * core calculator with an NCalc engine. Calculate turns each route segment into a parameter set
 * and prices the segments and the departure's terminal charge. Each cost is then converted from
 * the currency the calculator reports into the requested one, using the package's exchange-rate
 * set, which the service keeps.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.Core.Speculation;
using SelnoTix.OverflightCost.NCalc;
using SelnoTix.OverflightCost.Packaging.Core;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSource;

namespace SelnoTix.OverflightCost.PPS8Integration
{
    /// <summary>
    /// Joins the overflight-cost parts for PPS8: loads the OFC package, builds the XML repositories,
    /// the NCalc engine and the core calculator from it, and prices a route's FIR segments and the
    /// terminal charge of its departure airport in USD or EUR.
    /// </summary>
    public class OverflightCostCalculatorService
    {
        private readonly IOverflightCostCalculator calculator;
        private readonly IFIRRepository firRepository;
        private readonly ExchangeRateSet exchangeRates;
        private readonly ICalculationLogger logger;

        private OverflightCostCalculatorService(IOverflightCostCalculator calculator, IFIRRepository firRepository, ExchangeRateSet exchangeRates, ICalculationLogger logger)
        {
            this.calculator = calculator;
            this.firRepository = firRepository;
            this.exchangeRates = exchangeRates;
            // Replacing a null logger with EmptyLogger.Instance lets every calculator call pass
            // the logger on without a check.
            this.logger = logger ?? EmptyLogger.Instance;
        }

        /// <summary>
        /// The package is a package file, or a folder whose newest valid package is taken. Custom
        /// formula functions may be handed in; null means none.
        /// </summary>
        public static OverflightCostCalculatorService CreateCalculator(string ofcPackage, IEnumerable<IFunctionEvaluator> functionEvaluators, ICalculationLogger logger)
        {
            var package = LoadPackage(ofcPackage, logger);
            // One source object serves the parameter, authority and FIR repositories and the value
            // converter, so all of them read the same loaded package.
            var source = new StaticXmlSourceProvider(package.ParameterConfiguration, package.AuthoritySet, package.FIRMapping, package.AirportMapping, package.UnitDefinitionSet);
            var parameterRepository = new XmlParameterRepository(source);
            var authorityRepository = new XmlAuthorityRepository(source, source, source);
            var firRepository = new XmlFIRRepository(source);
            var speculators = new DefaultParameterSpeculatorService(new IParameterSpeculator[]
            {
                new GCDParameterSpeculator(parameterRepository),
                new OceanicParameterSpeculator(firRepository),
                new UsaFlightParameterSpeculator(),
                new DefaultValueParameterSpeculator()
            });
            var contextFactory = new DefaultCalculationContextFactory(new XmlConfigurationBasedValueConverter(source), speculators, parameterRepository, authorityRepository);
            // Each data set is registered under a fixed name with its package key. The exchange
            // rates are named here as well, although ConvertCurrency reads them directly from the
            // package's set.
            var references = StaticDataSourceReferenceProvider.Build()
                .WithReference("parameters", package.ParameterConfiguration.Key)
                .WithReference("authorities", package.AuthoritySet.Key)
                .WithReference("firmapping", package.FIRMapping.Key)
                .WithReference("airportmapping", package.AirportMapping.Key)
                .WithReference("units", package.UnitDefinitionSet.Key)
                .WithReference("exchangerates", package.ExchangeRateSet.Key)
                .Create();
            var calculator = new OverflightCostCalculator(contextFactory, parameterRepository, new NCalcCalculationEngine(functionEvaluators), references);
            return new OverflightCostCalculatorService(calculator, firRepository, package.ExchangeRateSet, logger);
        }

        private static IOverflightCostSourcePackage LoadPackage(string ofcPackage, ICalculationLogger logger)
        {
            if (!Directory.Exists(ofcPackage))
            {
                // A path that is not an existing folder is loaded as a single package file with
                // the second argument true, while files inside a folder are loaded with false.
                return PackageLoader.Load(ofcPackage, true, logger);
            }
            // Every file in the folder is loaded, invalid packages are dropped, and the one with
            // the latest Timestamp is taken. On a tie the stable sort keeps the file GetFiles
            // listed first. An empty folder, or one with no valid package, ends in the exception
            // below.
            var package = Directory.GetFiles(ofcPackage)
                .Select(x => PackageLoader.Load(x, false, logger))
                .Where(x => x.IsValid)
                .OrderByDescending(x => x.Timestamp)
                .FirstOrDefault();
            return package ?? throw new OverflightCostException("No valid overflight-cost package in " + ofcPackage);
        }

        public OverflightCostCalculationResultSet Calculate(int mtowLbs, string aircraftType, string dep, string dest, string currency, OverflightCostSegment[] segments)
        {
            // Each segment gets its own parameter set. It holds the four flight values shared by
            // the route plus that segment's flown and great-circle distances in nautical miles,
            // both widened from int to double.
            var segmentParameters = segments.Select(s =>
            {
                var p = new OverflightCostSegmentParameters(s.FIR);
                AddFlightParameters(p, mtowLbs, aircraftType, dep, dest);
                AddNumber(p, "DISTANCE", "NM", s.Distance);
                AddNumber(p, "GCD_DISTANCE", "NM", s.GCD);
                return p;
            }).ToArray();
            var result = calculator.Calculate(segmentParameters, logger);

            var items = new List<OverflightCostSegmentResult>(segments.Length);
            for (int i = 0; i < segments.Length; i++)
            {
                // Results are paired with input segments by position, so the calculator's result
                // list must keep the segments' order and hold at least as many items.
                var item = result[i];
                // The country comes from the FIR code the calculator reports, while the stored FIR
                // name and distance come from the input segment. An FIR the repository does not
                // know gives empty country fields.
                var fir = firRepository.GetFIR(item.FIR);
                items.Add(new OverflightCostSegmentResult(segments[i].FIR,
                    new OverflightCostCountry(fir?.CountryCode ?? string.Empty, fir?.CountryName ?? string.Empty),
                    ConvertCurrency(item.Cost, item.Currency, currency), segments[i].Distance, item.Success));
            }

            var terminalParameters = new TerminalChargeParameters(dep);
            AddFlightParameters(terminalParameters, mtowLbs, aircraftType, dep, dest);
            // The terminal charge is priced for the departure airport alone, with the same flight
            // parameters but no distances.
            var terminal = calculator.CalculateTerminalCharge(terminalParameters, logger).ResultItem;
            var terminalCharge = new TerminalChargeCostResult(dep,
                ConvertCurrency(terminal.Cost, terminal.Currency, currency), terminal.Success);

            return new OverflightCostCalculationResultSet(items, terminalCharge);
        }

        private void AddFlightParameters(ContextParametersBase parameters, int mtowLbs, string aircraftType, string dep, string dest)
        {
            AddNumber(parameters, "MTOW", "LBS", mtowLbs);
            AddText(parameters, "AIRCRAFT_TYPE", aircraftType);
            AddText(parameters, "DEP", dep);
            AddText(parameters, "DEST", dest);
        }

        /// <summary>
        /// Values whose parameter the package does not define are left out; a formula that needs
        /// one fails on its own context.
        /// </summary>
        private void AddNumber(ContextParametersBase parameters, string definitionCode, string unitCode, double value)
        {
            // Looked up by definition code and unit code together. When nothing is found for that
            // pair, the value is dropped without an error.
            var parameter = calculator.FindParameter(definitionCode, unitCode);
            if (parameter != null)
            {
                parameters.WithParameter(parameter, value);
            }
        }

        private void AddText(ContextParametersBase parameters, string code, string value)
        {
            var parameter = calculator.FindParameter(code);
            // A null value is skipped just like an undefined parameter; a null dest, for example,
            // adds no DEST parameter to any context.
            if (parameter != null && value != null)
            {
                parameters.WithParameter(parameter, value);
            }
        }

        /// <summary>
        /// Rates are units of the symbol per unit of the set's base currency.
        /// </summary>
        private double ConvertCurrency(double amount, string fromCurrency, string toCurrency)
        {
            // Zero needs no rate, and a missing source currency or a match that ignores case
            // leaves the amount as reported. In these cases no rate lookup takes place, so none
            // can throw.
            if (amount == 0 || string.IsNullOrEmpty(fromCurrency) || string.Equals(fromCurrency, toCurrency, StringComparison.OrdinalIgnoreCase))
            {
                return amount;
            }
            // Converts through the base currency. With base EUR and a USD rate of 1.1, 110 USD
            // becomes 110 / 1.1 * 1 = 100 EUR, and 100 EUR becomes 100 / 1 * 1.1 = 110 USD.
            return amount / GetRate(fromCurrency) * GetRate(toCurrency);
        }

        private double GetRate(string currency)
        {
            if (string.Equals(currency, exchangeRates.BaseSymbol, StringComparison.OrdinalIgnoreCase))
            {
                return 1.0;
            }
            // A missing rate array counts as empty, and the symbol is matched ignoring case.
            var rate = (exchangeRates.ExchangeRates ?? new ExchangeRate[0])
                .FirstOrDefault(x => string.Equals(x.Symbol, currency, StringComparison.OrdinalIgnoreCase));
            // Throwing on a missing or zero rate keeps the division in ConvertCurrency from
            // dividing by zero.
            if (rate == null || rate.Rate == 0)
            {
                throw new OverflightCostException("No exchange rate for currency " + currency);
            }
            return rate.Rate;
        }
    }
}
