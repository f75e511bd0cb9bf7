/*
 * Translates between the flight domain and the border-intersection web service. One direction
 * turns a single-leg flight specification into the service's request shape. The other turns the
 * service's intersection points, together with the flight log, into an ordered list of airport,
 * waypoint and FIR or country crossing items. On that return path, service points are first mapped
 * to local entity types and then turned into items; waypoints are corrected against the flight
 * log's nav events, crossings inherit a neighbouring waypoint's distance correction and are
 * snapped to waypoints within one unit, and the list is sorted by distance. Crossings that still
 * have no time then get one from the preceding segment, and failures in that last step are logged
 * and swallowed.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Xml.Serialization;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASErrorHandling.Log;
using SelnoTix.Utility.ASGeometry.Algorithms.Intersection_Algorithms;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.BorderIntersection.Managers.Translation
{
    using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
    /// <summary>
    /// Extension and helper methods with no state beyond the shared logger; every private helper
    /// below is reached from one of the two public entry points.
    /// </summary>
    public static class Extensions
    {
        #region Public Functions

        /// <summary>
        /// Builds the service-side flight specification from a domain specification. Departure
        /// time, tail number, flight level and airport identifiers are copied straight across, and
        /// the aircraft type's ICAO id fills both the type field and the ident field. Aircraft,
        /// AircraftType and both airports are dereferenced directly, so they must be set.
        /// </summary>
        public static IFlightSpecification ConvertFlightSpecification(this SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightSpecification flightSpecification)
        {
            if (flightSpecification == null)
            {
                throw new ArgumentNullException("flightSpecification");
            }

            // Only the concrete single-leg type is accepted; any other implementation fails this
            // cast and is rejected just below.
            var singleLegFlightSpecification = flightSpecification as ASFlight.FlightSpecification.EFlightSpecification;

            if (singleLegFlightSpecification == null)
            {
                throw new ArgumentException("Must be single leg flightSpecification");
            }

            // Declared as the interface but built as the entity type, which is why the optional
            // settings below are reached through casts.
            SelnoTix.Foundation.ASWebServices.Interfaces.IFlightSpecification convertedFlightSpec = new SelnoTix.Domain.BorderIntersection.Entity.FlightSpecification()
                             {
                                 ScheduledTimeOfDeparture = singleLegFlightSpecification.DepartureTime,
                                 AircraftTailNumber = singleLegFlightSpecification.Aircraft.TailNumber,
                                 TypeOfAircraft = singleLegFlightSpecification.AircraftType.ICAOId,
                                 ICAOIdent = singleLegFlightSpecification.AircraftType.ICAOId,
                                 FlightLevel = singleLegFlightSpecification.Flightlevel,
                                 DepartureAirport = singleLegFlightSpecification.DepartureAirport.Identifier,
                                 DestinationAirport = singleLegFlightSpecification.DestinationAirport.Identifier
                             };

            // The route is optional; when present its ATC route text is trimmed of surrounding
            // whitespace, and when absent ATCRoute keeps its default.
            if (singleLegFlightSpecification.FlightRoute != null)
            {
                ((Entity.FlightSpecification)convertedFlightSpec).ATCRoute = singleLegFlightSpecification.FlightRoute.ATCRoute.Trim();
            }

            ((Entity.FlightSpecification)convertedFlightSpec).CalculationOptions = new Entity.FlightCalculationOptions();

            // A calculation options object is attached in every case; without source SID/STAR
            // settings, the defaults choose the longest SID/STAR and switch off the shortest,
            // static-distance and full-calculation modes.
            if (singleLegFlightSpecification.SIDSTARCalculationOptions != null)
            {
                ((Entity.FlightSpecification)convertedFlightSpec).CalculationOptions.SIDSTAROptions = new Entity.FlightCalculationSIDSTAROptions()
                {
                    UseLongestSIDSTAR = singleLegFlightSpecification.SIDSTARCalculationOptions.UseLongestSIDSTAR,
                    UseShortestSIDSTAR = singleLegFlightSpecification.SIDSTARCalculationOptions.UseShortestSIDSTAR,
                    UseStaticSIDSTARDistance = singleLegFlightSpecification.SIDSTARCalculationOptions.UseStaticSIDSTARDistance,
                    FullSIDSTARCalculation = singleLegFlightSpecification.SIDSTARCalculationOptions.FullSIDSTARCalculation
                };
            }
            else
            {
                ((Entity.FlightSpecification)convertedFlightSpec).CalculationOptions.SIDSTAROptions = new Entity.FlightCalculationSIDSTAROptions()
                {
                    UseLongestSIDSTAR = true,
                    UseShortestSIDSTAR = false,
                    UseStaticSIDSTARDistance = false,
                    FullSIDSTARCalculation = false
                };
            }

            return convertedFlightSpec;
        }

        /// <summary>
        /// Builds the result from the service response and the flight log. An unsuccessful
        /// response, one with no intersection points, or a null flight log all give an empty result
        /// rather than an error. The specification supplies the airports and the departure time for
        /// the start item, while the log supplies the path, its departure time and the totals used
        /// for the destination item.
        /// </summary>
        public static Entity.BorderIntersectionResult TranslateToBorderIntersectionResult(this IBorderIntersectionResponse response, ASFlight.FlightSpecification.EFlightSpecification flightSpecification, EFlightLog flightLog)
        {
            if (response == null)
            {
                throw new ArgumentNullException("response");
            }

            var result = new Entity.BorderIntersectionResult();

            if (response.Success && response.IntersectionPoints != null && response.IntersectionPoints.Any())
            {
                List<IPathPoint> path;
                DateTime std;
                TimeSpan totalEET;
                ASLength totalDistance;
                // The returned flag is not read; only a null path stops processing here.
                TryCreatePath(flightLog, out path, out std, out totalEET, out totalDistance);
                if (path == null)
                {
                    return result;
                }

                var borderInterSectionItems = new List<Entity.BorderIntersectionItem>();
                var pathPointArgs = new List<Entity.BorderIntersectionPointArg>();
                // Path points are cast back to the entity argument type so their nav events can be
                // searched by waypoint id or by position.
                pathPointArgs.AddRange(path.Select(p => (Entity.BorderIntersectionPointArg)p));

                // SID and STAR nodes are dropped before translation, so procedure points never
                // become items.
                foreach (var point in ConvertIntersectionpoints(response.IntersectionPoints).Where(i => i.IntersectionNodeType != Entity.IntersectionNodeType.SID && i.IntersectionNodeType != Entity.IntersectionNodeType.STAR))
                {
                    if (point != null)
                    {
                        // Start and end points are told apart only by distance: exactly zero means
                        // departure, anything else means destination. Example: a point at 0
                        // becomes the departure airport with zero EET at the specification's
                        // departure time; a point at 812.4 becomes the destination with the log's
                        // total EET, an arrival of log departure plus that EET, and the log's
                        // total distance in nautical miles instead of 812.4.
                        if (point is Entity.StartEndPoint)
                        {
                            if (point.DistanceFromStart == 0)
                            {
                                var departureAirport = flightSpecification.DepartureAirport;
                                var startItem = point.TranslateToAirportItem(departureAirport, TimeSpan.Zero, flightSpecification.DepartureTime, 0);
                                borderInterSectionItems.Add(startItem);
                            }
                            else
                            {
                                var destinationAirport = flightSpecification.DestinationAirport;
                                var endItem = point.TranslateToAirportItem(destinationAirport, totalEET, std.Add(totalEET), totalDistance.In<NauticalMile>());
                                borderInterSectionItems.Add(endItem);
                            }

                        }
                        else
                        {
                            // Waypoints and border crossings become items here; points that
                            // translate to null are dropped.
                            var item = point.TranslateToBorderIntersectionItem(point.Fraction, std, pathPointArgs);
                            if (item != null)
                            {
                                borderInterSectionItems.Add(item);
                            }
                        }
                    }
                }

                // The order of the next steps matters. Waypoints are re-matched to the log,
                // crossings then borrow waypoint distance corrections while the list is still in
                // service order, sorting follows, and EET filling needs the sorted list to find
                // each segment's preceding waypoint or airport.
                AdjustWaypointItems(path, std, ref borderInterSectionItems);

                AdjustBorderIntersectionDistances(borderInterSectionItems);

                // Sorting by corrected distance puts items in route order; the EET step then takes
                // its totals from the last item.
                borderInterSectionItems = borderInterSectionItems.OrderBy(i => i.DistanceFromStart).ToList();

                AdjustBorderIntersectionItems(ref borderInterSectionItems);

                foreach (var item in borderInterSectionItems)
                {
                    result.Items.Add(item);
                }
            }

            return result;
        }

        /// <summary>
        /// Visits items in list order and adjusts them in place, so later items are compared with
        /// neighbours that may already have been shifted.
        /// </summary>
        private static void AdjustBorderIntersectionDistances(List<Entity.BorderIntersectionItem> borderInterSectionItems)
        {
            for (var i = 0; i < borderInterSectionItems.Count; i++)
            {
                var item = borderInterSectionItems[i];

                // Called for every index; the callee itself skips index zero, non-crossing items
                // and items that already carry extra distance.
                AdjustBorderIntersectionDistance(borderInterSectionItems, i);

                if (item.BorderIntersectionItemType == BorderIntersectionItemType.FirIntersection
                    || item.BorderIntersectionItemType == BorderIntersectionItemType.CountryIntersection
                    || item.BorderIntersectionItemType == BorderIntersectionItemType.CountryAndFirIntersection)
                {
                    AdjustBorderIntersectionDistanceRelativeToNearbyWaypoint(borderInterSectionItems, i);
                }
            }
        }

        /// <summary>
        /// Snaps a border crossing onto a waypoint when their distances differ by less than one
        /// unit, checking first the nearest waypoint after it in the list and then the nearest one
        /// before it. Example: a FIR crossing at 120.4 whose next waypoint is at 121.0 (difference
        /// 0.6) moves to 121.0; at 119.8 the difference is 1.2, so the previous waypoint is tried
        /// instead.
        /// </summary>
        private static void AdjustBorderIntersectionDistanceRelativeToNearbyWaypoint(List<Entity.BorderIntersectionItem> borderInterSectionItems, int i)
        {
            if (borderInterSectionItems == null || !borderInterSectionItems.Any() 
                || i < 0 || i >= borderInterSectionItems.Count)
            {
                return;
            }

            var borderedItem = borderInterSectionItems[i];
            // Waypoints themselves are never moved by this step.
            if (borderedItem == null || borderedItem.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint)
            {
                return;
            }

            if (i + 1 <= borderInterSectionItems.Count)
            {
                // Only the first waypoint after the crossing in list order is considered, not the
                // one closest in distance.
                var nextItem = borderInterSectionItems.Skip(i + 1).FirstOrDefault(w => w.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint);
                if (nextItem != null && Math.Abs(borderedItem.DistanceFromStart - nextItem.DistanceFromStart) < 1)
                {
                    borderedItem.DistanceFromStart = nextItem.DistanceFromStart;
                    return;
                }
            }

            if (i >= 1)
            {
                // Take(i) keeps only the items before the crossing, and LastOrDefault picks the
                // one nearest to it in list order.
                var prevItem = borderInterSectionItems.Take(i).LastOrDefault(w => w.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint);
                if (prevItem != null && Math.Abs(borderedItem.DistanceFromStart - prevItem.DistanceFromStart) < 1)
                {
                    borderedItem.DistanceFromStart = prevItem.DistanceFromStart;
                    return;
                }
            }
        }

        /// <summary>
        /// Maps each service point to its entity counterpart and skips null entries; a null or
        /// empty input gives an empty list, and an unknown point subtype throws from the
        /// single-point conversion.
        /// </summary>
        private static IEnumerable<Entity.IntersectionPoint> ConvertIntersectionpoints(IEnumerable<IntersectionPoint> intersectionPoints)
        {
            var converted = new List<Entity.IntersectionPoint>();
            if (intersectionPoints == null || !intersectionPoints.Any())
            {
                return converted;
            }
            foreach (var inter in intersectionPoints)
            {
                var point = ConvertIntersectionpoint(inter);
                if (point != null)
                {
                    converted.Add(point);
                }

            }
            return converted;
        }

        /// <summary>
        /// Chooses the entity type by testing the service point against start/end, border-crossing
        /// and input types in that order. Start/end points keep the airspace they lie in, border
        /// points keep the airspaces on both sides, and input points keep their id, country, FIR
        /// and segment to the next point.
        /// </summary>
        private static Entity.IntersectionPoint ConvertIntersectionpoint(IntersectionPoint intersectionPoint)
        {

            if (intersectionPoint == null)
            {
                return null;
            }

            var startEnd = intersectionPoint as StartEndPoint;
            if (startEnd != null)
            {
                return new Entity.StartEndPoint()
                {
                    IntersectionNodeType = intersectionPoint.IntersectionNodeType.ConvertIntersectionNodeType(),
                    Fraction = startEnd.Fraction,
                    DistanceFromStart = startEnd.DistanceFromStart,
                    Coordinate = startEnd.Coordinate.ConvertCoordinate(),
                    FIR = startEnd.FIR,
                    InAirspace = startEnd.InAirspace.ConvertAirspace()
                };
            }

            var bordered = intersectionPoint as SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.BorderIntersectionPoint;
            if (bordered != null)
            {
                return new Entity.BorderIntersectionPoint()
                {
                    IntersectionNodeType = intersectionPoint.IntersectionNodeType.ConvertIntersectionNodeType(),
                    Fraction = bordered.Fraction,
                    DistanceFromStart = bordered.DistanceFromStart,
                    Coordinate = bordered.Coordinate.ConvertCoordinate(),
                    Entry = bordered.Entry.ConvertAirspace(),
                    Exit = bordered.Exit.ConvertAirspace()
                };
            }

            var input = intersectionPoint as InputPoint;
            if (input != null)
            {
                return new Entity.InputPoint()
                {
                    IntersectionNodeType = intersectionPoint.IntersectionNodeType.ConvertIntersectionNodeType(),
                    Fraction = intersectionPoint.Fraction,
                    DistanceFromStart = intersectionPoint.DistanceFromStart,
                    Coordinate = intersectionPoint.Coordinate.ConvertCoordinate(),
                    Id = input.Id,
                    CountryCode = input.CountryCode,
                    CountryName = input.CountryName,
                    FIR = input.FIR,
                    SegmentToNextPoint = input.SegmentToNextPoint
                };
            }
            // A point subtype with no mapping aborts the whole translation.
            throw new ApplicationException("Intersection point type unknown");
        }

        /// <summary>
        /// Maps a service airspace by trying national, FIR, special-activity and
        /// temporary-restriction types in turn, and stores temporary flight restrictions as
        /// special-activity airspaces. A null or unrecognised airspace fails every cast and comes
        /// back as an empty national airspace, so callers always receive an object.
        /// </summary>
        private static Entity.Airspace ConvertAirspace(this Airspace airspace)
        {
            var nationalAirspace = airspace as NationalAirspace;
            if (nationalAirspace != null)
            {
                return new Entity.NationalAirspace()
                {
                    CountryCode = nationalAirspace.CountryCode,
                    CountryName = nationalAirspace.CountryName,
                    Name = nationalAirspace.Name,
                    LowerFLLimit = nationalAirspace.LowerFLLimit,
                    UpperFLLimit = nationalAirspace.UpperFLLimit,
                    Shape = nationalAirspace.Shape

                };
            }

            var fir = airspace as FIR;
            if (fir != null)
            {
                return new Entity.FIR()
                {
                    Shape = fir.Shape,
                    ICAOCode = fir.ICAOCode,
                    LowerFLLimit = fir.LowerFLLimit,
                    UpperFLLimit = fir.UpperFLLimit,
                    Name = fir.Name
                };
            }

            var specialActivityAirspace = airspace as SpecialActivityAirspace;
            if (specialActivityAirspace != null)
            {
                return new Entity.SpecialActivityAirspace()
                {
                    Shape = specialActivityAirspace.Shape,
                    LowerFLLimit = specialActivityAirspace.LowerFLLimit,
                    UpperFLLimit = specialActivityAirspace.UpperFLLimit,
                    Name = specialActivityAirspace.Name
                };
            }

            var temporaryFlightRestrictedAirspace = airspace as TemporaryFlightRestrictedAirspace;
            if (temporaryFlightRestrictedAirspace != null)
            {
                return new Entity.SpecialActivityAirspace()
                {
                    Shape = temporaryFlightRestrictedAirspace.Shape,
                    LowerFLLimit = temporaryFlightRestrictedAirspace.LowerFLLimit,
                    UpperFLLimit = temporaryFlightRestrictedAirspace.UpperFLLimit,
                    Name = temporaryFlightRestrictedAirspace.Name
                };
            }

            return new Entity.NationalAirspace();
        }

        /// <summary>
        /// Copies latitude and longitude and converts the elevation; a null coordinate stays null.
        /// </summary>
        private static Entity.SphericPoint ConvertCoordinate(this SphericPoint coordinate)
        {
            if (coordinate == null)
            {
                return null;
            }
            return new Entity.SphericPoint()
            {
                Elevation = coordinate.Elevation.ConvertLength(),
                Latitude = coordinate.Latitude,
                Longitude = coordinate.Longitude
            };
        }

        /// <summary>
        /// One-to-one mapping of node types; any value outside the listed cases throws instead of
        /// being guessed.
        /// </summary>
        private static Entity.IntersectionNodeType ConvertIntersectionNodeType(this SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType intersectionNodeType)
        {
            switch (intersectionNodeType)
            {
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.Airport):
                    {
                        return Entity.IntersectionNodeType.Airport;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.SID):
                    {
                        return Entity.IntersectionNodeType.SID;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.CountryIntersection):
                    {
                        return Entity.IntersectionNodeType.CountryIntersection;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.FirIntersection):
                    {
                        return Entity.IntersectionNodeType.FirIntersection;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.Runway):
                    {
                        return Entity.IntersectionNodeType.Runway;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.Undefined):
                    {
                        return Entity.IntersectionNodeType.Undefined;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.WayPoint):
                    {
                        return Entity.IntersectionNodeType.WayPoint;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IntersectionNodeType.STAR):
                    {
                        return Entity.IntersectionNodeType.STAR;

                    }
                default:
                    {
                        throw new ApplicationException("Intersection Node Type is unknown");

                    }
            }
        }

        /// <summary>
        /// A null length stays null, so a missing elevation survives conversion and later becomes 0
        /// in the item's position.
        /// </summary>
        private static Entity.Length ConvertLength(this SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.Length length)
        {
            if (length == null)
            {
                return null;
            }
            return new Entity.Length()
            {
                Unit = length.Unit.ConvertLengtUnit(),
                Value = length.Value
            };
        }

        /// <summary>
        /// Maps feet, nautical miles, kilometres and metres one to one; any other unit throws.
        /// </summary>
        private static Entity.LengthUnit ConvertLengtUnit(this LengthUnit lengthUnit)
        {
            switch (lengthUnit)
            {
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.LengthUnit.Feet):
                    {
                        return Entity.LengthUnit.Feet;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.LengthUnit.NauticalMile):
                    {
                        return Entity.LengthUnit.NauticalMile;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.LengthUnit.Kilometer):
                    {
                        return Entity.LengthUnit.Kilometer;

                    }
                case (SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.LengthUnit.Meter):
                    {
                        return Entity.LengthUnit.Meter;

                    }
                default:
                    {
                        throw new ApplicationException("Length Unit is unknown");

                    }
            }
        }



        /// <summary>
        /// Runs waypoint matching against the log path again for every waypoint item, overwriting
        /// EET, ETA, distance and flight level from the matched nav event. The first and last item
        /// checks only stop the pass when those entries are null. The path is projected without a
        /// null check, so it must be set whenever items exist.
        /// </summary>
        private static void AdjustWaypointItems(List<IPathPoint> path, DateTime departureTime, ref List<Entity.BorderIntersectionItem> items)
        {
            if (items != null && items.Any())
            {
                var startItem = items.FirstOrDefault();
                var destinationItem = items.LastOrDefault();

                if (startItem == null || destinationItem == null)
                {
                    return;
                }

                var pathPointArgs = new List<Entity.BorderIntersectionPointArg>();
                pathPointArgs.AddRange(path.Select(p => (Entity.BorderIntersectionPointArg)p));

                // A waypoint corrected once already has its nav event's distance, so
                // AdditionalDistance is not recomputed and keeps its earlier value.
                foreach (var item in items)
                {
                    if (item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint)
                    {
                        item.AdjustWaypointItem(departureTime, pathPointArgs);
                    }
                }
            }
        }

        /// <summary>
        /// Splits the sorted items into segments that each end at a waypoint or airport, lets each
        /// segment recalculate its items' EET and ETA, and takes the last item's distance and EET
        /// as route totals. The segment list is not returned; what persists are the changes to the
        /// shared item objects. Any exception is logged at debug level and swallowed, leaving the
        /// items as far as they had got.
        /// </summary>
        private static void AdjustBorderIntersectionItems(ref List<Entity.BorderIntersectionItem> items)
        {
            try
            {
                if (items == null || !items.Any())
                {
                    return;
                }
                var totalDistance = items.Last().DistanceFromStart;
                var totalTime = items.Last().EET;

                var itemParts = new List<BorderIntersectionItemCollection>();
                var itemSourceIndex = 0;
                BorderIntersectionItemCollection previousItemPart = null;
                for (var itemDestinationIndex = 0; itemDestinationIndex < items.Count; itemDestinationIndex++)
                {
                    var item = items[itemDestinationIndex];
                    if (item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint
                        || item.BorderIntersectionItemType == BorderIntersectionItemType.Airport)
                    {
                        if (itemParts.Any())
                        {
                            previousItemPart = itemParts.Last();
                        }

                        // Each part starts where the previous one ended. Example: with an airport
                        // at index 0, a FIR crossing at 1 and a waypoint at 2, parts are built for
                        // indexes 0 to 0 and then 0 to 2, and the next part starts at 2.
                        var itemPart = new BorderIntersectionItemCollection(items, itemSourceIndex, itemDestinationIndex, totalDistance);
                        // The part's first item gets its EET from the previous part before the
                        // part recalculates its own EET and ETA.
                        UpdateEETForFirstItemInPart(itemPart, previousItemPart, totalDistance, totalTime);
                        itemPart.UpdateEETETA();
                        itemParts.Add(itemPart);
                        itemSourceIndex = itemDestinationIndex;
                    }
                }
            }
            catch (Exception ex)
            {
                s_Log.Debug(string.Format("An error occurred adjusting the border intersection items: {0}", Environment.NewLine + ex.ToString()));
            }
        }
        /// <summary>
        /// Shifts a border crossing by the extra distance the log added to a waypoint, preferring
        /// the nearest earlier waypoint in list order and otherwise the nearest later one. Index
        /// zero, out-of-range indexes and items that already have extra distance are left alone.
        /// Example: a waypoint whose log distance is 153.2 against the service's 150.0 carries 3.2
        /// extra, so a country crossing at 160.0 after it takes that 3.2 and moves to 163.2.
        /// </summary>
        private static void AdjustBorderIntersectionDistance(List<Entity.BorderIntersectionItem> items, int i)
        {
            if (items == null || !items.Any())
            {
                return;
            }

            if (i == 0 || (items.Count - 1) < i)
            {
                return;
            }

            var currentItem = items[i];
            if (currentItem.AdditionalDistance > 0)
            {
                return;
            }

            if (currentItem.BorderIntersectionItemType == BorderIntersectionItemType.CountryAndFirIntersection
                || currentItem.BorderIntersectionItemType == BorderIntersectionItemType.CountryIntersection
                || currentItem.BorderIntersectionItemType == BorderIntersectionItemType.FirIntersection)
            {
                var prevItem = items.Take(i).LastOrDefault(item => item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint);
                if (prevItem != null)
                {
                    // Once an earlier waypoint is found its value is used even when it is zero;
                    // the later waypoint is consulted only when no earlier one exists.
                    currentItem.AdditionalDistance = prevItem.AdditionalDistance;
                    currentItem.DistanceFromStart += currentItem.AdditionalDistance;
                }
                else
                {
                    var nextItem = items.Skip(i + 1).FirstOrDefault(item => item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint);
                    if(nextItem != null)
                    {
                        currentItem.AdditionalDistance = nextItem.AdditionalDistance;
                        currentItem.DistanceFromStart += currentItem.AdditionalDistance;
                    }
                }
            }
        }

        /// <summary>
        /// Gives a segment's first item a time when it has none, using the last item of the
        /// previous segment as the reference. It acts only when that reference already has a
        /// positive EET or is an airport, since the departure airport item carries zero EET.
        /// </summary>
        private static void UpdateEETForFirstItemInPart(BorderIntersectionItemCollection itemPart, BorderIntersectionItemCollection previousPart, double totalDistance, TimeSpan totalTime)
        {
            if (itemPart == null || itemPart.Items == null || !itemPart.Items.Any())
            {
                return;
            }

            var firstItem = itemPart.Items.FirstOrDefault();
            if (firstItem == null || firstItem.EET > TimeSpan.Zero)
            {
                return;
            }

            if(previousPart == null || previousPart.Items == null || !previousPart.Items.Any())
            {
                return;
            }

            var lastItemInPreviousPart = previousPart.Items.Last();
            if (lastItemInPreviousPart.EET > TimeSpan.Zero || lastItemInPreviousPart.BorderIntersectionItemType == BorderIntersectionItemType.Airport)
            {
                firstItem.EET = firstItem.CalculateEET(lastItemInPreviousPart.EET, lastItemInPreviousPart.DistanceFromStart, totalDistance, totalTime);
                // The ETA moves by the same amount the EET grew. Example: with the reference at
                // EET 30 min and ETA 10:30, a computed EET of 42 min gives an ETA of 10:42.
                firstItem.ETA = lastItemInPreviousPart.ETA.AddSeconds(firstItem.EET.TotalSeconds - lastItemInPreviousPart.EET.TotalSeconds);
            }
        }

        /// <summary>
        /// Turns a waypoint or border-crossing point into an item and returns null for anything
        /// else. Each item starts as NotSet with the service's distance and a position whose
        /// elevation is 0 when missing. Waypoint-typed input points are matched to the log path for
        /// times and distance; country and FIR crossings get entry and exit areas from the
        /// airspaces on each side.
        /// </summary>
        private static Entity.BorderIntersectionItem TranslateToBorderIntersectionItem(this Entity.IntersectionPoint point, double fraction, DateTime departureTime, List<Entity.BorderIntersectionPointArg> pathPointArgs)
        {
            if (point == null)
            {
                return null;
            }

            var item = new Entity.BorderIntersectionItem()
            {
                BorderIntersectionItemType = Entity.BorderIntersectionItemType.NotSet,
                DistanceFromStart = point.DistanceFromStart,
                Position = new ASSphereCoord3D<double, double>(point.Coordinate.Latitude, point.Coordinate.Longitude, point.Coordinate.Elevation != null ? point.Coordinate.Elevation.Value : 0)
            };

            var input = point as Entity.InputPoint;
            if (input != null)
            {
                // FIR, id and segment are copied for any input point, but only waypoint-typed
                // input points return from this block.
                item.FIRICAOCode = input.FIR;
                item.FIRName = input.FIR;
                item.WayPoint = input.Id;
                item.ConnectionToNextItem = input.SegmentToNextPoint;

                if (point.IntersectionNodeType == Entity.IntersectionNodeType.WayPoint)
                {
                    item.BorderIntersectionItemType = Entity.BorderIntersectionItemType.WayPoint;
                    item.CountryName = input.CountryName;
                    item.CountryISO = input.CountryCode;

                    item.AdjustWaypointItem(departureTime, pathPointArgs);

                    return item;
                }
            }

            var bordered = point as Entity.BorderIntersectionPoint;
            if (bordered != null)
            {
                if (point.IntersectionNodeType == Entity.IntersectionNodeType.CountryIntersection)
                {
                    // Both sides are read as national airspaces; their country names and codes
                    // fill the entry and exit areas, and the exit side's name becomes the FIR code
                    // and FIR name.
                    var entry = bordered.Entry as Entity.NationalAirspace;
                    var exit = bordered.Exit as Entity.NationalAirspace;

                    item.BorderIntersectionItemType = BorderIntersectionItemType.CountryIntersection;
                    item.CountryEntryArea = new Entity.Area()
                    {
                        Name = entry.CountryName,
                        Code = entry.CountryCode
                    };
                    item.CountryExitArea = new Entity.Area()
                    {
                        Name = exit.CountryName,
                        Code = exit.CountryCode
                    };

                    item.CountryName = SelnoTix.Domain.BorderIntersection.Managers.Common.Utility.GetCountryNameIntersection(exit, entry);
                    item.CountryISO = SelnoTix.Domain.BorderIntersection.Managers.Common.Utility.GetCountryISOIntersection(exit, entry);

                    item.FlightLevel = 0;
                    item.FIRICAOCode = exit.Name;
                    item.FIRName = exit.Name;

                    return item;
                }
                else if (point.IntersectionNodeType == Entity.IntersectionNodeType.FirIntersection)
                {
                    var entry = bordered.Entry;
                    var exit = bordered.Exit;

                    item.FIREntryArea = new Entity.Area()
                    {
                        Name = entry.Name,
                        Code = entry.Name
                    };
                    item.FIRExitArea = new Entity.Area()
                    {
                        Name = exit.Name,
                        Code = exit.Name
                    };
                    // The FIR code joins the exit and entry names with a dash, for example exit X
                    // and entry Y give "X - Y", and the country fields are set to empty strings.
                    item.FIRICAOCode = exit.Name + " - " + entry.Name;
                    item.BorderIntersectionItemType = BorderIntersectionItemType.FirIntersection;
                    item.FlightLevel = 0;

                    item.CountryName = "";
                    item.CountryISO = "";

                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Finds the nav event for a waypoint item, first by waypoint id and then by latitude and
        /// longitude that differ by less than Double.Epsilon, and copies its timing, distance and
        /// level onto the item. With no match the item is unchanged. Example: with departure 10:00
        /// and an entry time of 10:47, EET becomes 47 minutes and ETA 10:47; a log distance of
        /// 153.2 against 150.0 sets AdditionalDistance to 3.2 and DistanceFromStart to 153.2.
        /// </summary>
        private static void AdjustWaypointItem(this Entity.BorderIntersectionItem item, DateTime departureTime, List<Entity.BorderIntersectionPointArg> pathPointArgs)
        {
            if (pathPointArgs == null)
            {
                return;
            }

            var navArgFromId = pathPointArgs.Where((p => p.NavEvent != null && p.NavEvent.NAVPosition != null && p.NavEvent.NAVPosition.WayPoint != null && p.NavEvent.NAVPosition.WayPoint.Id == item.WayPoint)).Select(p => p.NavEvent).FirstOrDefault();
            if (navArgFromId == null)
            {
                navArgFromId = pathPointArgs.Where((p => p.NavEvent != null && p.NavEvent.NAVPosition != null
                    && p.NavEvent.NAVPosition.WayPoint != null && Math.Abs(p.NavEvent.NAVPosition.Position.Lat - item.Position.Latitude) < Double.Epsilon
                    && Math.Abs(p.NavEvent.NAVPosition.Position.Lon - item.Position.Longitude) < Double.Epsilon)).Select(p => p.NavEvent).FirstOrDefault();

            }
            if (navArgFromId != null)
            {
                item.EET = navArgFromId.EntryTime - departureTime;
                item.ETA = navArgFromId.EntryTime;
                double distance = navArgFromId.AccumulatedDistance.In<NauticalMile>();
                // AdditionalDistance records only growth; a shorter log distance still replaces
                // DistanceFromStart but leaves AdditionalDistance as it was.
                if (distance > item.DistanceFromStart)
                {
                    item.AdditionalDistance = distance - item.DistanceFromStart;
                }
                item.DistanceFromStart = distance;
                item.FlightLevel = navArgFromId.Position.Elevation;

                if (navArgFromId.NAVPosition != null && navArgFromId.NAVPosition.WayPoint != null)
                {
                    // An item matched by position takes the nav event's waypoint id.
                    item.WayPoint = navArgFromId.NAVPosition.WayPoint.Id;
                }
            }
        }

        /// <summary>
        /// Builds the departure or destination item from the airport record, with EET, ETA and
        /// distance supplied by the caller; a point that is not start/end, or a null airport,
        /// throws. The label is the airport identifier, followed by " - " and the IATA code when
        /// one exists, and the country comes from the point's airspace when that airspace is
        /// national.
        /// </summary>
        private static Entity.BorderIntersectionItem TranslateToAirportItem(this Entity.IntersectionPoint point, SelnoTix.NavigationDatabase.Interfaces.IAirport airport, TimeSpan eet, DateTime eat, double distanceFromStart)
        {
            var startEndPoint = point as Entity.StartEndPoint;
            if (!(point is Entity.StartEndPoint))
            {
                throw new ArgumentNullException("illegal start-end point");
            }

            if (airport == null)
            {
                throw new ArgumentNullException("airport");
            }

            var item = new Entity.BorderIntersectionItem();
            item.BorderIntersectionItemType = Entity.BorderIntersectionItemType.Airport;
            if (airport.Identifier != null)
            {
                item.WayPoint = airport.Identifier + (airport.IATA != null ? " - " + airport.IATA : "");
            }
            item.EET = eet;
            item.ETA = eat;
            item.Position = airport.Position;
            item.DistanceFromStart = distanceFromStart;

            if (airport.FIR != null)
            {
                item.FIRName = airport.FIR;
            }
            var prepoint = startEndPoint.InAirspace as Entity.NationalAirspace;
            if (prepoint != null)
            {
                item.CountryName = prepoint.CountryName;
                item.CountryISO = prepoint.CountryCode;
            }

            return item;
        }
        /// <summary>
        /// Turns the flight log into the path used for waypoint matching and returns the log's
        /// departure time, its total EET (last nav event's entry time minus departure) and its
        /// total distance (last nav event's accumulated distance). A null log gives a null path and
        /// default values. Otherwise, nav events with neither a NAV position nor a position are
        /// left out, and the result is true only when at least one remains.
        /// </summary>
        private static bool TryCreatePath(EFlightLog flightLog, out List<IPathPoint> path, out DateTime std, out TimeSpan totalEET, out ASLength totalDistance)
        {
            if (flightLog == null)
            {
                path = null;
                std = default(DateTime);
                totalDistance = null;
                totalEET = default(TimeSpan);

                return false;
            }

            var sequence = flightLog.GetFlightSequence();
            std = flightLog.DepartureTime;
            // Totals are read from the last nav event before filtering, so they cover the whole
            // sequence.
            totalDistance = sequence.NavEvents.Last().AccumulatedDistance;
            totalEET = sequence.NavEvents.Last().EntryTime - std;

            var locationPoints = sequence.NavEvents;
            path = locationPoints.Where(navEvent => navEvent.NAVPosition != null || navEvent.Position != null).Select(navEvent => new Entity.BorderIntersectionPointArg((EFlightNavEvent)navEvent)).Cast<IPathPoint>().ToList();
            return path.Count > 0;
        }


        #endregion

        #region Private Data

        /// <summary>
        /// Logger for this class, used only to record exceptions swallowed while adjusting EETs.
        /// </summary>
        private static IASLog s_Log = ASLogManager.Instance.GetLogger(typeof(Extensions));

        #endregion

    }
}
