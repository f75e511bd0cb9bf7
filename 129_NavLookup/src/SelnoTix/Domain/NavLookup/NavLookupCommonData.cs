/*
 * Loads a navigation repository chosen by a connection string and answers route-resolution lookups
 * for airports, points, airways, SIDs and STARs. The constructor fills three caches once: airports
 * keyed by identifier, all points grouped by identifier, and airways. Airways are rebuilt from
 * repository segments into directed point chains, with one list of Airway objects per airway
 * identifier. Airport, point and airway queries read those caches. SID and STAR queries go back to
 * the repository on every call, find the airport by scanning its list, and copy each procedure
 * path into a Path of RoutePoints with a length. In each airway chain the first point is the entry
 * with an empty cruise table, and every later point carries the cruise table, limits and airway
 * key of the segment that reaches it.
 */
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.NavLookup.Entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup;
using SelnoTix.NavigationDatabase.Route;
using NavLookup;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.NavLookup
{
    /// <summary>
    /// Every query relies on a completed constructor. A duplicate airport identifier, an
    /// unsupported segment direction, an airway with no segments or a repeated segment throws
    /// during construction, and no instance results.
    /// </summary>
    class NavLookupCommonData
    {
        public string ConnStr { get; }
        /// <summary>
        /// One entry per airport identifier, compared case-sensitively. Only GetAirport reads it,
        /// because the SID and STAR methods scan the repository instead.
        /// </summary>
        private Dictionary<string, EAirport> airports;
        private readonly NavigationRepository m_NAVRepo;
        /// <summary>
        /// Several points can share an identifier, so each key holds all of them in the order the
        /// repository returned them.
        /// </summary>
        private Dictionary<string, List<IPoint>> waypoints;
        /// <summary>
        /// One Airway per repository airway record, grouped under the record's identifier.
        /// </summary>
        private Dictionary<string, List<Airway>> airways;
        /// <summary>
        /// Used only while airway segments are converted.
        /// </summary>
        private FlightLevelMapper flightLevelMapper;

        public NavLookupCommonData(string connstr)
        {
            // Created first because InitAirways converts flight levels through it.
            flightLevelMapper = new FlightLevelMapper();
            NavigationManager navigationDataManager = NavigationDataManagerAccessor.Instance(connstr);
            // Held for the object's lifetime. InitAirways reads its Waypoints map for
            // border-crossing flags, and the SID, STAR and validity methods query it on every
            // call.
            m_NAVRepo = navigationDataManager.Repository;
            ConnStr = connstr;
            // The three Init steps do not depend on one another. Each builds its own dictionary,
            // and they need only m_NAVRepo and flightLevelMapper set above.
            InitAirports();
            InitWaypoints();
            InitAirways();
        }

        private void InitAirports()
        {
            airports = new Dictionary<string, EAirport>();
            var aiports = m_NAVRepo.Airports;
            foreach (var airport in aiports)
            {
                // Dictionary.Add throws ArgumentException on a second airport with the same
                // identifier, which aborts the constructor.
                airports.Add(airport.Identifier, airport);
            }
        }

        private void InitWaypoints()
        {
            waypoints = new Dictionary<string, List<IPoint>>();
            var waypoints2 = m_NAVRepo.GetAllWaypoints(true);
            foreach (var waypoint2 in waypoints2)
            {
                string identifier = waypoint2.Identifier;
                // The first point with an identifier starts its list and later ones are appended,
                // so lookups return every same-named point.
                if (waypoints.ContainsKey(identifier))
                {
                    waypoints[identifier].Add(waypoint2);
                }
                else
                {
                    var value = new List<IPoint> { waypoint2 };
                    waypoints.Add(identifier, value);
                }
            }
        }

        private void InitAirways()
        {
            airways = new Dictionary<string, List<Airway>>();
            var airways2 = m_NAVRepo.Airways;
            foreach (EAirway airway in airways2)
            {
                string key = airway.Identifier;
                // Segments are converted in repository order. ProduceAirway links them by matching
                // endpoints and opens a new portion when a segment touches neither end of the
                // current one.
                var tmpAirwaySegments = new List<AirwaySegment>();
                foreach (var segment in airway.Segments)
                {
                    var airwaySegment = CreateAirwaySegment(segment);
                    tmpAirwaySegments.Add(airwaySegment);
                }
                // An airway record with no segments makes ProduceAirway's First() throw
                // InvalidOperationException.
                ProduceAirway(tmpAirwaySegments, key);
            }
        }

        private AirwaySegment CreateAirwaySegment(EAirwaySegment seg)
        {
            // Only the lower limit has a separate reverse value. The one upper limit serves both
            // directions, and the reverse chain builders read LowerLimitReverse in place of
            // LowerLimit.
            var minFlightLevel = flightLevelMapper.GetFlightLevel(seg.MinFlightLevel, 0);
            var maxFlightLevel = flightLevelMapper.GetFlightLevel(seg.MaxFlightLevel, 660);
            var minFlightLevelReverse = flightLevelMapper.GetFlightLevel(seg.MinFlightLevelReverse, 0);
            // Both ends take the segment's cruise table, and the chain builders copy the ToPoint
            // value onto whichever point a segment reaches.
            var fromPoint = CreateSegmentRoutePoint(seg.From, seg.CruiseTable);
            var toPoint = CreateSegmentRoutePoint(seg.To, seg.CruiseTable);
            // The constructor takes minimum, reverse minimum, then maximum, which differs from the
            // order the locals are declared in.
            return new AirwaySegment(fromPoint, toPoint, minFlightLevel, minFlightLevelReverse, maxFlightLevel, ConvertDirection(seg.Direction));
        }

        private DirectionType ConvertDirection(EAirwaySegment.DirectionType direction)
        {
            // Maps the repository enum one to one. Any other value throws a plain Exception that
            // escapes InitAirways and the constructor.
            switch (direction)
            {
                case EAirwaySegment.DirectionType.Forward:
                    {
                        return DirectionType.Forward;
                    }
                case EAirwaySegment.DirectionType.Backward:
                    {
                        return DirectionType.Backward;
                    }
                case EAirwaySegment.DirectionType.Both:
                    {
                        return DirectionType.Both;
                    }
                default:
                    {
                        throw new Exception("DirectionTyp is not supported!");
                    }
            }
        }

        private RoutePoint CreateSegmentRoutePoint(IPoint point, string cruiseTable)
        {
            // IsBorderCrossing comes from a repository lookup by PointId, while GetNavPoint reads
            // WaypointType from the point when it is an EWaypoint. Limits and Connection are left
            // for the chain builders and ProduceAirway.
            return new RoutePoint
            {
                Identifier = point.Identifier,
                Latitude = point.Position.Latitude,
                Longitude = point.Position.Longitude,
                FIR = point.FIR,
                Name = point.Name,
                MagneticVariation = point.MagneticVariationString,
                CruiseTable = cruiseTable,
                Type = GetNavPointType(point),
                IcaoAreaCode = point.ICAO,
                IsBorderCrossing = PointIsBorderCrossing(point),
            };
        }

        /// <summary>
        /// Returns true only when the repository knows the PointId as a waypoint and its type has a
        /// second character equal to U in either case. A one-character type, an empty type or an
        /// unknown PointId gives false.
        /// </summary>
        private bool PointIsBorderCrossing(IPoint point)
        {
            if (m_NAVRepo.Waypoints.ContainsKey(point.PointId))
            {
                var waypointType = m_NAVRepo.Waypoints[point.PointId].WaypointType;
                if (!string.IsNullOrEmpty(waypointType) && waypointType.Length > 1)
                {
                    if (waypointType.Substring(1, 1).ToUpper() == "U")
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public RoutePoint GetAirport(string airport)
        {
            // Looks up the exact, case-sensitive identifier and builds a fresh RoutePoint on each
            // call. Cruise table, limits and IsBorderCrossing stay at their defaults, and an
            // unknown identifier gives null.
            if (airports.TryGetValue(airport, out EAirport value))
            {
                return new RoutePoint
                {
                    Identifier = airport,
                    Latitude = value.Position.Latitude,
                    Longitude = value.Position.Longitude,
                    FIR = value.FIR,
                    Name = value.Name,
                    MagneticVariation = value.MagneticVariationString,
                    Type = PointType.Airport,
                    IcaoAreaCode = value.ICAO
                };
            }
            return null;
        }

        public IEnumerable<Airway> GetAirway(string airway)
        {
            // Hands back the cached list itself, so a caller that changes it changes what later
            // calls and GetAllAirways see. An unknown identifier gives an empty sequence, not
            // null.
            if (airways.TryGetValue(airway, out List<Airway> value))
            {
                return value;
            }
            return Enumerable.Empty<Airway>();
        }

        public Dictionary<string, List<Airway>> GetAllAirways()
        {
            // The cache dictionary itself is returned to the caller.
            return airways;
        }

        public IEnumerable<RoutePoint> GetNavPoint(string point)
        {
            // Builds one RoutePoint per point stored under the identifier, in repository order,
            // and gives an empty sequence for an unknown identifier.
            if (waypoints.TryGetValue(point, out List<IPoint> value))
            {
                var list = new List<RoutePoint>();
                foreach (IPoint item in value)
                {
                    var pointType = GetNavPointType(item);
                    var routePoint = new RoutePoint
                    {
                        Identifier = item.Identifier,
                        Latitude = item.Position.Latitude,
                        Longitude = item.Position.Longitude,
                        FIR = item.FIR,
                        Name = item.Name,
                        MagneticVariation = item.MagneticVariationString,
                        Type = pointType,
                        IcaoAreaCode = item.ICAO,
                        IsBorderCrossing = false,
                    };
                    // Same second-character test as PointIsBorderCrossing, but on the point's own
                    // WaypointType. Navaids and other point kinds keep false.
                    if (item is EWaypoint waypoint && !string.IsNullOrEmpty(waypoint.WaypointType) && waypoint.WaypointType.Length > 1)
                    {
                        if (waypoint.WaypointType.Substring(1, 1).ToUpper() == "U")
                        {
                            routePoint.IsBorderCrossing = true;
                        }
                    }

                    list.Add(routePoint);
                };
                return list;
            }
            return Enumerable.Empty<RoutePoint>();
        }

        public bool IsAirway(string airway)
        {
            return airways.ContainsKey(airway);
        }

        private bool TryLookupAirport(string airport, out EAirport result)
        {
            // Scans the repository's airport list in order and stops at the first equal
            // identifier; with no match the result is null. Every SID and STAR method resolves its
            // airport through this scan, not through the airports cache.
            foreach (EAirport item in m_NAVRepo.Airports)
            {
                if (item.Identifier == airport)
                {
                    result = item;
                    return true;
                }
            }
            result = null;
            return false;
        }

        public bool IsSID(string sid, string dep)
        {
            // An unknown airport gives false here, whereas GetSid and GetAllSids throw for it.
            if (TryLookupAirport(dep, out EAirport result))
            {
                foreach (ESIDSTAR item in m_NAVRepo.GetSIDListForAirport(result))
                {
                    if (item.Identifier == sid)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public bool IsSTAR(string star, string dest)
        {
            // Same as IsSID, over the airport's STAR list.
            if (TryLookupAirport(dest, out EAirport result))
            {
                foreach (var item in m_NAVRepo.GetSTARListForAirport(result))
                {
                    if (item.Identifier == star)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public bool IsWaypoint(string point)
        {
            return waypoints.ContainsKey(point);
        }

        /// <summary>
        /// Returns the paths of the first SID named sid at airport dep, over runway rw, or every
        /// runway when rw is empty; a null rw matches no runway. A path is cut after next when next
        /// is a valid intersection point of it. Otherwise it is kept whole only when next is empty
        /// or the SID's last part ends by manual termination. An unknown airport throws, and an
        /// unknown SID name gives an empty sequence.
        /// </summary>
        public IEnumerable<IPath> GetSid(string sid, string next, string dep, string rw = "")
        {
            if (TryLookupAirport(dep, out EAirport result))
            {
                var list = new List<IPath>();
                foreach (ESIDSTAR item in m_NAVRepo.GetSIDListForAirport(result))
                {
                    if (item.Identifier == sid)
                    {
                        foreach (IRunway r in item.RunwayConnections)
                        {
                            if (r.Identifier == rw || rw == "")
                            {
                                foreach (var eSIDSTARMultiPartPath in item.GetCompletePaths(r))
                                {
                                    if (eSIDSTARMultiPartPath.IsValidIntersectionPoint(next))
                                    {
                                        var path = new Path();
                                        List<RoutePoint> list2 = new List<RoutePoint>();
                                        bool flag = false;
                                        // Points are copied up to and including the first one
                                        // named next. For A, B, C, D and next C, the flag is set
                                        // at C, C is added, and the loop breaks, giving A, B, C.
                                        // If no point carries that name, the whole path is copied.
                                        foreach (ESIDSTARPoint point in eSIDSTARMultiPartPath.Points)
                                        {
                                            if (point.Identifier == next)
                                            {
                                                flag = true;
                                            }
                                            // The type is taken from the wrapped Point, while the
                                            // other fields come from the procedure point itself.
                                            var typ = GetNavPointType(point.Point);
                                            var routePoint = new RoutePoint
                                            {
                                                Identifier = point.Identifier,
                                                Latitude = point.Position.Latitude,
                                                Longitude = point.Position.Longitude,
                                                FIR = point.FIR,
                                                Name = point.Name,
                                                MagneticVariation = point.MagneticVariationString,
                                                Type = typ,
                                                IcaoAreaCode = point.ICAO
                                            };
                                            list2.Add(routePoint);
                                            path.AddPoint(routePoint);
                                            if (flag)
                                            {
                                                break;
                                            }
                                        }
                                        // The length comes from the full multi-part path and
                                        // runway, so it still covers points cut off after next.
                                        path.Length = item.CalculateLength(eSIDSTARMultiPartPath, r).BaseValue;
                                        list.Add(path);
                                    }
                                    else if (string.IsNullOrEmpty(next) || item.IsLastPartManualTermination)
                                    {
                                        // Reached when next is not a valid intersection point of
                                        // this path but is empty, or when the SID's last part ends
                                        // by manual termination, and all points are copied. Paths
                                        // failing both tests are left out.
                                        var path = new Path();
                                        List<RoutePoint> list2 = new List<RoutePoint>();
                                        foreach (ESIDSTARPoint point2 in eSIDSTARMultiPartPath.Points)
                                        {
                                            var typ = GetNavPointType(point2.Point);
                                            var routePoint2 = new RoutePoint
                                            {
                                                Identifier = point2.Identifier,
                                                Latitude = point2.Position.Latitude,
                                                Longitude = point2.Position.Longitude,
                                                FIR = point2.FIR,
                                                Name = point2.Name,
                                                MagneticVariation = point2.MagneticVariationString,
                                                Type = typ,
                                                IcaoAreaCode = point2.ICAO
                                            };
                                            list2.Add(routePoint2);
                                            path.AddPoint(routePoint2);
                                        }
                                        path.Length = item.CalculateLength(eSIDSTARMultiPartPath, r).BaseValue;
                                        list.Add(path);
                                    }
                                }
                            }
                        }
                        // Returning here means later SIDs with the same identifier are never
                        // looked at.
                        return list;
                    }
                }
            }
            else
            {
                throw new Exception(string.Format("Error resolving SID, {0} is not an airport", dep));
            }

            // Reached only when the airport exists but lists no SID named sid.
            return Enumerable.Empty<IPath>();
        }

        /// <summary>
        /// Collects every SID of the airport by identifier. It builds one Path per runway
        /// connection and complete path, keeps all points, and applies no runway or transition
        /// filter. An unknown airport throws.
        /// </summary>
        public Dictionary<string, List<IPath>> GetAllSids(string departureAirportIdentifier)
        {
            if (TryLookupAirport(departureAirportIdentifier, out EAirport result))
            {
                var dictionary = new Dictionary<string, List<IPath>>();
                foreach (var item in m_NAVRepo.GetSIDListForAirport(result))
                {
                    // SIDs sharing an identifier merge into one list, and a SID with no runway
                    // connections still gets an empty list.
                    if (!dictionary.ContainsKey(item.Identifier))
                    {
                        dictionary.Add(item.Identifier, new List<IPath>());
                    }
                    foreach (IRunway rwy in item.RunwayConnections)
                    {
                        foreach (var eSIDSTARMultiPartPath in item.GetCompletePaths(rwy))
                        {
                            var path = new Path();
                            List<RoutePoint> list2 = new List<RoutePoint>();
                            foreach (ESIDSTARPoint point in eSIDSTARMultiPartPath.Points)
                            {
                                var typ = GetNavPointType(point.Point);
                                var routePoint = new RoutePoint
                                {
                                    Identifier = point.Identifier,
                                    Latitude = point.Position.Latitude,
                                    Longitude = point.Position.Longitude,
                                    FIR = point.FIR,
                                    Name = point.Name,
                                    MagneticVariation = point.MagneticVariationString,
                                    Type = typ,
                                    IcaoAreaCode = point.ICAO
                                };
                                list2.Add(routePoint);
                                path.AddPoint(routePoint);
                            }
                            path.Length = item.CalculateLength(eSIDSTARMultiPartPath, rwy).BaseValue;
                            dictionary[item.Identifier].Add(path);
                        }
                    }
                }

                return dictionary;
            }

            throw new Exception(string.Format("Error resolving SID, {0} is not an airport", departureAirportIdentifier));
        }

        /// <summary>
        /// Mirror of GetSid for arrivals: each path of the first STAR named star at dest is kept
        /// from prev onward. There is no branch for an empty prev or manual termination, so a path
        /// where prev is not a valid intersection point is left out.
        /// </summary>
        public IEnumerable<IPath> GetStar(string star, string prev, string dest, string rw = "")
        {
            if (TryLookupAirport(dest, out EAirport result))
            {
                var list = new List<IPath>();
                foreach (ESIDSTAR item in m_NAVRepo.GetSTARListForAirport(result))
                {
                    if (item.Identifier == star)
                    {
                        foreach (IRunway r in item.RunwayConnections)
                        {
                            if (r.Identifier == rw || rw == "")
                            {
                                foreach (ESIDSTARMultiPartPath eSIDSTARMultiPartPath in item.GetCompletePaths(r))
                                {
                                    if (eSIDSTARMultiPartPath.IsValidIntersectionPoint(prev))
                                    {
                                        var path = new Path();
                                        List<RoutePoint> list2 = new List<RoutePoint>();
                                        bool flag = false;
                                        foreach (ESIDSTARPoint point in eSIDSTARMultiPartPath.Points)
                                        {
                                            // Once the first point named prev is seen, the flag
                                            // stays set, and that point and all after it are
                                            // copied. For A, B, C, D and prev B, the path is B, C,
                                            // D. If no point carries that name, the path is added
                                            // with no points.
                                            if (point.Identifier == prev)
                                            {
                                                flag = true;
                                            }

                                            if (flag)
                                            {
                                                var typ = GetNavPointType(point.Point);
                                                var item2 = new RoutePoint
                                                {
                                                    Identifier = point.Identifier,
                                                    Latitude = point.Position.Latitude,
                                                    Longitude = point.Position.Longitude,
                                                    FIR = point.FIR,
                                                    Name = point.Name,
                                                    MagneticVariation = point.MagneticVariationString,
                                                    Type = typ,
                                                    IcaoAreaCode = point.ICAO
                                                };
                                                list2.Add(item2);
                                                path.AddPoint(item2);
                                            }
                                        }
                                        // As in GetSid, the length is that of the full path,
                                        // including points before prev.
                                        path.Length = item.CalculateLength(eSIDSTARMultiPartPath, r).BaseValue;
                                        list.Add(path);
                                    }
                                }
                            }
                        }
                        // Only the first STAR with a matching identifier is used.
                        return list;
                    }
                }
            }
            else
            {
                throw new Exception(string.Format("Error resolving STAR, {0} is not an airport", dest));
            }

            // Reached when the airport exists but lists no STAR named star.
            return Enumerable.Empty<IPath>();
        }

        /// <summary>
        /// Like GetAllSids for STARs, except that a STAR whose identifier is also an approach
        /// identifier at the same airport is left out.
        /// </summary>
        public Dictionary<string, List<IPath>> GetAllStars(string destinationAirportIdentifier)
        {
            if (TryLookupAirport(destinationAirportIdentifier, out EAirport result))
            {
                var dictionary = new Dictionary<string, List<IPath>>();
                var approachList = m_NAVRepo.GetApproachListForAirport(result);
                // All is true on an empty approach list, so with no approaches every STAR is kept.
                // One approach named like a STAR removes every STAR entry with that name.
                foreach (var item in m_NAVRepo.GetSTARListForAirport(result).Where(star => approachList.All(a => a.Identifier != star.Identifier)))
                {
                    if (!dictionary.ContainsKey(item.Identifier))
                    {
                        dictionary.Add(item.Identifier, new List<IPath>());
                    }
                    foreach (IRunway rwy in item.RunwayConnections)
                    {
                        foreach (var eSIDSTARMultiPartPath in item.GetCompletePaths(rwy))
                        {
                            var path = new Path();
                            List<RoutePoint> list2 = new List<RoutePoint>();
                            foreach (ESIDSTARPoint point in eSIDSTARMultiPartPath.Points)
                            {
                                var typ = GetNavPointType(point.Point);
                                var routePoint = new RoutePoint
                                {
                                    Identifier = point.Identifier,
                                    Latitude = point.Position.Latitude,
                                    Longitude = point.Position.Longitude,
                                    FIR = point.FIR,
                                    Name = point.Name,
                                    MagneticVariation = point.MagneticVariationString,
                                    Type = typ,
                                    IcaoAreaCode = point.ICAO
                                };
                                list2.Add(routePoint);
                                path.AddPoint(routePoint);
                            }
                            path.Length = item.CalculateLength(eSIDSTARMultiPartPath, rwy).BaseValue;
                            dictionary[item.Identifier].Add(path);
                        }
                    }
                }
                return dictionary;
            }
            else
            {
                throw new Exception(string.Format("Error resolving STAR, {0} is not an airport", destinationAirportIdentifier));
            }
        }

        /// <summary>
        /// A VHF navaid is VorDme only when it is typed VORDME and flagged as a VOR. A VOR flag
        /// alone gives Vor, and anything else is Dme. An airport is Airport; any other point (a plain
        /// point, as airway ends are read) is Unknown until looked up.
        /// </summary>
        private PointType GetNavPointType(IPoint p)
        {
            if (p is EVHFNavaid eVHFNavaid)
            {
                if (eVHFNavaid.Type == EVHFNavaid.VHFType.VORDME && eVHFNavaid.isVOR)
                {
                    return PointType.VORDME;
                }
                if (eVHFNavaid.isVOR)
                {
                    return PointType.VOR;
                }
                return PointType.DME;
            }
            if (p is EWaypoint)
            {
                return PointType.Waypoint;
            }
            if (p is ENDBNavaid)
            {
                return PointType.NDB;
            }
            if (p is ETerminalPoint)
            {
                return PointType.Terminal;
            }
            return p is IAirport ? PointType.Airport : PointType.Unknown;
        }

        /// <summary>
        /// Turns one repository airway's segments into directed portions: a forward chain fed by
        /// Forward and Both segments, and a reverse chain fed by Backward and Both segments. Each
        /// segment attaches at whichever end of the current chain it touches. When it touches
        /// neither, the chain is stored and a new one starts. Example: Both segments A→B, B→C, then
        /// D→E give forward A, B, C and D, E, and reverse C, B, A and E, D.
        /// </summary>
        private void ProduceAirway(List<AirwaySegment> segments, string key)
        {
            var list = new List<DirectedRoutePortion>();
            var forwardRoutePortion = new DirectedRoutePortion();
            var reverseRoutePortion = new DirectedRoutePortion();

            // First() throws InvalidOperationException for an airway with no segments.
            var airwaySegment = segments.First();
            // The first segment seeds each chain its direction allows, adding both endpoints.
            if (airwaySegment.Direction == DirectionType.Forward || airwaySegment.Direction == DirectionType.Both)
            {
                AddToForwardRoutePortion(airwaySegment, forwardRoutePortion, true);
            }
            if (airwaySegment.Direction == DirectionType.Backward || airwaySegment.Direction == DirectionType.Both)
            {
                AddToReverseRoutePortion(airwaySegment, reverseRoutePortion, true);
            }

            // Removing the seed keeps the loop from offering it again, which would throw as a
            // segment already on the airway.
            segments.RemoveAt(0);
            foreach (AirwaySegment item in segments)
            {
                if (item.Direction == DirectionType.Forward || item.Direction == DirectionType.Both)
                {
                    if (!TryAddtoForwardRoutePortion(ref forwardRoutePortion, item))
                    {
                        // The chain that cannot take this segment is stored as finished. A fresh
                        // empty chain always accepts the segment, so the second call's result
                        // needs no check.
                        list.Add(forwardRoutePortion);
                        forwardRoutePortion = new DirectedRoutePortion();
                        TryAddtoForwardRoutePortion(ref forwardRoutePortion, item);
                    }
                }
                if (item.Direction == DirectionType.Backward || item.Direction == DirectionType.Both)
                {
                    if (!TryAddtoReverseRoutePortion(ref reverseRoutePortion, item))
                    {
                        list.Add(reverseRoutePortion);
                        reverseRoutePortion = new DirectedRoutePortion();
                        TryAddtoReverseRoutePortion(ref reverseRoutePortion, item);
                    }
                }
            }
            // Both open chains are stored even when empty, so an airway with only Forward segments
            // still ends with an empty reverse portion.
            list.Add(forwardRoutePortion);
            list.Add(reverseRoutePortion);
            foreach (var directedRoutePortion in list)
            {
                // The entry point of each portion gets no Connection; every later point records
                // the airway key it is reached along.
                foreach (var directedNavPoint in directedRoutePortion.ConnectedPoints.Skip(1))
                {
                    directedNavPoint.Connection = key;
                }
            }
            AddAirwayToList(key, new Airway(list));
        }

        /// <summary>
        /// The reverse chain is stored as ToPoint first, then FromPoint. The entry point has an
        /// empty cruise table. The point reached gets the reverse lower limit and the shared upper
        /// limit. When shouldAddToPoint is false, only the ToPoint is appended, and it takes this
        /// segment's cruise table and limits.
        /// </summary>
        private void AddToReverseRoutePortion(AirwaySegment airwaySegment, DirectedRoutePortion reverseRoutePortion, bool shouldAddToPoint)
        {
            var airwayNavpointReverseFirst = new RoutePoint(airwaySegment.ToPoint)
            {
                CruiseTable = "",
            };
            reverseRoutePortion.ConnectedPoints.Add(airwayNavpointReverseFirst);
            if (shouldAddToPoint)
            {
                var airwayNavpointReverseSecond = new RoutePoint(airwaySegment.FromPoint)
                {
                    CruiseTable = airwaySegment.ToPoint.CruiseTable,
                    LowerLimit = airwaySegment.LowerLimitReverse,
                    UpperLimit = airwaySegment.UpperLimit,
                };
                reverseRoutePortion.ConnectedPoints.Add(airwayNavpointReverseSecond);
            }
            else
            {
                // The false case is used when the tail already equals FromPoint, so the chain
                // grows by just the point reached.
                airwayNavpointReverseFirst.CruiseTable = airwaySegment.ToPoint.CruiseTable;
                airwayNavpointReverseFirst.LowerLimit = airwaySegment.LowerLimitReverse;
                airwayNavpointReverseFirst.UpperLimit = airwaySegment.UpperLimit;
            }
        }

        /// <summary>
        /// Called when the reverse chain's head equals FromPoint. That head stops being the entry
        /// and takes this segment's cruise table, reverse lower limit and upper limit, and ToPoint
        /// goes in front with an empty cruise table. For chain B, C and a segment from B to A, the
        /// result is A, B, C.
        /// </summary>
        private void InsertReverseRoutePortion(AirwaySegment airwaySegment, DirectedRoutePortion reverseRoutePortion, bool shouldInsertToPoint)
        {
            var airwayNavpointReverseSecond = reverseRoutePortion.ConnectedPoints.FirstOrDefault();
            if (airwayNavpointReverseSecond != null)
            {
                airwayNavpointReverseSecond.CruiseTable = airwaySegment.ToPoint.CruiseTable;
                airwayNavpointReverseSecond.LowerLimit = airwaySegment.LowerLimitReverse;
                airwayNavpointReverseSecond.UpperLimit = airwaySegment.UpperLimit;
            }
            var airwayNavpointReverseFirst = new RoutePoint(airwaySegment.ToPoint)
            {
                CruiseTable = "",
            };
            reverseRoutePortion.ConnectedPoints.Insert(0, airwayNavpointReverseFirst);
            if (shouldInsertToPoint)
            {
                // If this second insert runs, it goes in front of the entry just added, so
                // FromPoint ends up first. The existing caller passes false, so it does not run
                // today.
                var airwayNavpointReverseFirst2 = new RoutePoint(airwaySegment.FromPoint)
                {
                    CruiseTable = airwaySegment.ToPoint.CruiseTable,
                    LowerLimit = airwaySegment.LowerLimitReverse,
                    UpperLimit = airwaySegment.UpperLimit,
                };
                reverseRoutePortion.ConnectedPoints.Insert(0, airwayNavpointReverseFirst2);
            }
        }

        /// <summary>
        /// Appends a segment to the tail of a forward chain, or seeds an empty one. FromPoint is
        /// added as an entry with an empty cruise table when asked or when the chain is empty.
        /// ToPoint is always added with the segment's cruise table and forward limits. Callers pass
        /// false only when the tail already equals FromPoint, so chain A, B and segment B→C give A,
        /// B, C.
        /// </summary>
        private static void AddToForwardRoutePortion(AirwaySegment airwaySegment, DirectedRoutePortion forwardRoutePortion, bool shouldAddFromPoint)
        {
            if (shouldAddFromPoint || !forwardRoutePortion.ConnectedPoints.Any())
            {
                var airwayNavpointForward = new RoutePoint(airwaySegment.FromPoint)
                {
                    CruiseTable = "",
                };

                forwardRoutePortion.ConnectedPoints.Add(airwayNavpointForward);
            }

            var airwayNavpointForwardSecond = new RoutePoint(airwaySegment.ToPoint)
            {
                CruiseTable = airwaySegment.ToPoint.CruiseTable,
                LowerLimit = airwaySegment.LowerLimit,
                UpperLimit = airwaySegment.UpperLimit
            };
            forwardRoutePortion.ConnectedPoints.Add(airwayNavpointForwardSecond);
        }

        /// <summary>
        /// Puts FromPoint at the head as the new entry point. With shouldInsertToPoint true,
        /// ToPoint is then inserted in front of it, so the final order is ToPoint, FromPoint, old
        /// chain. The existing head first takes this segment's cruise table and limits, as in the reverse insert.
        /// </summary>
        private static void InsertForwardRoutePortion(AirwaySegment airwaySegment, DirectedRoutePortion forwardRoutePortion, bool shouldInsertToPoint)
        {
            // TryAddtoForwardRoutePortion calls this with false when the head equals ToPoint. For
            // chain B, C and segment A→B, the result is A, B, C, with B holding the segment's
            // data.
            var airwayNavpointForwardOldHead = forwardRoutePortion.ConnectedPoints.FirstOrDefault();
            if (airwayNavpointForwardOldHead != null)
            {
                airwayNavpointForwardOldHead.CruiseTable = airwaySegment.ToPoint.CruiseTable;
                airwayNavpointForwardOldHead.LowerLimit = airwaySegment.LowerLimit;
                airwayNavpointForwardOldHead.UpperLimit = airwaySegment.UpperLimit;
            }
            var airwayNavpointForward = new RoutePoint(airwaySegment.FromPoint)
            {
                CruiseTable = "",
            };
            forwardRoutePortion.ConnectedPoints.Insert(0, airwayNavpointForward);

            if (shouldInsertToPoint)
            {
                var airwayNavpointForwardSecond = new RoutePoint(airwaySegment.ToPoint)
                {
                    CruiseTable = airwaySegment.ToPoint.CruiseTable,
                    LowerLimit = airwaySegment.LowerLimit,
                    UpperLimit = airwaySegment.UpperLimit
                };
                forwardRoutePortion.ConnectedPoints.Insert(0, airwayNavpointForwardSecond);
            }
        }

        private void AddAirwayToList(string key, Airway airway)
        {
            // Repository airway records sharing an identifier each add their own Airway under one
            // key.
            if (airways.ContainsKey(key))
            {
                airways[key].Add(airway);
            }
            else
            {
                airways.Add(key, new List<Airway>
                {
                    airway
                });
            }
        }

        /// <summary>
        /// Tries to attach a segment at either end of the forward chain and reports false when it
        /// fits neither. A non-empty chain always holds at least two points, since seeding adds
        /// both endpoints, so index 1 exists. Head tests run before tail tests, so a segment
        /// touching both ends attaches at the head. Endpoints match without cruise tables, because
        /// the head's cruise table is always empty.
        /// </summary>
        private bool TryAddtoForwardRoutePortion(ref DirectedRoutePortion forwardRoutePortion, AirwaySegment airwaySegment)
        {
            if (!forwardRoutePortion.ConnectedPoints.Any())
            {
                AddToForwardRoutePortion(airwaySegment, forwardRoutePortion, true);
                return true;
            }

            // Head equals FromPoint: ToPoint goes in front as the new entry and the old head takes
            // the segment's data, so chain B, C and segment B→A give A, B, C.
            if (ComparePoints(forwardRoutePortion.ConnectedPoints.First(), airwaySegment.FromPoint))
            {
                // Repeats are detected by identifier only. A segment whose other end already sits
                // next to the matched end is a link the chain has, and the exception escapes the
                // constructor.
                if (airwaySegment.ToPoint.Identifier == forwardRoutePortion.ConnectedPoints[1].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                var forwardHead = forwardRoutePortion.ConnectedPoints.First();
                forwardHead.CruiseTable = airwaySegment.ToPoint.CruiseTable;
                forwardHead.LowerLimit = airwaySegment.LowerLimit;
                forwardHead.UpperLimit = airwaySegment.UpperLimit;
                forwardRoutePortion.ConnectedPoints.Insert(0, new RoutePoint(airwaySegment.ToPoint) { CruiseTable = "" });
                return true;
            }
            else if (ComparePoints(forwardRoutePortion.ConnectedPoints.Last(), airwaySegment.FromPoint))
            {
                // Tail equals FromPoint: the point before the tail is compared only on chains
                // longer than two points, and ToPoint is then appended with the segment's data.
                if (forwardRoutePortion.ConnectedPoints.Count > 2 && airwaySegment.ToPoint.Identifier == forwardRoutePortion.ConnectedPoints[forwardRoutePortion.ConnectedPoints.Count - 2].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                if (airwaySegment.Direction == DirectionType.Backward)
                {
                    return false;
                }
                AddToForwardRoutePortion(airwaySegment, forwardRoutePortion, false);
                return true;
            }
            else if (ComparePoints(forwardRoutePortion.ConnectedPoints.First(), airwaySegment.ToPoint))
            {
                if (airwaySegment.FromPoint.Identifier == forwardRoutePortion.ConnectedPoints[1].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                InsertForwardRoutePortion(airwaySegment, forwardRoutePortion, false);
                return true;
            }
            else if (ComparePoints(forwardRoutePortion.ConnectedPoints.Last(), airwaySegment.ToPoint))
            {
                // Tail equals ToPoint: FromPoint is appended with the segment's data, so chain A,
                // B and segment C→B give A, B, C.
                if (forwardRoutePortion.ConnectedPoints.Count > 2 && airwaySegment.FromPoint.Identifier == forwardRoutePortion.ConnectedPoints[forwardRoutePortion.ConnectedPoints.Count - 2].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                if (airwaySegment.Direction == DirectionType.Backward)
                {
                    return false;
                }
                forwardRoutePortion.ConnectedPoints.Add(new RoutePoint(airwaySegment.FromPoint)
                {
                    CruiseTable = airwaySegment.ToPoint.CruiseTable,
                    LowerLimit = airwaySegment.LowerLimit,
                    UpperLimit = airwaySegment.UpperLimit
                });
                return true;
            }
            // No end matched. ProduceAirway then stores this chain and starts a new one from the
            // segment.
            return false;
        }

        /// <summary>
        /// This mirrors the forward version for the reverse chain. Here a Forward-only segment
        /// cannot extend the tail. Each head case prepends only the segment's end that is not
        /// already the head.
        /// </summary>
        private bool TryAddtoReverseRoutePortion(ref DirectedRoutePortion reverseRoutePortion, AirwaySegment airwaySegment)
        {
            if (!reverseRoutePortion.ConnectedPoints.Any())
            {
                AddToReverseRoutePortion(airwaySegment, reverseRoutePortion, true);
                return true;
            }
            if (ComparePoints(reverseRoutePortion.ConnectedPoints.First(), airwaySegment.FromPoint))
            {
                if (airwaySegment.ToPoint.Identifier == reverseRoutePortion.ConnectedPoints[1].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                // For chain B, C and a segment from B to A, this gives A, B, C.
                InsertReverseRoutePortion(airwaySegment, reverseRoutePortion, false);
                return true;
            }
            else if (ComparePoints(reverseRoutePortion.ConnectedPoints.Last(), airwaySegment.FromPoint))
            {
                if (reverseRoutePortion.ConnectedPoints.Count > 2 && airwaySegment.ToPoint.Identifier == reverseRoutePortion.ConnectedPoints[reverseRoutePortion.ConnectedPoints.Count - 2].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                if (airwaySegment.Direction == DirectionType.Forward)
                {
                    return false;
                }
                // Tail equals FromPoint: ToPoint is appended with the segment's cruise table,
                // reverse lower limit and upper limit, so chain A, B and segment B→C give A, B, C.
                AddToReverseRoutePortion(airwaySegment, reverseRoutePortion, false);
                return true;
            }
            else if (ComparePoints(reverseRoutePortion.ConnectedPoints.First(), airwaySegment.ToPoint))
            {
                if (airwaySegment.FromPoint.Identifier == reverseRoutePortion.ConnectedPoints[1].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                // Head equals ToPoint: the old head takes the segment's data and FromPoint goes in
                // front with an empty cruise table, so chain B, C and segment A→B give A, B, C.
                var reverseHead = reverseRoutePortion.ConnectedPoints.First();
                reverseHead.CruiseTable = airwaySegment.ToPoint.CruiseTable;
                reverseHead.LowerLimit = airwaySegment.LowerLimitReverse;
                reverseHead.UpperLimit = airwaySegment.UpperLimit;
                reverseRoutePortion.ConnectedPoints.Insert(0, new RoutePoint(airwaySegment.FromPoint) { CruiseTable = "" });
                return true;
            }
            else if (ComparePoints(reverseRoutePortion.ConnectedPoints.Last(), airwaySegment.ToPoint))
            {
                if (reverseRoutePortion.ConnectedPoints.Count > 2 && airwaySegment.FromPoint.Identifier == reverseRoutePortion.ConnectedPoints[reverseRoutePortion.ConnectedPoints.Count - 2].Identifier)
                {
                    throw new Exception("Segment already on airway!");
                }
                if (airwaySegment.Direction == DirectionType.Forward)
                {
                    return false;
                }
                // Tail equals ToPoint: FromPoint is appended with the reverse lower limit, so
                // chain A, B and segment C→B give A, B, C.
                reverseRoutePortion.ConnectedPoints.Add(new RoutePoint(airwaySegment.FromPoint)
                {
                    CruiseTable = airwaySegment.ToPoint.CruiseTable,
                    LowerLimit = airwaySegment.LowerLimitReverse,
                    UpperLimit = airwaySegment.UpperLimit,
                });
                return true;
            }
            return false;
        }

        /// <summary>
        /// Two points match when FIR, identifier, name, magnetic variation and type are equal, and
        /// latitude and longitude each differ by at most 1e-10. Cruise tables count only when
        /// asked. Limits, Connection, IcaoAreaCode and IsBorderCrossing are never compared, so
        /// points differing only in those still match.
        /// </summary>
        public bool ComparePoints(RoutePoint a, RoutePoint b, bool comparecruisetables = false)
        {
            double epsilon = 1e-10;

            if (comparecruisetables && a.CruiseTable != b.CruiseTable)
            {
                return false;
            }
            if (a.FIR != b.FIR)
            {
                return false;
            }
            if (a.Identifier != b.Identifier)
            {
                return false;
            }
            if (Math.Abs(a.Latitude - b.Latitude) > epsilon)
            {
                return false;
            }
            if (Math.Abs(a.Longitude - b.Longitude) > epsilon)
            {
                return false;
            }
            if (a.MagneticVariation != b.MagneticVariation)
            {
                return false;
            }
            if (a.Name != b.Name)
            {
                return false;
            }
            if (a.Type != b.Type)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// True from ValidFromDate inclusive through one day after ValidToDate inclusive. If
        /// ValidToDate is 00:00 on some day, times through 00:00 of the following day pass, and
        /// anything before ValidFromDate fails.
        /// </summary>
        public bool IsValid(DateTime dateTime)
        {
            if (dateTime >= m_NAVRepo.ValidFromDate)
            {
                return dateTime <= m_NAVRepo.ValidToDate.AddDays(1);
            }
            return false;
        }
    }
}
