/*
 * Builds the map overlays for the route view: range circles around ETOPS, adequate and
 * single-engine-ops airports, image markers for airports, route points and the PDP point, and
 * polylines for the main, alternate and departure-alternate routes plus any extra visualised
 * routes. The circle builders take airport positions from AirportManagerInstance and ranges from
 * m_FlightDataController (its FlightSpec, aircraft certificates and FlightLog), and set each
 * circle's Width and Height to twice a nautical-mile range, so the range acts as a radius. The
 * line builders gather nav events from the flight log's sequences, prepend a connecting event
 * where the line must join another route, and pass the list to CreateLine, which filters bad
 * positions and adds intermediate points on long legs. MapEllipses raises a property change
 * whenever the whole collection is replaced.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ShowRoutesOnMapView;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Business.Logic.Aviation.Route;
using IAirport = SelnoTix.NavigationDatabase.Interfaces.IAirport;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {
        /// <summary>
        /// Reads from one of two sources. With non-null args, the visibility flags, custom distance
        /// and airport list come from the event arguments. With null args, the view model's own
        /// ShowOnMap properties and the main log's ETOPS airports are used. For each airport, an
        /// optional custom circle is added first, then one ring per aircraft ETOPS certificate,
        /// chosen by the certificate's position in the list: index 0 gives a solid ring, 1 a "5"
        /// dash and 2 a "2" dash. Certificates from index 3 on produce no ring.
        /// </summary>
        private IEnumerable<ASMapEllipse> getETOPSEllipses(TemporaryEtopsCircleChangedEventArgs args)
        {
            var ret = new List<ASMapEllipse>();
            if(args != null)
            {
                // With every flag off, the caller gets an empty list and no airport is looked up.
                if (!args.ShowOnMapETOPSCircle0 && !args.ShowOnMapETOPSCircle1 && !args.ShowOnMapETOPSCircle2 && !args.ShowOnMapETOPSCircleCustom)
                {
                    return ret;
                }
                List<IAirport> etopsairports = null;
                // Without an aircraft there are no certificates to size the rings, so nothing is
                // drawn, not even the custom circle.
                if (m_FlightDataController.Aircraft != null && args.EtopsAirportList != null)
                {
                    var certificates = m_FlightDataController.Aircraft.GetEtopsCertificates();
                    etopsairports = args.EtopsAirportList;
                    if (etopsairports != null)
                    {
                        foreach (var eAirport in etopsairports)
                        {
                            // The center is the position of the airport found by identifier in the
                            // airport manager, not a position carried by the event arguments.
                            var airport = AirportManagerInstance.GetAirportByICAO(eAirport.Identifier);
                            // Ring index restarts at zero for each airport, so every airport gets
                            // the same set of ring sizes.
                            var rings = 0;
                            // The custom circle needs both a distance and its flag. A "1" dash,
                            // 1.25 thickness and 0.35 opacity set it apart from the certificate
                            // rings.
                            if(args.EtopsDistanceCustom != null && args.ShowOnMapETOPSCircleCustom)
                            {
                                // A custom distance of 120 NM gives a 240-unit width and height,
                                // so the circle's radius is the distance itself.
                                var diameter = args.EtopsDistanceCustom.In<NauticalMile>() * 2;
                                var circle = new ASMapEllipse
                                {
                                    RealCenterPoint = airport.Position,
                                    Fill = new SolidColorBrush(Colors.Transparent),
                                    Width = diameter,
                                    Height = diameter,
                                    Stroke = new SolidColorBrush(Colors.Black),
                                    StrokeThickness = 1.25,
                                    StrokeDashArray = "1",
                                    Opacity = 0.35
                                };                           
                                ret.Add(circle);
    
                            }
                            foreach(var certificate in certificates)
                            {
                                if (certificate.EmergencyFlightDistance != null)
                                {
                                    // The distance is built as a nautical-mile length and read
                                    // back in nautical miles, then doubled. For example, 180 NM
                                    // gives a 360 diameter.
                                    var distance = ASLength.Create(new NauticalMile(), certificate.EmergencyFlightDistance.In<NauticalMile>()).In<NauticalMile>() * 2;
                                    //RCF or Alternate:
                                    if (rings == 0 && args.ShowOnMapETOPSCircle0)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.5,
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                    //ETOPS 1
                                    if (rings == 1 && args.ShowOnMapETOPSCircle1)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.5,
                                            StrokeDashArray = "5",
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                    //ETOPS 2
                                    if (rings == 2 && args.ShowOnMapETOPSCircle2)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.0,
                                            StrokeDashArray = "2",
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                }
                                // The index advances even for a certificate without a distance. If
                                // the first certificate has none, the second certificate still
                                // lands on ring 1, and ring 0 stays undrawn.
                                rings++;
                            }
                        }
                    }
                }
            }
            else
            {
                // The fallback path needs a flight log. Its visibility comes from the view model
                // properties rather than from event arguments.
                if (m_FlightDataController.FlightLog == null || !ShowOnMapETOPSCircle0 && !ShowOnMapETOPSCircle1 && !ShowOnMapETOPSCircle2 && !ShowOnMapETOPSCircleCustom)
                {
                    return ret;
                }
                List<IETOPAirport> etopsairports = null;
                // This path requires the main log, the aircraft and the spec's ExOPS airport list
                // to be present. The airports themselves are then read from the main log's FLT,
                // not from that list.
                if (m_FlightDataController.FlightLog.MainLogContent.MainLog != null && m_FlightDataController.Aircraft != null && m_FlightDataController.FlightSpec.ExOPSAirportList != null)
                {
                    var certificates = m_FlightDataController.Aircraft.GetEtopsCertificates();
                    etopsairports = m_FlightDataController.FlightLog.MainLogContent.MainLog.FLT.GetETOPSAirports();

                    if (etopsairports != null)
                    {
                        foreach (var eAirport in etopsairports)
                        {
                            // The lookup key here is the ETOPS airport's ICAO code.
                            var airport = AirportManagerInstance.GetAirportByICAO(eAirport.ICAO);
                            var rings = 0;
                            // The custom circle needs both ShowETOPSCustom and its map flag. Its
                            // radius comes from the spec's ETOPSCircleCustom flight distance.
                            if(ShowETOPSCustom && ShowOnMapETOPSCircleCustom)
                            {
                                var diameter = m_FlightDataController.FlightSpec.ETOPSCircleCustom.FlightDistance.In<NauticalMile>() * 2;
                                var circle = new ASMapEllipse
                                {
                                    RealCenterPoint = airport.Position,
                                    Fill = new SolidColorBrush(Colors.Transparent),
                                    Width = diameter,
                                    Height = diameter,
                                    Stroke = new SolidColorBrush(Colors.Black),
                                    StrokeThickness = 1.25,
                                    StrokeDashArray = "1",
                                    Opacity = 0.35
                                };
                                ret.Add(circle);
                                
                            }
                            // Certificate order maps to rings exactly as in the event-argument
                            // path above, so the two paths draw identical styles.
                            foreach(var certificate in certificates)
                            {
                                if (certificate.EmergencyFlightDistance != null)
                                {
                                    var distance = ASLength.Create(new NauticalMile(), certificate.EmergencyFlightDistance.In<NauticalMile>()).In<NauticalMile>() * 2;
                                    //RCF or Alternate:
                                    if (rings == 0 && ShowOnMapETOPSCircle0)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.5,
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                    //ETOPS 1
                                    if (rings == 1 && ShowOnMapETOPSCircle1)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.5,
                                            StrokeDashArray = "5",
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                    //ETOPS 2
                                    if (rings == 2 && ShowOnMapETOPSCircle2)
                                    {
                                        var circle = new ASMapEllipse
                                        {
                                            RealCenterPoint = airport.Position,
                                            Fill = new SolidColorBrush(Colors.Transparent),
                                            Width = distance,
                                            Height = distance,
                                            Stroke = new SolidColorBrush(Colors.Black),
                                            StrokeThickness = 1.0,
                                            StrokeDashArray = "2",
                                            Opacity = 0.5
                                        };
                                        ret.Add(circle);
                                    }
                                }
                                // The index advances here too when a certificate has no distance,
                                // keeping ring numbers tied to certificate positions.
                                rings++;
                            }
                        }
                    }
                }
            }
            
            // Circles are grouped per airport in order: the custom circle, if any, then rings 0 to
            // 2.
            return ret;
        }

        /// <summary>
        /// Every adequate airport gets a circle of the same size, twice the spec's AdequateDistance
        /// in nautical miles. An empty list comes back when the toggle is off, or when the log, the
        /// spec, or the spec's adequate distance or time is missing.
        /// </summary>
        private IEnumerable<ASMapEllipse> getAdequateAirportEllipses()
        {
            var ret = new List<ASMapEllipse>();
            if (!ShouldShowAdequateAirports || m_FlightDataController.FlightLog == null || m_FlightDataController.FlightSpec == null 
                || m_FlightDataController.FlightSpec.AdequateFlightDistance == null || m_FlightDataController.FlightSpec.AdequateFlightTime == null)
            {
                return ret;
            }
            else
            {
                // An adequate distance of 400 NM gives every circle an 800 width and height.
                var diameter = m_FlightDataController.FlightSpec.AdequateDistance.In<NauticalMile>() * 2;

                List<IAdequateAirport> aAirports;
                // The calculated list from the main log is used only when m_ShowCalculatedAirports
                // is on and that list exists. Otherwise the FLT's own adequate airports are drawn.
                if (m_ShowCalculatedAirports && m_FlightDataController.FlightLog != null && m_FlightDataController.FlightLog.MainLogContent.MainLog.AdequateAirports != null)
                {
                    aAirports = m_FlightDataController.FlightLog.MainLogContent.MainLog.AdequateAirports;
                }
                else
                {
                    aAirports = m_FlightDataController.FlightLog.MainLogContent.MainLog.FLT.GetAdequateAirports();
                }

                // A null or empty airport list yields no circles, and the empty list is returned
                // below.
                if (aAirports != null && aAirports.Any())
                {
                    foreach (var aAirport in aAirports)
                    {
                        var airport = AirportManagerInstance.GetAirportByICAO(aAirport.ICAO);
                        
                        // Each circle is centered on the airport manager's position for the ICAO
                        // code, with a "2" dash like the ETOPS 2 ring.
                        var circle = new ASMapEllipse
                        {
                            RealCenterPoint = airport.Position,
                            Fill = new SolidColorBrush(Colors.Transparent),
                            Width = diameter,
                            Height = diameter,
                            Stroke = new SolidColorBrush(Colors.Black),
                            StrokeThickness = 1.5,
                            StrokeDashArray = "2",
                            Opacity = 0.5
                        };

                        ret.Add(circle);

                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Unlike the adequate circles, each single-engine-ops airport has its own radius, taken
        /// from its Range. The center comes straight from the entry's Airport rather than from a
        /// manager lookup.
        /// </summary>
        private IEnumerable<ASMapEllipse> getSingleEngineOpsAirportEllipses()
        {
            var ret = new List<ASMapEllipse>();
            if (!ShouldShowSingleEngineOpsAirports || m_FlightDataController.FlightLog == null || m_FlightDataController.FlightSpec == null)
            {
                return ret;
            }

            // Only the destination's single-engine-ops data is drawn. With that data or its
            // airport list absent, the result is empty.
            if (m_FlightDataController.FlightSpec.DestinationSingleEngineOpsData == null || m_FlightDataController.FlightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList == null)
            {
                return ret;
            }

            foreach (var seoAirport in m_FlightDataController.FlightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList)
            {
                // A range of 60 NM gives a 120 diameter.
                var diameter = seoAirport.Range.In(new NauticalMile()) * 2;
                var circle = new ASMapEllipse
                {
                    RealCenterPoint = seoAirport.Airport.Position,
                    Fill = new SolidColorBrush(Colors.Transparent),
                    Width = diameter,
                    Height = diameter,
                    Stroke = new SolidColorBrush(Colors.Black),
                    StrokeThickness = 1.5,
                    StrokeDashArray = "2",
                    Opacity = 0.5
                };

                ret.Add(circle);

            }

            return ret;
        }
        
        /// <summary>
        /// Produces a marker only for a PDP planning flight that has a PDP point, and null
        /// otherwise, so callers must handle a null item. The tooltip adds the "PNR Point: " prefix
        /// while the label shows only the identifier. Visibility starts at PDPPOINT_MIN_ZOOM.
        /// </summary>
        private ASMapPoint CreatePDPPointMapItem()
        {
            if (FlightDataController == null || FlightDataController.FlightSpec == null ||
                !FlightDataController.FlightSpec.IsPDPPlanningFlight || FlightDataController.FlightSpec.PDPPoint == null)
            {
                return null;
            }

            var pdpPoint = FlightDataController.FlightSpec.PDPPoint;
            var position = pdpPoint.Position;
            var name = "PNR Point: " + pdpPoint.Identifier;
            return new ASImageMapPoint
            {
                RealLocation = position,
                ToolTip = name,
                PointLabel = pdpPoint.Identifier,
                PointZoomRange = new ZoomRange(PDPPOINT_MIN_ZOOM, MAX_ZOOM),
                PointImage = BitmapLoader.Instance.Load(RCF_ERA_IMAGE_NAME, ImageCategory.Route)
            };
        }

        private List<ASMapEllipse> MapEllipsesCache { get; set; }

        /// <summary>
        /// The setter swaps the whole collection and then raises the change, so bindings pick up
        /// the new instance. Edits inside the collection are reported by the ObservableCollection
        /// itself.
        /// </summary>
        public ObservableCollection<ASMapEllipse> MapEllipses
        {
            get => m_MapEllipses;
            set
            {
                m_MapEllipses = value;
                RaisePropertyChanged(() => MapEllipses);
            }
        }

        /// <summary>
        /// The tooltip joins identifier, IATA code and name with " - ", while the label shows only
        /// the name. The marker appears from minZoom up to MAX_ZOOM.
        /// </summary>
        private ASMapPoint CreateAirportMapItem(IAirport airport, int minZoom, string imageName = null)
        {
            var name = airport.Identifier + " - " + airport.IATA + " - " + airport.Name;
            return new ASImageMapPoint
            {
                RealLocation = airport.Position,
                ToolTip = name,
                PointLabel = airport.Name,
                PointZoomRange = new ZoomRange(minZoom, MAX_ZOOM),
                PointImage = BitmapLoader.Instance.Load(imageName, ImageCategory.Route)
            };
        }

        /// <summary>
        /// A null route point yields a null marker rather than an exception. The tooltip ends with
        /// the point's 2D position in ICAO coordinate text.
        /// </summary>
        private ASMapPoint CreateRoutePointMapItem(ERoutePoint routePoint, int minZoom, string imageName = null)
        {
            if (routePoint == null)
            {
                return null;
            }
            var position = routePoint.Position.SpherePos2D;
            var toolsString = routePoint.PointId + " - " + routePoint.Name + " - " + position.ToIcaoString();
            return new ASImageMapPoint
            {
                RealLocation = position,
                ToolTip = toolsString,
                PointLabel = routePoint.PointId,
                PointZoomRange = new ZoomRange(minZoom, MAX_ZOOM),
                PointImage = BitmapLoader.Instance.Load(imageName, ImageCategory.Route)
            };
        }

        /// <summary>
        /// Turns nav events into an ordered point list for a polyline. Null events are skipped. The
        /// first usable event at (0,0) is moved onto the departure airport. For each later event,
        /// an exact (0,0) position far from the previous event is dropped. Otherwise, intermediate
        /// points are added before the event when the gap is long.
        /// </summary>
        private List<ASMapPoint> CreateLine(IEnumerable<IEFlightNavEvent> navEvents)
        {
            var mapPoints = new List<ASMapPoint>();
            EFlightNavEvent lastNavEvent = null;
            foreach (var navEvent in navEvents)
            {
                if (navEvent == null)
                {
                    continue;
                }
                if(lastNavEvent != null)
                {
                    //Zero-Position Event
                    if(navEvent == null || Math.Abs(navEvent.Position.Longitude) < Double.Epsilon && Math.Abs(navEvent.Position.Latitude) < Double.Epsilon && navEvent.Position.CalcDistanceTo(lastNavEvent.Position, true) > 500)
                    {
                        continue;
                    }

                    //Interpolation between different Events
                    int itemsToInterPolate = (int)(navEvent.Position.As2DCoordinate.CalcDistanceTo(lastNavEvent.Position.As2DCoordinate, false) / INTERPOLATION_DISTANCE);
                    // Gaps at or below INTERPOLATION_LOWER_LIMIT intervals get no extra points,
                    // and the event is joined to the previous one directly.
                    if (itemsToInterPolate > INTERPOLATION_LOWER_LIMIT)
                    {
                        var lastPoint = new ASPoint(lastNavEvent.Position);
                        var currentPoint = new ASPoint(navEvent.Position);
                        var newSegment = new ASSegment(lastPoint, currentPoint);
                        // The intermediate points go into the list before the current event's own
                        // point, so the line runs from the previous event through them to the
                        // current one.
                        var intermediatePoints = newSegment.CalculateGCIntermediatePoints(itemsToInterPolate);
                        foreach (var point in intermediatePoints)
                        {
                            mapPoints.Add(new ASMapPoint
                            {
                                Description = point.ToIcaoString(),
                                RealLocation = GetPosition(point.Latitude, point.Longitude)
                            });
                        }
                    }
                }
                //Generate Default Position from DepAirport
                else if(navEvent != null && navEvent.Position.Longitude == 0 && navEvent.Position.Latitude == 0)
                {
                    if (m_FlightDataController.FlightSpec.DepartureAirport.Position != null)
                    {
                        navEvent.Position = new ASSphereCoord3D<double, int>(m_FlightDataController.FlightSpec.DepartureAirport.Position.Latitude, m_FlightDataController.FlightSpec.DepartureAirport.Position.Longitude, 0);
                    }
                }
                //Position for MapItem
                mapPoints.Add(new ASMapPoint { RealLocation = new ASSphereCoord2D(navEvent.Position), Description = navEvent.Position.ToIcaoString() });
                // An event that is not an EFlightNavEvent leaves lastNavEvent null, so the next
                // event is handled as if it were the first.
                lastNavEvent = navEvent as EFlightNavEvent;
            }
            return mapPoints;
        }

        /// <summary>
        /// Returns null when the selected route is not to be drawn. The events are copied with
        /// ToList, so removing the leading event does not change the log's sequence.
        /// </summary>
        private ASMapLine CreateDestinationLine()
        {
            if (!m_FlightDataController.ShouldDrawSelectedRoute)
            {
                return null;
            }
            var navEvents = m_FlightDataController.FlightLog.GetFlightSequence().NavEvents.ToList();
            // On a reclearance flight, a leading takeoff-phase event is removed from the copy
            // before the line is built.
            if (m_FlightDataController.FlightSpec.IsReclearenceFlight && navEvents.Any() && navEvents.First().Phase.PhaseCode == FlightPhaseCode.TakeoffPhase)
            {
                navEvents.RemoveAt(0);
            }
            List<ASMapPoint> mapPoints = CreateLine(navEvents);
            return new ASMapLine
            {
                Name = "MainRouteLine",
                MapPoints = mapPoints,
                Color = DESTIONATION_COLOR,
                ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                Opacity = 0.6
            };
        }
        
        /// <summary>
        /// Shares the destination line's draw check, so callers get null when the selected route is
        /// hidden.
        /// </summary>
        private ASMapLine CreateAlternate1Line()
        {
            if (!m_FlightDataController.ShouldDrawSelectedRoute)
            {
                return null;
            }
            var navEvents = m_FlightDataController.FlightLog.Alternate1Sequence.NavEvents.ToList();
            // Putting the main route's last event at the front of the copied list makes the
            // alternate line start where the main route ends.
            navEvents.Insert(0, m_FlightDataController.FlightLog.NavEvents.Last());
            List<ASMapPoint> mapPoints = CreateLine(navEvents);
            return new ASMapLine
            {
                MapPoints = mapPoints,
                Color = ALTERNATE_COLOR,
                ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                Opacity = 0.6
            };
        }

        /// <summary>
        /// Shares the same draw check and returns null when the route is hidden.
        /// </summary>
        private ASMapLine CreateAlternate2Line()
        {
            if (!m_FlightDataController.ShouldDrawSelectedRoute)
            {
                return null;
            }
            var navEvents = m_FlightDataController.FlightLog.Alternate2Sequence.NavEvents.ToList();
            // With UseNONJARCalculation and an alternate 1 sequence present, the second alternate
            // starts from alternate 1's last event, chaining the two alternates. Otherwise it
            // starts from the main route's end, like alternate 1.
            if (m_FlightDataController.FlightLog.Parrent.UseNONJARCalculation && m_FlightDataController.FlightLog.Alternate1Sequence != null && m_FlightDataController.FlightLog.Alternate1Sequence.NavEvents != null)
            {
                navEvents.Insert(0, m_FlightDataController.FlightLog.Alternate1Sequence.NavEvents.Last());
            }
            else
            {
                navEvents.Insert(0, m_FlightDataController.FlightLog.NavEvents.Last());
            }
            List<ASMapPoint> mapPoints = CreateLine(navEvents);
            return new ASMapLine
            {
                MapPoints = mapPoints,
                Color = ALTERNATE_COLOR,
                ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                Opacity = 0.6
            };
        }

        /// <summary>
        /// Shares the same draw check and returns null when the route is hidden.
        /// </summary>
        private ASMapLine CreateDepartureAlternateLine()
        {
            if (!m_FlightDataController.ShouldDrawSelectedRoute)
            {
                return null;
            }
            var navEvents = m_FlightDataController.FlightLog.DepartureAlternateSequence.NavEvents.ToList();
            // The departure alternate branches off the route's first event, so its line starts at
            // the departure end.
            navEvents.Insert(0, m_FlightDataController.FlightLog.NavEvents.First());
            List<ASMapPoint> mapPoints = CreateLine(navEvents);
            return new ASMapLine
            {
                MapPoints = mapPoints,
                Color = ALTERNATE_COLOR,
                ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                Opacity = 0.6
            };
        }

        /// <summary>
        /// Draws one line per entry in MapVisualisationRoutes, in the dictionary's enumeration
        /// order. The nav lookup is built once from the departure time and user and shared by all
        /// routes. Each route's key doubles as its color index.
        /// </summary>
        private IEnumerable<ASMapLine> CreateRouteViewMapLines()
        {
            var ret = new List<ASMapLine>();
            var navLookup = GetNavLookup(FlightDataController.DepartureTime, FlightDataController.User);
            foreach (var visualisedRoute in m_FlightDataController.MapVisualisationRoutes)
            {
                var route = visualisedRoute.Value;
                var routeId = visualisedRoute.Key;

                List<ASMapPoint> mapPoints = CreateRouteLine(route, navLookup);

                var color = GetRouteColor(routeId);
                ASMapLine change = new ASMapLine
                {
                    MapPoints = mapPoints,
                    Color = color,
                    ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                    Opacity = 0.6
                };
                ret.Add(change);
            }
            return ret;
        }

        /// <summary>
        /// Returns the color for an index from RouteMapColorManager, converted to its string form
        /// for the line's Color.
        /// </summary>
        private string GetRouteColor(int colorIndex)
        {
            return RouteMapColorManager.GetRouteMapColor(colorIndex).ToString();
        }
    }
}
