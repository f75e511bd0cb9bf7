/*
 * Custom flight route whose ATC strings start at a PDP point. Each ATC route getter takes the base
 * class's string and passes it through RouteFromPDPPoint, which first replaces any "PDP" plus two
 * digits with PDPPoint and then drops everything before the first occurrence of that point. The
 * calculated route is trimmed the same way on assignment, and change notifications fire only when
 * the trimmed value differs. GetOriginalATCRoute and GetOriginalATCRouteWithoutSIDSTAR give the
 * untrimmed base strings.
 */
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Text.RegularExpressions;

namespace SelnoTix.Domain.ASRoute.Route_entities
{
    public class EPDPRoute : ECustomFlightRoute
    {
        /// <summary>
        /// Starts as an empty string, not null, so the first comparison in the setter is against
        /// "".
        /// </summary>
        private string m_CalculatedATCRoute = "";

        public EPDPRoute(IFlightRouteController controller, string originalAtcRoute) : base(controller, originalAtcRoute) { }
        public EPDPRoute(IAirport dep, IAirport dst, IFlightRouteController controller, string originalAtcRoute) : base(dep, dst, controller, originalAtcRoute) { }

        public override string ATCRoute
        {
            get
            {
                var route = base.ATCRoute;
                return RouteFromPDPPoint(route, PDPPoint);
            }
        }

        public override string ATCRouteWithoutSIDSTAR
        {
            get
            {
                var route = base.ATCRouteWithoutSIDSTAR;
                return RouteFromPDPPoint(route, PDPPoint);
            }
        }

        public override string ATCRouteWithoutSID
        {
            get
            {
                var route = base.ATCRouteWithoutSID;
                return RouteFromPDPPoint(route, PDPPoint);
            }
        }

        public override string ATCRouteWithoutSTAR
        {
            get
            {
                var route = base.ATCRouteWithoutSTAR;
                return RouteFromPDPPoint(route, PDPPoint);
            }
        }


        public override string CalculatedATCRoute
        {
            get => m_CalculatedATCRoute;
            set
            {
                // The value is trimmed before comparing, so two inputs that trim to the same
                // string raise no events.
                var routeCalculated = RouteFromPDPPoint(value, PDPPoint);
                if (m_CalculatedATCRoute != routeCalculated)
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

        #region PDP

        /// <summary>
        /// Read on every getter call, so changing it changes the ATC route getters at once; a
        /// calculated route already stored keeps the trimming done when it was set.
        /// </summary>
        public string PDPPoint { get; set; }
        private string RouteFromPDPPoint(string atcRoute, string pdpPoint)
        {

            // Without a route or a point the input comes back unchanged.
            if (string.IsNullOrEmpty(atcRoute) || string.IsNullOrEmpty(pdpPoint)) return atcRoute;
            // Example: "AAA PDP01 BBB" with PDPPoint "XPT" becomes "AAA XPT BBB", then the
            // substring below gives "XPT BBB".
            if (Regex.IsMatch(atcRoute, @"PDP\d{2}"))
            {
                atcRoute = Regex.Replace(atcRoute, @"PDP\d{2}", pdpPoint);
            }
            var pdpIndex = atcRoute.IndexOf(pdpPoint, StringComparison.Ordinal);
            // If the point is not found, the whole route is returned untrimmed.
            if (pdpIndex < 0 || pdpIndex > atcRoute.Length) return atcRoute;
            return atcRoute.Substring(pdpIndex);
        }

        #endregion
    }
}
