/*
 * Fills in each resolved point's speed, level and distances, and rebuilds the filed route text.
 * ComposeFinalRoute walks the shortest-path points in order, carrying the latest speed and level
 * found in each point's ATC source forward and accumulating great-circle distances.
 * AddMissingDirects works on the tokenized elements after the handlers have set their types.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Models;
using System;
using System.Collections.Generic;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class FinalRouteHandler : IFinalRouteHandler
    {
        private readonly IAtcElementHandlerSpeedAltitude speedAltHandler;

        public FinalRouteHandler(IAtcElementHandlerSpeedAltitude speedAltHandler)
        {
            this.speedAltHandler = speedAltHandler;
        }

        /// <summary>
        /// Mutates and returns the same RoutePoint objects in path order. A speed or level in a
        /// point's ATC source applies from that point onward, and the last point gets both cleared.
        /// </summary>
        public List<RoutePoint> ComposeFinalRoute(IList<RoutePoint> routePoints, string currentSpeed, string currentAltitude)
        {
            var finalRoute = new List<RoutePoint>();

            for (int i = 0; i < routePoints.Count; i++)
            {
                var rule = string.Empty;
                GetSpeedAltitude(routePoints[i].ATCSource, ref currentSpeed, ref currentAltitude, ref rule);

                // A VFR marker switches the point to VFR unless it is already IFR, and the carried
                // level is dropped.
                if (rule == "VFR" && routePoints[i].FlightRule != "IFR")
                {
                    routePoints[i].FlightRule = rule;
                    currentAltitude = "";
                }

                // if we reached the final destination, reset the speed and altitude
                if (i == routePoints.Count - 1)
                {
                    currentAltitude = string.Empty;
                    currentSpeed = string.Empty;
                }

                routePoints[i].Altitude = currentAltitude;
                routePoints[i].Speed = currentSpeed;

                // Any VFR point, however it became VFR, clears the level carried to the points
                // after it.
                if (routePoints[i].FlightRule == "VFR")
                {
                    currentAltitude = string.Empty;
                }

                // The first point starts at zero; each later point adds its great-circle leg to
                // the previous running total.
                if (i > 0)
                {
                    // calculate the distance and set it for this point
                    double distance = AtcElementHandlerUtils.GetGCDistance(routePoints[i - 1], routePoints[i]);
                    routePoints[i].DistanceFromPreviousPoint = distance;
                    routePoints[i].AccumulatedDistance = routePoints[i - 1].AccumulatedDistance + distance;
                }
                else
                {
                    routePoints[i].DistanceFromPreviousPoint = 0;
                    routePoints[i].AccumulatedDistance = 0;
                }

                finalRoute.Add(routePoints[i]);
            }

            return finalRoute;
        }

        /// <summary>
        /// Copies each element's Source in order, inserting DCT before a Point whose previous
        /// element is a Point or Rule; for example, points A then B give A DCT B.
        /// </summary>
        public List<string> AddMissingDirects(List<AtcElement> atcElements)
        {
            var result = new List<string>();

            /* gather all valid ATC tokens and construct a direct token if required (first token is not a direct) */
            for (int i = 0; i < atcElements.Count; i++)
            {
                var atcElement = atcElements[i];

                if (atcElement.Type == AtcElementType.Point)
                {
                    if (atcElement.Previous != null)
                    {
                        switch (atcElement.Previous.Type)
                        {
                            /* previous element is a point; add a direct item */
                            case AtcElementType.Point:
                            /* previous element is a rule; add a direct item as well*/
                            case AtcElementType.Rule:
                                result.Add("DCT");
                                break;
                        }
                    }
                }

                result.Add(atcElement.Source);
            }

            return result;
        }

        /// <summary>
        /// Resets rule first; a VFR level sets rule and returns without touching altitude, while an
        /// empty component leaves the carried value as it was.
        /// </summary>
        private void GetSpeedAltitude(string atcItem, ref string speed, ref string altitude, ref string rule)
        {
            rule = string.Empty;

            var spd = speedAltHandler.ExtractSpeedComponent(atcItem);
            var alt = speedAltHandler.ExtractAltitudeComponent(atcItem);

            if (!string.IsNullOrEmpty(spd)) speed = spd;

            if (!string.IsNullOrEmpty(alt))
            {
                // VFR flight;
                if (alt == "VFR")
                {
                    rule = "VFR";
                    return;
                }

                altitude = alt;
            }
        }
    }
}
