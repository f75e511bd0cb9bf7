/*
 * Parses a line-based route calculation text and copies its per-route results onto an existing
 * list of flight routes. A lazily created singleton, guarded by a lock, exposes DoParse, which
 * checks its arguments and then reads the text line by line. The reader strips quotes, captures
 * the FUELUNIT and CURRENCY header values, and collects every line that follows the RESULTS
 * marker. Each collected line becomes a result record whose one-based index picks the route to
 * fill with fuel mass, minutes and money in the captured units. The methods are virtual and the
 * constructor protected, so a subclass can replace steps and be installed through the Instance
 * setter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using SelnoTix.Domain.ASRoute;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASFlight
{
    public class MRouteCalculationParser
    {
        protected MRouteCalculationParser() { }

        /// <summary>
        /// The getter creates the instance on first access inside the lock. Setting null makes the
        /// next get create a fresh default instance.
        /// </summary>
        public static MRouteCalculationParser Instance
        {
            get
            {
                lock (s_AccessControl)
                {
                    if (s_Instance == null)
                        s_Instance = new MRouteCalculationParser();

                    return s_Instance;
                }
            }
            set
            {
                lock (s_AccessControl)
                    s_Instance = value;
            }
        }

        /// <summary>
        /// Returns false without touching routes when validation fails. Otherwise it returns
        /// doParse's result, and bad data throws rather than returning false.
        /// </summary>
        public virtual bool DoParse(string routeCalculationString, FlightSpecification.EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            if (!validateArgs(routeCalculationString, flightSpec, routes))
                return false;

            return doParse(routeCalculationString, flightSpec, routes);
        }

        /// <summary>
        /// Rejects an empty or null text, a null specification, and a null or empty route list.
        /// </summary>
        protected virtual bool validateArgs(string routeCalculationString, FlightSpecification.EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            if (string.IsNullOrEmpty(routeCalculationString))
                return false;

            if (flightSpec == null)
                return false;

            if (routes == null || routes.Count == 0)
                return false;

            return true;
        }

        protected virtual bool doParse(string routeCalculationString, FlightSpecification.EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            // The identifiers are compared with the upper-cased line, so their case does not
            // matter. The captured value keeps its original case, e.g. "fuelunit;Kg" yields "Kg".
            string fuelUnitIdentifier = "FUELUNIT;";
            string fuelUnit = "";
            string currencyIdentifier = "CURRENCY;";
            string currency = "";
            string resultsIdentifier = "RESULTS;";
            List<string> resultTokens = new List<string>();
            bool resultTokenFound = false;

            using (StringReader sr = new StringReader(routeCalculationString))
            {
                // A line is collected before the RESULTS check runs, so the marker line itself is
                // skipped and every later line is taken, including blank ones, which make
                // doParseRouteResult throw.
                string textLine = sr.ReadLine();
                while (textLine != null)
                {
                    //Quotation only by open route, so we better remove it
                    textLine = textLine.Replace("\"", "");

                    // Parse only if results was found afterwards
                    if (resultTokenFound)
                        resultTokens.Add(textLine);

                    if (textLine.ToUpper().StartsWith(fuelUnitIdentifier))
                        fuelUnit = textLine.Substring(fuelUnitIdentifier.Length);

                    if (textLine.ToUpper().StartsWith(currencyIdentifier))
                        currency = textLine.Substring(currencyIdentifier.Length);

                    // Result is following in multiple tokens
                    if (textLine.ToUpper().StartsWith(resultsIdentifier))
                        resultTokenFound = true;

                    textLine = sr.ReadLine();
                }
            }

            // doParseRouteResult either returns true or throws, so one bad line aborts the rest.
            for (int iResultToken = 0; iResultToken < resultTokens.Count; iResultToken++)
            {
                string resultToken = resultTokens[iResultToken];

                ERouteCalculationResult routeResult;
                if (doParseRouteResult(resultToken, out routeResult))
                {
                    // Index is one-based, e.g. with 3 routes an index of 4 is skipped and index 3
                    // maps to routes[2].
                    if (routes.Count < routeResult.Index)
                        continue;

                    EFlightRoute route = routes[routeResult.Index - 1];
                    // A zero value leaves the route's existing value unchanged. The fuel unit is
                    // only checked when fuel is nonzero and must be lbs or Kg.
                    if (0 != routeResult.Fuel)
                    {
                        if (fuelUnit.Equals("lbs", StringComparison.CurrentCultureIgnoreCase))
                            route.RouteAircraftFuel = ASMass.Create(routeResult.Fuel, new Pound());
                        else if (fuelUnit.Equals("Kg", StringComparison.CurrentCultureIgnoreCase))
                        {
                            route.RouteAircraftFuel = ASMass.Create(routeResult.Fuel, new Kilogram());
                        }
                        else
                            throw new Exception("Unrecognized fuel unit");
                    }

                    if (0 != routeResult.Time)
                    {
                        route.RouteTime = ASTime.Create<Minute>(routeResult.Time);
                    }

                    // The currency is resolved for every parsed result, so an unknown currency
                    // throws even when all costs are zero.
                    ICurrencyUnit iCurrency;
                    if (currency.Equals("EUR", StringComparison.CurrentCultureIgnoreCase))
                        iCurrency = new Euro();
                    else if (currency.Equals("USD", StringComparison.CurrentCultureIgnoreCase))
                        iCurrency = new Dollar();
                    else
                        throw new Exception("Unrecognized currency unit for route comparison file");

                    if (0 != routeResult.AircraftCost)
                        route.RouteAircraftCost = ASMoney.Create(iCurrency, routeResult.AircraftCost);

                    if (0 != routeResult.FuelCost)
                        route.RouteAircraftFuelCost = ASMoney.Create(iCurrency, routeResult.FuelCost);

                    if (0 != routeResult.OverflightCost)
                        route.RouteTotalFlightCost = ASMoney.Create(iCurrency, routeResult.OverflightCost);

                    // Set after the available values are applied, even if every value was zero.
                    route.RouteCalculationSucceeded = true;
                }
            }

            return true;
        }

        /// <summary>
        /// Throws on an empty line or one without a semicolon. Otherwise the whole line is handed
        /// to ERouteCalculationResult, and the method never returns false.
        /// </summary>
        protected virtual bool doParseRouteResult(string routeResultString, out ERouteCalculationResult routeResult)
        {
            if (string.IsNullOrEmpty(routeResultString))
                throw new PPSFlightCalculatorAdapterException(SelnoTix.Domain.ASFlight.Ressources.Strings.ERR_PPS_ROUTECALC_RESULT_FILE_IS_EMPTY);

            if (routeResultString.IndexOf(";") < 0)
                throw new PPSFlightCalculatorAdapterException(SelnoTix.Domain.ASFlight.Ressources.Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);

            routeResult = new ERouteCalculationResult(routeResultString);
            return true;
        }

        #region Member Variables

        /// <summary>
        /// Null until first requested or explicitly assigned.
        /// </summary>
        private static MRouteCalculationParser s_Instance = null;

        /// <summary>
        /// Lock object shared by the Instance getter and setter.
        /// </summary>
        private static object s_AccessControl = new object();

        #endregion

    }
}
