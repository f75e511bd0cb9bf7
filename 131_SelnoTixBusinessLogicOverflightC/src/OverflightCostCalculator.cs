/*
 * Computes overflight charges for one flight. The ATC route text is resolved into coordinates,
 * near-duplicate points are dropped, and the path is cut into per-FIR sections whose distances go
 * to the cost service. The service's result is then mapped into a FlightCostResult. Initialize
 * builds the resolver, airspace lookup, intersector and cost service that every later call uses,
 * so it must run first; until then those fields are null. A route that fails to resolve returns a
 * result that carries only the error message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.GeoTools;
using SelnoTix.OverflightCost.PPS8Integration;
using SelnoTix.BusinessLogic.OverflightCost.Model;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.BusinessLogic.OverflightCost
{
    public class OverflightCostCalculator : IOverflightCostCalculator
    {
        private ATCRouteResolverManager resolver;
        private AreaIntersector areaIntersector;
        private IAirspaceLookup lookup;
        private OverflightCostCalculatorService calculator;


        /// <summary>
        /// Dependencies are wired in order: the intersector needs the airspace lookup, and the cost
        /// service gets a logger writing to an "OFC" log under logPath.
        /// </summary>
        public void Initialize(IPPS8NavLookupService service, string connectionString, string ofcPackage, string logPath)
        {
            resolver = new ATCRouteResolverManager(service);
            lookup = new AirspaceLookup(connectionString);
            areaIntersector = new AreaIntersector(lookup);
            var logger = new OverflightCalculationLogger(ASLogManager.Instance.GetLogger("OFC", logPath));
            calculator = OverflightCostCalculatorService.CreateCalculator(ofcPackage,null ,logger);
        }

        public IFlightCostResult CalculateOverflightCost(string dep, string dest, int initialFlightlevel, string atcRoute, string aircraftType, int mtowLbs, ICurrencyUnit currency)
        {
            string parsingErrorMessage = string.Empty;
            // ParseRoute signals failure by returning null and putting the reason in
            // parsingErrorMessage.
            var points = ParseRoute(dep, dest, atcRoute, initialFlightlevel, out parsingErrorMessage);
            if (points == null)
            {
                return new FlightCostResult(parsingErrorMessage);
            }

            var segments = FindCrossings(points);

            return CalculateCost(dep, dest, aircraftType, mtowLbs, currency, segments); 
        }

        private IFlightCostResult CalculateCost(string dep, string dest, string aircraftType, int mtowLbs, ICurrencyUnit currency, OverflightCostSegment[] segments)
        {
            // Any currency other than Dollar is requested as EUR, so the calculator only ever
            // receives "USD" or "EUR", and the costs are labelled with the currency used.
            var resultSet = calculator.Calculate(mtowLbs, aircraftType, dep, dest, currency is Dollar ? "USD" : "EUR", segments);

           return MapOverflightCost(resultSet, currency is Dollar ? currency : new Euro());
        }

        /// <summary>
        /// Builds one OverflightCost per FIR result, labels every amount with the given currency,
        /// and returns a success result with no error message.
        /// </summary>
        private IFlightCostResult MapOverflightCost(OverflightCostCalculationResultSet resultSet, ICurrencyUnit currency)
        {
            var overflightCostResults = new List<IEOverflightCost>();

            foreach (var financeResult in resultSet.OverflightCostResults)
            {
                overflightCostResults.Add(new OverflightCost.Model.OverflightCost()
                {
                    FirIcaoCode = financeResult.FIR,
                    FirCountryCode = financeResult.Country.Code,
                    FirCountryName = financeResult.Country.Name,
                    Cost = new ASMoney(financeResult.Cost, currency),
                    Distance = financeResult.Distance
                });
            }

            // The summed overflight amount is rebuilt from the mapped rows' base values, while the
            // terminal charge and total are taken as the service reports them.
            var overallOverflightCosts = new ASMoney(overflightCostResults.Sum(x => x.Cost.BaseValue), currency);
            var terminalCharge = new ASMoney(resultSet.TerminalChargeResult.Cost, currency);
            var totalCost = new ASMoney(resultSet.TotalCost, currency);

            return new FlightCostResult(overflightCostResults, overallOverflightCosts, terminalCharge, totalCost, null);
        }


        private IList<IPoint> ParseRoute(string dep, string dest, string atcRoute, int initialFlightlevel, out string parseErrorgMessage)
        {
            // The message is cleared first, so callers see an empty message on success.
            parseErrorgMessage = string.Empty;
            var resolverResult = resolver.ResolveAtcRoute(dep, dest, atcRoute, initialFlightlevel);
            // Any non-blank resolver error stops the parse, and the text gets a prefix, so an
            // error "X" becomes "ATC Parse failure: X".
            if (!string.IsNullOrWhiteSpace(resolverResult.ATCRouteError))
            {
                parseErrorgMessage = string.Format("ATC Parse failure: {0}", resolverResult.ATCRouteError);
                return null;
            }

            var resolvedAtcRoute = resolverResult.ResolvedRoute;
            var points = ConvertPoints(resolvedAtcRoute.Route);
            return points;
        }

        private OverflightCostSegment[] FindCrossings(IList<IPoint> points)
        {
            // Near-identical consecutive points are removed before the route is cut into area
            // sections.
            var filteredPoints = points.GeographicallyDistinct(areaIntersector);
            var sections = areaIntersector.GetIntersections(filteredPoints);
            return ConvertIntersections(sections);
        }

        private IList<IPoint> ConvertPoints(IEnumerable<ResolvedATCRoutePoint> routePoints)
        {
            List<IPoint> points = new List<IPoint>();
            foreach (var p in routePoints)
            {                
                // Only position and identifier are copied; the other Point fields stay at their
                // defaults.
                points.Add(new Point { Lat = p.Lat, Lon = p.Lon, Identifier = p.Identifier });
            }

            return points;
        }

        private OverflightCostSegment[] ConvertIntersections(ISectionList list)
        {
            // Each section's Distance and GCD are rounded to whole numbers. Segments with a null
            // or empty FIR code are dropped, so only named FIRs reach the cost service.
            return list.Distances.Select(x => new OverflightCostSegment(x.Info.Code, IntToDouble(x.Distance), IntToDouble(x.GCD))).Where(x => !string.IsNullOrEmpty(x.FIR)).ToArray();
        }

        /// <summary>
        /// This rounds to the nearest int with Math.Round's default to-even rule at midpoints, so
        /// 12.5 becomes 12, 13.5 becomes 14 and 13.4 becomes 13.
        /// </summary>
        private int IntToDouble(double value)
        {
            return (int)Math.Round(value);
        }
    }
}
