/*
 * Hands out overflight cost calculators, caching one per user and per NAV2 connection string
 * picked for a given time. Calculators are resolved from a lazily created Unity container, which
 * needs an IOverflightCostCalculator registration before the first lookup. Each new calculator is
 * initialized with a nav lookup service, the assets path and whatever log path was set before it,
 * all through static state shared by every caller.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASNAV;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using NavLookup;
using Unity;

namespace RouteCalculation
{
    public class RouteCalculationManager
    {
        private static string logFilePath;
        private static UnityContainer _calculators;

        /// <summary>
        /// Outer key is the user and inner key the connection string; entries are never removed.
        /// </summary>
        private static Dictionary<IUser, Dictionary<string, IOverflightCostCalculator>> _cachedOverflightCostCalculators;

        public RouteCalculationManager()
        {
        }

        public static UnityContainer Calculators
        {
            // Created on first access, so registrations made through this property land in the
            // same container that resolves calculators.
            get { return _calculators ?? (_calculators = new UnityContainer()); }
        }

        public static void SetLogFilePath(string path)
        {
            logFilePath = path;
        }

        public static IOverflightCostCalculator GetOverflightCostCalculator(DateTime dateTime, IUser user)
        {
            if (_cachedOverflightCostCalculators == null)
            {
                _cachedOverflightCostCalculators =
                    new Dictionary<IUser, Dictionary<string, IOverflightCostCalculator>>();
            }

            if (!_cachedOverflightCostCalculators.ContainsKey(user))
            {
                _cachedOverflightCostCalculators.Add(user, new Dictionary<string, IOverflightCostCalculator>());
            }

            var currentCalculatorsForUser = _cachedOverflightCostCalculators[user];
            // Two times that map to the same connection string share one calculator.
            var nav2ConnectionString = NAVDataHelper.GetLatestValidNAV2ConnectionString(dateTime, true);

            // Only the first request for a user and connection pair builds a calculator; later
            // calls return it unchanged, even after SetLogFilePath.
            if (!currentCalculatorsForUser.ContainsKey(nav2ConnectionString))
            {
                IPPS8NavLookupService service = NavLookupService.Instance(dateTime, user);
                var assetsPath = EApplication.GenericInstance.ApplicationSettings.GetOverflightCostAssetsPath();
                var calculator = Calculators.Resolve<IOverflightCostCalculator>();
                calculator.Initialize(service, nav2ConnectionString, assetsPath, logFilePath);
                currentCalculatorsForUser.Add(nav2ConnectionString, calculator);
            }

            return currentCalculatorsForUser[nav2ConnectionString];
        }
    }
}
