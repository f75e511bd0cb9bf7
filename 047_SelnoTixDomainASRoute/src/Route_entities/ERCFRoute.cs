/*
 * Custom flight route whose ATC strings start at an RCF point. Each ATC route getter takes the
 * base class's string and passes it through RouteFromRCFPoint, which first replaces any "RCF" plus
 * two digits with RCFPoint and then drops everything before the first occurrence of that point.
 * The calculated route is trimmed on assignment and stored, and it is formatted by the base
 * class's FormatCalculatedATCRoute on every read. GetOriginalATCRoute and
 * GetOriginalATCRouteWithoutSIDSTAR give the untrimmed base strings.
 */
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Text.RegularExpressions;

namespace SelnoTix.Domain.ASRoute.Route_entities
{
    public class ERCFRoute : ECustomFlightRoute
    {
        /// <summary>
        /// Starts as an empty string, not null; it holds the trimmed but unformatted value.
        /// </summary>
        private string m_CalculatedATCRoute = "";

        public ERCFRoute(IFlightRouteController controller, string originalAtcRoute) : base(controller, originalAtcRoute) { }
        public ERCFRoute(IAirport dep, IAirport dst, IFlightRouteController controller, string originalAtcRoute) : base(dep, dst, controller, originalAtcRoute) { }

        public override string ATCRoute
        {
            get
            {
                var route = base.ATCRoute;
                return RouteFromRCFPoint(route, RCFPoint);
            }
        }

        public override string ATCRouteWithoutSIDSTAR
        {
            get
            {
                var route = base.ATCRouteWithoutSIDSTAR;
                return RouteFromRCFPoint(route, RCFPoint);
            }
        }

        public override string ATCRouteWithoutSID
        {
            get
            {
                var route = base.ATCRouteWithoutSID;
                return RouteFromRCFPoint(route, RCFPoint);
            }
        }

        public override string ATCRouteWithoutSTAR
        {
            get
            {
                var route = base.ATCRouteWithoutSTAR;
                return RouteFromRCFPoint(route, RCFPoint);
            }
        }


        public override string CalculatedATCRoute
        {
            // Formatting runs on each read, so callers see the formatted form while the field
            // keeps the unformatted one.
            get => FormatCalculatedATCRoute(m_CalculatedATCRoute);
            set
            {
                var routeCalculated = RouteFromRCFPoint(value, RCFPoint);
                // The comparison is against the stored unformatted value, not the formatted getter
                // result.
                if (routeCalculated != m_CalculatedATCRoute)
                {
                    m_CalculatedATCRoute = routeCalculated;
                    // The route event comes first, then the property notifications;
                    // IsCalculatedATCRouteDifferentFromATCRoute is announced too because it
                    // depends on this value.
                    RaiseCalculatedATCRouteChanged();
                    RaisePropertyChanged(nameof(CalculatedATCRoute));
                    RaisePropertyChanged(nameof(IsCalculatedATCRouteDifferentFromATCRoute));
                }
            }
        }

        public string GetOriginalATCRoute()
        {
            return base.ATCRoute;
        }

        public string GetOriginalATCRouteWithoutSIDSTAR()
        {
            return base.ATCRouteWithoutSIDSTAR;
        }

        #region RCF

        /// <summary>
        /// Read on every getter call, so changing it changes the ATC route getters at once; a
        /// calculated route already stored keeps the trimming done when it was set.
        /// </summary>
        public string RCFPoint { get; set; }
        private string RouteFromRCFPoint(string atcRoute, string rcfPoint)
        {
            // Without a route or a point the input comes back unchanged.
            if (string.IsNullOrEmpty(atcRoute) || string.IsNullOrEmpty(rcfPoint)) return atcRoute;
            // Example: "AAA RCF02 BBB" with RCFPoint "YPT" becomes "AAA YPT BBB", then the
            // substring below gives "YPT BBB".
            if (Regex.IsMatch(atcRoute, @"RCF\d{2}"))
            {
                atcRoute = Regex.Replace(atcRoute, @"RCF\d{2}", rcfPoint);
            }
            var rcfIndex = atcRoute.IndexOf(rcfPoint, StringComparison.Ordinal);
            // If the point is not found, the whole route is returned untrimmed.
            if (rcfIndex < 0 || rcfIndex > atcRoute.Length) return atcRoute;
            return atcRoute.Substring(rcfIndex);
        }

        #endregion
    }
}
