/*
 * Models one SID, STAR or approach procedure of an airport as a list of parts, each with its own
 * point path. It joins those parts into flyable paths for a runway. Multi arrivals run enroute
 * transition, then common part, then runway transition. Multi departures run the same pieces in
 * reverse order, and approaches run approach transition, then approach points. GetCompletePaths
 * caches results without the missed approach per runway in m_allPaths, and AllPaths, Distance,
 * GetSpecificPath and the wrapper builders all go through it. Parts should therefore all be added
 * before paths are first requested, because AddPart and RemovePartsWithNoPoints never clear that
 * cache. Lengths are point-to-point sums plus the leg to the runway, returned as nautical miles.
 */
namespace SelnoTix.NavigationDatabase.Entity
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.NavigationDatabase.Route;
    using SelnoTix.Utility.ASGeometry.Coordinates;
    using SelnoTix.Utility.ASUnits;
    using SelnoTix.Utility.ASUnits.Length;

    public class ESIDSTAR
    {
        #region Enumerations

        /// <summary>
        /// The numeric values count: SID is 0, STAR is 1 and Undefined is 2. SimpleType only ever
        /// yields SID or STAR.
        /// </summary>
        public enum SIDOrSTAR
        {
            SID, STAR,
            Undefined = 2,
        }

        /// <summary>
        /// The constructors cast a raw int to this enum, so the numbering is part of the contract.
        /// 0 is MultiArrival, 1 is MultiDeparture, 2 is SimpleDeparture, 3 is SimpleArrival, 4 is
        /// Approach and 5 is MISAP.
        /// </summary>
        public enum SIDSTARType
        {
            MultiArrival, MultiDeparture, SimpleDeparture, SimpleArrival, Approach,
            MISAP = 5,
        }

        public enum RNAVType
        {
            Unknown = 0
        }

        #endregion
        #region fields

        /// <summary>
        /// Shared by every instance. Only the airport-only constructor, and the constructor chained
        /// to it, read and advance it; the constructor that takes an explicit id leaves it
        /// untouched.
        /// </summary>
        private static int idCounter = 0;
        private static int partCounter = 0;
        /// <summary>
        /// Cache of complete paths without the missed approach, keyed by runway under IRunway's
        /// equality. GetCompletePaths and AllPaths write it, and a shallow Clone shares the same
        /// dictionary.
        /// </summary>
        private Dictionary<IRunway, List<ESIDSTARMultiPartPath>> m_allPaths;
        #endregion
        public ESIDSTAR(IAirport airport)
        {
            this.m_allPaths = new Dictionary<IRunway, List<ESIDSTARMultiPartPath>>();
            this.Airport = airport;
            this.Id = idCounter++;
        }
        /// <summary>
        /// Takes the id from the caller, as when rebuilding a stored procedure. The type int is
        /// cast to SIDSTARType as it stands, with no range check.
        /// </summary>
        public ESIDSTAR(int id, IAirport airport, string identifier, string arincIdentifier, int type)
        {
            this.m_allPaths = new Dictionary<IRunway, List<ESIDSTARMultiPartPath>>();
            this.Id = id;
            this.Airport = airport;
            this.Identifier = identifier;
            this.Arinc424Identifier = arincIdentifier;
            this.Type = (SIDSTARType)type;
        }
        /// <summary>
        /// Chains to the airport-only constructor, so the id comes from the shared counter and the
        /// path cache is created there.
        /// </summary>
        public ESIDSTAR(IAirport airport, string identifier, string arincIdentifier, int type)
            : this(airport)
        {
            this.Identifier = identifier;
            this.Arinc424Identifier = arincIdentifier;
            this.Type = (SIDSTARType)type;
        }

        #region Properties

        public string Arinc424Identifier { get; set; }
        /// <summary>
        /// Rebuilt on every read by concatenating the Runway list of each part, skipping parts
        /// whose list is null. Duplicates are kept: a runway listed by two parts appears twice, so
        /// loops over this property visit it twice.
        /// </summary>
        public List<IRunway> RunwayConnections
        {
            get
            {
                List<IRunway> connectedRunways = new List<IRunway>();

                foreach (var part in SIDSTARParts)
                {
                    if (part.Runway == null)
                        continue;

                    connectedRunways.AddRange(part.Runway);
                }

                return connectedRunways;
            }
        }
        /// <summary>
        /// Taken from the first part added; First throws InvalidOperationException when no parts
        /// exist.
        /// </summary>
        public ESIDSTARPart.JetPropType JetProp { get { return this.SIDSTARParts.First().JetProp; } }
        /// <summary>
        /// The field initializer runs before any constructor body, so the list exists even though
        /// no constructor assigns it.
        /// </summary>
        private List<ESIDSTARPart> SIDSTARParts = new List<ESIDSTARPart>();
        public int Id { get; private set; }
        public SIDSTARType Type { get; set; }
        /// <summary>
        /// Any type that is not a departure maps to STAR, which includes Approach and MISAP. For
        /// example, Type Approach gives STAR, so STAR rules such as measuring from the last point
        /// to the runway apply to approaches.
        /// </summary>
        public SIDOrSTAR SimpleType
        {
            get
            {
                if (this.Type == SIDSTARType.SimpleDeparture || this.Type == SIDSTARType.MultiDeparture)
                    return SIDOrSTAR.SID;
                else
                    return SIDOrSTAR.STAR;
            }
        }
        public string Identifier { get; set; }
        public IAirport Airport { get; set; }

        /// <summary>True when a part of the procedure is flown by ATC clearance only.</summary>
        public bool IsByATCOnly { get { return this.SIDSTARParts.Any(p => p.ByATCOnly == ByATCType.ByATCOnly); } }

        #endregion

        #region Public Methods

        public void AddPart(ESIDSTARPart part)
        {
            this.SIDSTARParts.Add(part);
        }
        /// <summary>
        /// Always returns a single wrapper, built from the runway's main path. The enter point is
        /// the path's last point for a SID and its first point for a STAR.
        /// </summary>
        public List<ISidStarWrapper> ConvertToMainPathSidStarWrapper(IRunway runway)
        {
            List<ISidStarWrapper> tempWrapper = new List<ISidStarWrapper>();

            List<ESIDSTARMultiPartPath> ESIDSTARMultiPaq = new List<ESIDSTARMultiPartPath>();

            ESIDSTARMultiPaq.Add(this.GetMainPath(runway));

            foreach (ESIDSTARMultiPartPath multiPartPath in ESIDSTARMultiPaq)
            {
                IPoint enterPoint = null;
                switch (this.SimpleType)
                {
                    case SIDOrSTAR.SID:
                        enterPoint = multiPartPath.LastPoint();
                        break;
                    case SIDOrSTAR.STAR:
                        enterPoint = multiPartPath.FirstPoint();
                        break;
                }

                ISidStarWrapper sidStarWrapper = new SidStarWrapper(this, runway, enterPoint); ;
                tempWrapper.Add(sidStarWrapper);
            }
            return tempWrapper;
        }
        public ESIDSTARMultiPartPath GetMainPath(IRunway runway)
        {
            ESIDSTARMultiPartPath multiPartPath = new ESIDSTARMultiPartPath();
            // Runway transitions are matched by the runway's Identifier, not by object identity;
            // the first runway transition listing that identifier wins. It may be null when none
            // matches.
            ESIDSTARPart runwayTrans = this.SIDSTARParts.Where(part => part.Transition == ESIDSTARPart.TransitionType.RunwayTransition)
                .FirstOrDefault(part => part.Runway.Any(rw => rw.Identifier == runway.Identifier));
            // Only the two multi types build a path; every other type gets the empty path created
            // above.
            if (this.Type == SIDSTARType.MultiArrival)
                multiPartPath = this.GetMultiArrivalPath(runwayTrans);
            else if (this.Type == SIDSTARType.MultiDeparture)
                multiPartPath = this.GetMultiDeparturePath(runwayTrans);

            return multiPartPath;
        }

        public IEnumerable<ISidStarWrapper> GetAllSidStarWrappers()
        {
            // When any part has points, wrappers are made per enroute point; only when no part has
            // points does it fall back to the end points of complete paths.
            return (this.EnroutePoints == null || !this.EnroutePoints.Any())
                ? this.GetSidStarWrappersByCompletePaths()
                : this.GetSidStarWrappersByEnroutePoints();
        }

        /// <summary>
        /// Builds one wrapper for every runway and enroute point pair. For example, 2 connected
        /// runways and 3 parts with points give 6 wrappers. Each wrapper copies the
        /// manual-termination flag of the last part.
        /// </summary>
        private IEnumerable<ISidStarWrapper> GetSidStarWrappersByEnroutePoints()
        {
            List<ISidStarWrapper> path2Points = new List<ISidStarWrapper>();
            foreach (var runway in this.RunwayConnections)
            {
                foreach (ESIDSTARPoint point in this.EnroutePoints)
                {
                    SidStarWrapper sidWrapper = new SidStarWrapper(this, runway, point);
                    sidWrapper.IsLastPartManualTermination = this.IsLastPartManualTermination;
                    path2Points.Add(sidWrapper);
                }
            }
            return path2Points;
        }

        /// <summary>
        /// Uses the last point of each non-empty complete path as the wrapper's point, for SIDs and
        /// STARs alike. Calling GetCompletePaths here also fills the cache for each runway.
        /// </summary>
        private IEnumerable<ISidStarWrapper> GetSidStarWrappersByCompletePaths()
        {
            List<ISidStarWrapper> path2Points = new List<ISidStarWrapper>();
            foreach (var runway in this.RunwayConnections)
            {
                List<ESIDSTARMultiPartPath> completePaths = this.GetCompletePaths(runway, false);
                if (completePaths == null || !completePaths.Any())
                    continue;

                foreach (ESIDSTARMultiPartPath path in completePaths)
                {
                    if (path == null || path.Points == null || !path.Points.Any())
                        continue;

                    SidStarWrapper sidWrapper = new SidStarWrapper(this, runway, path.LastPoint());
                    sidWrapper.IsLastPartManualTermination = this.IsLastPartManualTermination;
                    path2Points.Add(sidWrapper);
                }
            }
            return path2Points;
        }

        /// <summary>
        /// The common part is taken first, falling back to the first complete-arrival part. The
        /// runway transition is appended after it, so the arrival runs toward the runway. The
        /// common part is appended even if its path is empty; the runway transition only when it
        /// has points.
        /// </summary>
        private ESIDSTARMultiPartPath GetMultiArrivalPath(ESIDSTARPart runwayTrans)
        {
            ESIDSTARMultiPartPath path = new ESIDSTARMultiPartPath();

            ESIDSTARPart commonPart = this.SIDSTARParts.FirstOrDefault(part => part.Transition == ESIDSTARPart.TransitionType.ArrivalCommonPart);

            if (commonPart == null)
            {
                if (this.SIDSTARParts.Any(s => s.Transition == ESIDSTARPart.TransitionType.CompleteArrivalProcedure))
                {
                    commonPart = this.SIDSTARParts.First(s => s.Transition == ESIDSTARPart.TransitionType.CompleteArrivalProcedure);
                }
            }

            if (commonPart != null)
            {
                path.AddPath(commonPart.Path);
            }
            if (runwayTrans != null && runwayTrans.Path.Any())
            {
                path.AddPath(runwayTrans.Path);
            }

            return path;
        }
        /// <summary>
        /// Mirror of the arrival builder with the order reversed. The runway transition comes
        /// first, because a departure starts at the runway, and the common part, or a
        /// complete-departure part, comes second.
        /// </summary>
        private ESIDSTARMultiPartPath GetMultiDeparturePath(ESIDSTARPart runwayTrans)
        {
            ESIDSTARMultiPartPath path = new ESIDSTARMultiPartPath();

            ESIDSTARPart commonPart = this.SIDSTARParts.FirstOrDefault(part => part.Transition == ESIDSTARPart.TransitionType.DepartureCommonPart);

            if (commonPart == null && this.SIDSTARParts.Any(s => s.Transition == ESIDSTARPart.TransitionType.CompleteDepartureProcedure))
            {
                commonPart = this.SIDSTARParts.First(s => s.Transition == ESIDSTARPart.TransitionType.CompleteDepartureProcedure);
            }

            if (runwayTrans != null && runwayTrans.Path.Any())
                path.AddPath(runwayTrans.Path);

            if (commonPart != null)
                path.AddPath(commonPart.Path);
            return path;
        }

        /// <summary>
        /// Collects complete paths for every connected runway. Runways already cached are reused,
        /// so a runway listed twice contributes its paths twice.
        /// </summary>
        public List<ESIDSTARMultiPartPath> AllPaths()
        {
            List<ESIDSTARMultiPartPath> multiPaths = new List<ESIDSTARMultiPartPath>();
            foreach (var runway in RunwayConnections)
            {
                // GetCompletePaths already stores the list under this key; the indexer then
                // overwrites it with the same list instead of throwing as Add would.
                if (!this.m_allPaths.ContainsKey(runway))
                    this.m_allPaths[runway] = this.GetCompletePaths(runway);

                multiPaths.AddRange(this.m_allPaths[runway]);
            }
            return multiPaths;
        }

        /// <summary>
        /// Returns the cached list itself, not a copy, when the missed approach is excluded and the
        /// runway is already cached. Requests that include the missed approach always rebuild and
        /// are never cached. Types outside the handled ones, such as MISAP, yield an empty list
        /// that is still cached.
        /// </summary>
        public List<ESIDSTARMultiPartPath> GetCompletePaths(IRunway runway, bool shouldIncludeMissedApproach = false)
        {
            if (!shouldIncludeMissedApproach && this.m_allPaths.ContainsKey(runway))
                return this.m_allPaths[runway];

            List<ESIDSTARMultiPartPath> paths = new List<ESIDSTARMultiPartPath>();
            // For multi types, the complete paths are the main path plus one path for each enroute
            // transition that has points.
            if (this.Type == SIDSTARType.MultiArrival || this.Type == SIDSTARType.MultiDeparture)
            {
                ESIDSTARMultiPartPath mainPath = this.GetMainPath(runway);
                // This is a deferred query over the live parts list, so it is evaluated again by
                // Any and by the foreach below.
                var enrouteParts = this.SIDSTARParts
                    .Where(s => s.Transition == ESIDSTARPart.TransitionType.ArrivalEnrouteTransition
                                || s.Transition == ESIDSTARPart.TransitionType.DepartureEnrouteTransition)
                .Where(t => this.IsUsableTransition(t));
                // IsTransitionMandatory returns true, so the bare main path is added only when no
                // usable enroute transition exists. For example, 3 enroute transitions with points
                // give 3 paths and none of them is the bare main path; with no transitions there
                // is 1 path.
                if (!this.IsTransitionMandatory() || !enrouteParts.Any())
                    paths.Add(mainPath);

                foreach (ESIDSTARPart part in enrouteParts)
                {
                    ESIDSTARMultiPartPath path = new ESIDSTARMultiPartPath();
                    // Arrivals put the enroute transition before the main path and departures
                    // after it, so each path runs in flight order.
                    if (this.Type == SIDSTARType.MultiArrival)
                    {
                        path.AddPath(part.Path);
                        path.AddPath(mainPath);
                    }
                    else if (this.Type == SIDSTARType.MultiDeparture)
                    {
                        path.AddPath(mainPath);
                        path.AddPath(part.Path);
                    }
                    paths.Add(path);
                }
            }
            else if (this.Type == SIDSTARType.SimpleArrival || this.Type == SIDSTARType.SimpleDeparture)
            {
                // Simple types use only the first part's path; First throws when there are no
                // parts.
                ESIDSTARMultiPartPath path = new ESIDSTARMultiPartPath();
                path.AddPath(this.SIDSTARParts.First().Path);
                paths.Add(path);
            }
            else if (this.Type == SIDSTARType.Approach)
            {
                IEnumerable<ESIDSTARMultiPartPath> approachPaths = this.GetCompleteApproachPaths(shouldIncludeMissedApproach);
                paths.AddRange(approachPaths);
            }

            try
            {
                foreach (var path in paths)
                {
                    foreach (var portion in path.Paths)
                    {
                        // Each index is compared with its successor after any removal. After
                        // RemoveAt(i + 1) the old i + 2 has moved to i + 1, so the index is
                        // stepped back to compare it as well.
                        for (int i = 0; i < portion.Points.Count - 1; i++)
                        {
                            // Double.Epsilon is the smallest positive double, so this only matches
                            // points whose coordinates are exactly equal. Example: A, B, B, B, C
                            // becomes A, B, C. At i = 1 the index 2 is removed and i steps back;
                            // then B is compared with the next B again and removed.
                            if ((Math.Abs(portion.Points[i].Position.Latitude - portion.Points[i + 1].Position.Latitude) < Double.Epsilon)
                                && (Math.Abs(portion.Points[i].Position.Longitude - portion.Points[i + 1].Position.Longitude) < Double.Epsilon))
                            {
                                portion.RemoveAt(i + 1);
                                i--;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is written to the console and rethrown with throw, which keeps the
                // original stack trace.
                Console.WriteLine(ex);
                throw;
            }

            // Only results without the missed approach are cached, matching the cache check at the
            // top of the method.
            if (shouldIncludeMissedApproach == false)
            {
                if(!this.m_allPaths.ContainsKey(runway)) // if already contains the key, omit -> can happen if multiple threads needs to go through this function at the same time
                    this.m_allPaths.Add(runway, paths);
            }

            return paths;
        }

        /// <summary>
        /// Builds approach paths for the selected approach kind. Unless the missed approach is
        /// requested, each point list is cut at the first runway-as-waypoint or missed-approach
        /// point, including it. For example, IF, FAF, MAP, MA1 becomes IF, FAF, MAP.
        /// </summary>
        private List<ESIDSTARMultiPartPath> GetCompleteApproachPaths(bool shouldIncludeMissedApproach)
        {
            if (this.Type != SIDSTARType.Approach)
                throw new Exception("This method can only be called on approach types");

            List<ESIDSTARMultiPartPath> paths = new List<ESIDSTARMultiPartPath>();
            IEnumerable<ESIDSTARPart> approachTransitionParts = this.GetApproachTransitionParts();
            IEnumerable<ESIDSTARPart> approachParts = this.GetApproachParts();
            // GetApproachParts returns null when the procedure has no part of the six approach
            // kinds, so null means there is no approach to build.
            if (approachParts == null)
                return paths;

            if (!approachParts.Any())
                return paths;

            // Entered only when approachTransitionMandatory returns false; as it stands that
            // method returns true.
            if (!this.approachTransitionMandatory())
            {
                List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

                foreach (ESIDSTARPoint point in approachParts.First().Path.Points)
                {
                    if (!shouldIncludeMissedApproach)
                    {
                        if (point.IsRunwayAsWaypoint || point.IsMissedApproachPoint)
                        {
                            points.Add(point);
                            break;
                        }
                    }

                    points.Add(point);
                }
                foreach (ESIDSTARPart part in approachParts)
                {
                    ESIDSTARPath path = new ESIDSTARPath(part, points);
                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { path });
                    paths.Add(multiPath);
                }
            }
            // With transitions present, each complete path is that transition followed by the
            // approach taken from the first approach part. For example, 2 transitions give 2
            // two-part paths that both hold the same approach path object.
            if (approachTransitionParts.Any())
            {
                ESIDSTARPart approachPart = approachParts.First();
                List<ESIDSTARPoint> approachPointsList = this.GetApproachPoints(approachPart, shouldIncludeMissedApproach);
                ESIDSTARPath approachMultiPath = new ESIDSTARPath(approachPart, approachPointsList);

                foreach (ESIDSTARPart transitionPart in approachTransitionParts)
                {
                    List<ESIDSTARPoint> transitionPointsList = this.GetApproachPoints(transitionPart, shouldIncludeMissedApproach);
                    ESIDSTARPath transitionPath = new ESIDSTARPath(transitionPart, transitionPointsList);

                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { transitionPath, approachMultiPath });
                    paths.Add(multiPath);
                }
            }
            else
            {
                // Without transitions, one path is built per approach part. Every one of them uses
                // the point list taken from the first approach part, paired with its own part.
                List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

                foreach (ESIDSTARPoint point in approachParts.First().Path.Points)
                {
                    if (!shouldIncludeMissedApproach)
                    {
                        if (point.IsRunwayAsWaypoint || point.IsMissedApproachPoint)
                        {
                            points.Add(point);
                            break;
                        }
                    }

                    points.Add(point);
                }
                foreach (ESIDSTARPart part in approachParts)
                {
                    ESIDSTARPath approachPath = new ESIDSTARPath(part, points);
                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { approachPath });
                    paths.Add(multiPath);
                }
            }
            return paths;
        }

        /// <summary>
        /// Returns a deferred query over the live parts list, so parts added later appear on the
        /// next enumeration.
        /// </summary>
        private IEnumerable<ESIDSTARPart> GetApproachTransitionParts()
        {
            if (this.SIDSTARParts == null)
                return new List<ESIDSTARPart>();
            else
                return this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.ApproachTransition);
        }
        /// <summary>
        /// Picks one approach kind by priority: ILS, then Localizer, then RNAV, then VOR/DME, then
        /// NDB, then VOR. The earliest kind present wins even if others exist. It returns null, not
        /// an empty sequence, when none exists, but an empty list when the parts list is null.
        /// </summary>
        private IEnumerable<ESIDSTARPart> GetApproachParts()
        {
            if (this.SIDSTARParts == null)
                return new List<ESIDSTARPart>();

            IEnumerable<ESIDSTARPart> ilsApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.ILSApproach);
            IEnumerable<ESIDSTARPart> rnavApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.RNAVApproach);
            IEnumerable<ESIDSTARPart> locApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.LocalizerApproach);
            IEnumerable<ESIDSTARPart> vordmeApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.VORDMEApproach);
            IEnumerable<ESIDSTARPart> ndbApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.NDBApproach);
            IEnumerable<ESIDSTARPart> vorApproachParts = this.SIDSTARParts.Where(s => s.Transition == ESIDSTARPart.TransitionType.VORApproach);

            IEnumerable<ESIDSTARPart> approachPart = null;
            if (ilsApproachParts.Any())
                approachPart = ilsApproachParts;
            else if (locApproachParts.Any())
                approachPart = locApproachParts;
            else if (rnavApproachParts.Any())
                approachPart = rnavApproachParts;
            else if (vordmeApproachParts.Any())
                approachPart = vordmeApproachParts;
            else if (ndbApproachParts.Any())
                approachPart = ndbApproachParts;
            else if (vorApproachParts.Any())
                approachPart = vorApproachParts;

            return approachPart;
        }
        /// <summary>
        /// Copies the part's points, stopping after the first runway-as-waypoint or missed-approach
        /// point unless the missed approach is requested. This also writes each visited point's
        /// ByAtcOnly flag, which changes the shared point objects. A null part or path gives an
        /// empty list.
        /// </summary>
        private List<ESIDSTARPoint> GetApproachPoints(ESIDSTARPart approachPart, bool shouldIncludeMissedApproach)
        {
            List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();
            if (approachPart != null && approachPart.Path != null && approachPart.Path.Any())
            {
                foreach (ESIDSTARPoint point in approachPart.Path.Points)
                {
                    // The flag is true when the part is flown by ATC only. Points after the break
                    // keep whatever value they had.
                    point.ByAtcOnly = (approachPart.ByATCOnly == ByATCType.ByATCOnly);
                    if (!shouldIncludeMissedApproach)
                    {
                        if (point.IsRunwayAsWaypoint || point.IsMissedApproachPoint)
                        {
                            points.Add(point);
                            break;
                        }
                    }

                    points.Add(point);
                }
            }
            return points;
        }

        /// <summary>
        /// Returns null, not an empty list, for non-approach types. Otherwise it keeps the cached
        /// complete paths that have a sub-path beginning at the given point and reshapes them with
        /// GetPathStartingAt.
        /// </summary>
        public List<ESIDSTARMultiPartPath> GetCompletePathsFromPartsStartingAt(IRunway runway, string starPointIdentifier)
        {
            List<ESIDSTARMultiPartPath> paths = new List<ESIDSTARMultiPartPath>();
            if (this.Type != SIDSTARType.Approach)
                return null;

            foreach (ESIDSTARMultiPartPath path in this.GetCompletePaths(runway))
            {
                if (path.Paths.Any(p => p.First().Identifier == starPointIdentifier))
                {
                    ESIDSTARMultiPartPath pathStartingAt = path.GetPathStartingAt(starPointIdentifier, true);

                    if (pathStartingAt != null)
                        paths.Add(pathStartingAt);
                }
            }
            return paths;
        }
        /// <summary>
        /// Returns null for non-approach types. Complete paths with no approach transition are
        /// dropped entirely instead of passed through, so the result holds only the approach
        /// portions of paths that had a transition.
        /// </summary>
        public List<ESIDSTARMultiPartPath> GetCompletePathsWithoutEnrouteTransitions(IRunway runway)
        {
            List<ESIDSTARMultiPartPath> paths = new List<ESIDSTARMultiPartPath>();
            if (this.Type != SIDSTARType.Approach)
                return null;

            foreach (ESIDSTARMultiPartPath path in this.GetCompletePaths(runway))
            {
                if (path.Paths.Any(p => p.Part.Transition == ESIDSTARPart.TransitionType.ApproachTransition))
                {
                    ESIDSTARMultiPartPath pathWithoutEnrouteTransition = this.GetPathWithoutEnrouteTransition(path);
                    if (pathWithoutEnrouteTransition != null)
                        paths.Add(pathWithoutEnrouteTransition);
                }
            }
            return paths;
        }
        /// <summary>
        /// Removes every approach-transition sub-path and keeps the rest in order. A path without
        /// transitions is returned as the same object, and a null path gives null.
        /// </summary>
        private ESIDSTARMultiPartPath GetPathWithoutEnrouteTransition(ESIDSTARMultiPartPath path)
        {
            ESIDSTARMultiPartPath newPath = new ESIDSTARMultiPartPath();

            if (path == null)
                return null;
            if (!path.Paths.Any(p => p.Part.Transition == ESIDSTARPart.TransitionType.ApproachTransition))
                return path;

            newPath.Paths = path.Paths
                                .Where(p => p.Part.Transition != ESIDSTARPart.TransitionType.ApproachTransition)
                                .ToList();

            return newPath;
        }

        /// <summary>
        /// True when the first point of any part's path has this identifier. Null parts and parts
        /// without points are skipped.
        /// </summary>
        public bool DoesAnyPartStartAtPoint(string pointIdentifier)
        {
            if (this.SIDSTARParts == null || !this.SIDSTARParts.Any())
                return false;

            foreach (ESIDSTARPart part in this.SIDSTARParts)
            {
                if (part != null && part.Path != null && part.Path.Any() && part.Path.First().Identifier == pointIdentifier)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns null when the point is not on the path. With an intermediate join, sub-paths are
        /// kept up to and including the first one containing the point. For example, [A, B, C] and
        /// [C, D, E] cut at D give [A, B, C] and [C, D]; cut at C they give only [A, B, C].
        /// </summary>
        private ESIDSTARMultiPartPath GetPathEndingAt(ESIDSTARMultiPartPath path, string sidPointIdentifier, bool allowIntermediateJoin = true)
        {
            ESIDSTARMultiPartPath newPath = new ESIDSTARMultiPartPath();

            if (path == null || !path.Points.Any(p => p.Identifier == sidPointIdentifier))
                return null;

            if (allowIntermediateJoin)
            {
                List<ESIDSTARPath> newPaths = new List<ESIDSTARPath>();
                foreach (ESIDSTARPath p in path.Paths)
                {
                    newPaths.Add(p);
                    if (p.Points.Any(pp => pp.Identifier == sidPointIdentifier))
                        break;
                }
                if (!newPaths.Any())
                    return null;

                // Only the last sub-path, the one that contains the point, is truncated at it.
                // The sub-paths before it are kept whole.
                newPath.Paths = newPaths.GetRange(0, newPaths.Count - 1);
                newPath.Paths.Add(GetPathEndingAt(newPaths.Last(), sidPointIdentifier));
            }
            else
            {
                // Without an intermediate join, only sub-paths that end exactly at the point are
                // kept, which can be several sub-paths or none.
                if (!path.Paths.Any(p => p.Last().Identifier == sidPointIdentifier))
                    return null;
                newPath.Paths = path.Paths.Where(p => p.Last().Identifier == sidPointIdentifier).ToList();
            }
            return newPath;
        }
        /// <summary>
        /// Copies points up to and including the first one with this identifier, or all points if
        /// none matches. The new path gets Part.Clone() instead of the original part.
        /// </summary>
        private ESIDSTARPath GetPathEndingAt(ESIDSTARPath path, string sidPointIdentifier)
        {
            List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

            foreach (ESIDSTARPoint point in path.Points)
            {
                points.Add(point);
                if (point.Identifier == sidPointIdentifier)
                    break;
            }

            return new ESIDSTARPath(path.Part.Clone(), points);
        }

        /// <summary>
        /// Builds approach paths much like GetCompleteApproachPaths but without cutting the point
        /// lists. It then keeps only the missed-approach portion: paths and sub-paths that
        /// IsMissedApproachPath rejects are removed, and leading points before the missed-approach
        /// point are dropped. Throws for non-approach types.
        /// </summary>
        public List<ESIDSTARMultiPartPath> GetMissedApproachPaths(IRunway runway)
        {
            if (this.Type != SIDSTARType.Approach)
                throw new Exception("This method can only be called on approach types");

            List<ESIDSTARMultiPartPath> paths = new List<ESIDSTARMultiPartPath>();
            IEnumerable<ESIDSTARPart> approachTransitionParts = this.GetApproachTransitionParts();
            IEnumerable<ESIDSTARPart> approachParts = this.GetApproachParts();
            if (approachParts == null)
                return paths;

            if (!approachParts.Any())
                return paths;

            if (!this.approachTransitionMandatory())
            {
                List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

                foreach (ESIDSTARPoint point in approachParts.First().Path.Points)
                {
                    if (point.IsRunwayAsWaypoint || point.IsMissedApproachPoint)
                    {
                        points.Add(point);
                        break;
                    }
                    points.Add(point);

                }
                foreach (ESIDSTARPart part in approachParts)
                {
                    ESIDSTARPath path = new ESIDSTARPath(part, points);
                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { path });
                    paths.Add(multiPath);
                }
            }
            // Each transition gets a one-part path that pairs the transition part with the first
            // approach part's points. That point list is empty when the transition itself has no
            // points.
            if (approachTransitionParts.Any())
            {
                foreach (ESIDSTARPart transitionPart in approachTransitionParts)
                {
                    List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

                    if (transitionPart.Path.Any())
                    {
                        foreach (ESIDSTARPoint point in approachParts.First().Path.Points)
                        {
                            points.Add(point);
                        }
                    }

                    ESIDSTARPath approachPath = new ESIDSTARPath(transitionPart, points);
                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { approachPath });
                    paths.Add(multiPath);
                }
            }
            else
            {
                List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();

                foreach (ESIDSTARPoint point in approachParts.First().Path.Points)
                {
                    points.Add(point);
                }
                foreach (ESIDSTARPart part in approachParts)
                {
                    ESIDSTARPath approachPath = new ESIDSTARPath(part, points);
                    ESIDSTARMultiPartPath multiPath = new ESIDSTARMultiPartPath(new List<ESIDSTARPath>() { approachPath });
                    paths.Add(multiPath);
                }
            }

            // Indices of multi-part paths that contain no missed-approach sub-path are collected
            // first, then removed.
            int counter = 0;
            List<int> indexRemover = new List<int>();

            foreach (ESIDSTARMultiPartPath multiPartPath in paths)
            {
                if (!multiPartPath.Paths.Any(p => p.IsMissedApproachPath()))
                {
                    indexRemover.Add(counter);
                }

                counter++;
            }

            // Removing from the highest index down keeps the lower indices valid. For example, [0,
            // 2] is removed as 2 and then 0.
            indexRemover.Reverse();

            foreach (int index in indexRemover)
            {
                paths.RemoveAt(index);
            }

            foreach (ESIDSTARMultiPartPath multiPartPath in paths)
            {
                indexRemover = new List<int>();
                counter = 0;
                foreach (ESIDSTARPath subPath in multiPartPath.Paths)
                {
                    if (!subPath.IsMissedApproachPath())
                    {
                        indexRemover.Add(counter);
                    }

                    counter++;
                }

                foreach (int index in indexRemover)
                {
                    multiPartPath.Paths.RemoveAt(index);
                }
                // Counts the points before the first runway-as-waypoint or missed-approach point.
                // For example, IF, FAF, MAP, MA1 gives 2, so MAP and MA1 remain. With no such
                // point the count covers every point.
                int toBeRemovedCount = 0;
                foreach (ESIDSTARPoint p in multiPartPath.Points)
                {
                    if (p.IsRunwayAsWaypoint) break;
                    if (p.IsMissedApproachPoint) break;
                    toBeRemovedCount++;
                }

                multiPartPath.RemoveRange(0, toBeRemovedCount);
            }

            foreach (ESIDSTARMultiPartPath multiPath in paths)
            {
                foreach (var portion in multiPath.Paths)
                {
                    for (int i = 0; i < portion.Points.Count - 1; i++)
                    {
                        // Drops the next point when its latitude and longitude exactly equal the
                        // current one.
                        if ((Math.Abs(portion.Points[i].Position.Latitude - portion.Points[i + 1].Position.Latitude) < Double.Epsilon)
                            && (Math.Abs(portion.Points[i].Position.Longitude - portion.Points[i + 1].Position.Longitude) < Double.Epsilon))
                        {
                            portion.RemoveAt(i + 1);
                        }
                    }
                }
            }

            return paths;
        }
        /// <summary>
        /// For arrivals and approaches, the first point of every part with points; for departures,
        /// the last point. This covers all parts, not just enroute transitions, and MISAP yields an
        /// empty list.
        /// </summary>
        public IEnumerable<ESIDSTARPoint> EnroutePoints
        {
            get
            {
                List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();
                if (this.Type == SIDSTARType.MultiArrival || this.Type == SIDSTARType.SimpleArrival || this.Type == SIDSTARType.Approach)
                {
                    points.AddRange(this.SIDSTARParts
                                        .Where(s => s.Path != null && s.Path.Any())
                                        .Select(s => s.Path.First()));
                }
                else if (this.Type == SIDSTARType.MultiDeparture || this.Type == SIDSTARType.SimpleDeparture)
                {
                    points.AddRange(this.SIDSTARParts
                                        .Where(s => s.Path != null && s.Path.Any())
                                        .Select(s => s.Path.Last()));
                }
                return points;
            }
        }
        /// <summary>
        /// Returns a constant, so the optional-transition branches in the approach builders are not
        /// entered.
        /// </summary>
        private bool approachTransitionMandatory()
        {
            return true;
        }
        /// <summary>
        /// Returns a constant, so GetCompletePaths adds the bare main path only when no usable
        /// enroute transition exists.
        /// </summary>
        private bool IsTransitionMandatory()
        {
            return true;
        }
        /// <summary>
        /// A transition is usable only when its path exists and has at least one point.
        /// </summary>
        private bool IsUsableTransition(ESIDSTARPart transition)
        {
            if (transition.Path == null)
                return false;
            if (!transition.Path.Any())
                return false;

            return true;
        }
        /// <summary>
        /// For approaches, a path whose first point matches the enroute point by both Identifier
        /// and Id is measured directly. Otherwise the first complete path containing the point
        /// decides the result: measured whole when it starts (STAR) or ends (SID) there, or cut to
        /// that point through GetSpecificPath. With no match the default-constructed length is
        /// returned.
        /// </summary>
        public ASLength Distance(IRunway runway, IPoint enroutePoint, bool shouldIncludeMissedApproach = false)
        {
            ASLength length = new ASLength();
            List<ESIDSTARMultiPartPath> paths = this.GetCompletePaths(runway, shouldIncludeMissedApproach);

            //If the SID/STAR is an approach and it has more than one transitions, the path should be matched to its 
            //approach transition if any.
            if (this.Type == SIDSTARType.Approach && enroutePoint != null && paths.Any(path => path.FirstPoint().Identifier == enroutePoint.Identifier && path.FirstPoint().Id == enroutePoint.Id))
            {
                ESIDSTARMultiPartPath specificPath = paths.First(path => path.FirstPoint().Identifier == enroutePoint.Identifier && path.FirstPoint().Id == enroutePoint.Id);
                return this.CalculateLength(specificPath, runway);
            }

            foreach (ESIDSTARMultiPartPath path in paths)
            {
                if (this.SimpleType == SIDOrSTAR.STAR)
                {
                    if (path.FirstPoint().Identifier == enroutePoint.Identifier)
                        return this.CalculateLength(path, runway);
                    if (!path.Points.Any(p => p.Identifier == enroutePoint.Identifier))
                        continue;
                    ESIDSTARMultiPartPath specificPath = this.GetSpecificPath(runway, enroutePoint);
                    return this.CalculateLength(specificPath, runway);
                }
                else if (this.SimpleType == SIDOrSTAR.SID)
                {
                    // For a SID, an empty path ends the search at once with zero, even if later
                    // paths would match.
                    if (!path.Points.Any())
                        return ASLength.Zero;
                    if (path.LastPoint().Identifier == enroutePoint.Identifier)
                        return this.CalculateLength(path, runway);
                    if (path.Points.Any(p => p.Identifier == enroutePoint.Identifier))
                    {
                        ESIDSTARMultiPartPath specificPath = this.GetSpecificPath(runway, enroutePoint);
                        return this.CalculateLength(specificPath, runway);
                    }
                }
            }
            return length;
        }
        /// <summary>
        /// Sums the distances between consecutive points, then adds the leg to the runway position
        /// unless the runway is null or the flag is off. A STAR measures from its last point and a
        /// SID from its first point. Example: legs of 5 and 7 plus a runway leg of 3 give 15,
        /// wrapped as nautical miles.
        /// </summary>
        public ASLength CalculateLength(ESIDSTARMultiPartPath path, IRunway runway, bool shouldAddRunwayConnectionLength = true, bool shouldIncludeMissedApproach = false)
        {
            double dist = 0;
            for (int i = 0; i < path.Points.Count() - 1; i++)
            {
                dist += path.Points[i].Position.CalcDistanceTo(path.Points[i + 1].Position, false);
            }
            if (runway == null || !shouldAddRunwayConnectionLength)
                return ASLength.Create<NauticalMile>(dist);

            if (this.SimpleType == SIDOrSTAR.STAR && path.Points.Any())
            {
                dist += path.LastPoint().Position.CalcDistanceTo(runway.Position, false);
            }
            else if (this.SimpleType == SIDOrSTAR.SID && path.Any())
            {
                dist += path.FirstPoint().Position.CalcDistanceTo(runway.Position, false);
            }

            return ASLength.Create<NauticalMile>(dist);
        }
        /// <summary>
        /// Uses the same matching rules as Distance. For a STAR the path is cut to start at the
        /// enroute point with GetPathStartingAt; for a SID it is cut to end there with
        /// GetPathEndingAt, allowing an intermediate join. A path with no sub-paths is returned as
        /// it is, and an empty path is returned when nothing matches.
        /// </summary>
        internal ESIDSTARMultiPartPath GetSpecificPath(IRunway runway, IPoint enroutePoint)
        {
            List<ESIDSTARMultiPartPath> paths = this.GetCompletePaths(runway);
            if (this.Type == SIDSTARType.Approach && enroutePoint != null && paths.Any(path => path.FirstPoint().Identifier == enroutePoint.Identifier && path.FirstPoint().Id == enroutePoint.Id))
            {
                return paths.First(path => path.FirstPoint().Identifier == enroutePoint.Identifier && path.FirstPoint().Id == enroutePoint.Id);
            }
            foreach (ESIDSTARMultiPartPath path in paths)
            {
                if (this.SimpleType == SIDOrSTAR.STAR)
                {
                    if (!path.Paths.Any())
                        return path;
                    if (path.Paths.First().First().Identifier == enroutePoint.Identifier)
                        return path;
                    if (!path.Points.Any(p => p.Identifier == enroutePoint.Identifier))
                        continue;
                    return path.GetPathStartingAt(enroutePoint.Identifier, true);
                }
                else if (this.SimpleType == SIDOrSTAR.SID)
                {
                    if (!path.Paths.Any())
                        return path;
                    if (path.Paths.Last().Last().Identifier == enroutePoint.Identifier)
                        return path;
                    if (path.Points.Any(p => p.Identifier == enroutePoint.Identifier))
                    {
                        return this.GetPathEndingAt(path, enroutePoint.Identifier);
                    }
                }
            }
            return new ESIDSTARMultiPartPath();
        }
        /// <summary>
        /// Returns the first missed-approach path whose last sub-path ends at the enroute point, or
        /// an empty path when none does.
        /// </summary>
        internal ESIDSTARMultiPartPath GetSpecificMissedApproachPath(IRunway runway, IPoint enroutePoint)
        {
            List<ESIDSTARMultiPartPath> paths = this.GetMissedApproachPaths(runway);

            foreach (ESIDSTARMultiPartPath path in paths)
            {
                if (path.Paths.Last().Last().Identifier == enroutePoint.Identifier)
                    return path;
            }
            return new ESIDSTARMultiPartPath();
        }
        /// <summary>
        /// MemberwiseClone is shallow: the copy keeps the same Id and shares the parts list and
        /// path cache with the original, so adding a part to one affects both.
        /// </summary>
        public ESIDSTAR Clone()
        {
            return (ESIDSTAR)MemberwiseClone();
        }

        /// <summary>
        /// Returns the first part with this id, or null when none matches or there are no parts.
        /// </summary>
        public ESIDSTARPart GetSidStarPartById(int partId)
        {
            if (this.SIDSTARParts == null || !this.SIDSTARParts.Any())
                return null;

            return this.SIDSTARParts.FirstOrDefault(p => p.Id == partId);
        }
        /// <summary>
        /// Throws for non-approach types; false when the first part added has no points, even if
        /// its type is approach transition.
        /// </summary>
        public bool IsFirstPartApproachTransition()
        {
            if (this.Type != SIDSTARType.Approach)
                throw new Exception("This method can only be used on Approach types!");

            ESIDSTARPart part = this.SIDSTARParts.FirstOrDefault();
            if (part == null || part.Path == null || !part.Path.Any())
                return false;

            return part.Transition == ESIDSTARPart.TransitionType.ApproachTransition;
        }

        /// <summary>
        /// Returns a deferred query of parts that contain at least one missed-approach point;
        /// throws for non-approach types.
        /// </summary>
        public IEnumerable<ESIDSTARPart> GetMissedApproachParts()
        {
            if (this.Type != SIDSTARType.Approach)
                throw new Exception("This method can only be used on Approach types!");

            return this.SIDSTARParts
                        .Where(p => p.Path.Points
                                            .Any(point => point.IsMissedApproachPoint));
        }

        /// <summary>
        /// Like DoesAnyPartStartAtPoint, but a null or empty identifier gives false and null first
        /// points are skipped.
        /// </summary>
        public bool HasPartsStartingAt(string pointIdentifier)
        {
            if (this.SIDSTARParts == null || !this.SIDSTARParts.Any() || string.IsNullOrEmpty(pointIdentifier))
                return false;
            return this.SIDSTARParts.Any(p => p.Path != null && p.Path.Any() && p.Path.First() != null && p.Path.First().Identifier == pointIdentifier);
        }
        /// <summary>
        /// True when any part's path ends at this point identifier; a null or empty identifier
        /// gives false.
        /// </summary>
        public bool HasPartsEndingAt(string pointIdentifier)
        {
            if (this.SIDSTARParts == null || !this.SIDSTARParts.Any() || string.IsNullOrEmpty(pointIdentifier))
                return false;
            return this.SIDSTARParts.Any(p => p.Path != null && p.Path.Any() && p.Path.Last() != null && p.Path.Last().Identifier == pointIdentifier);
        }

        /// <summary>
        /// Reads the flag from the last part in added order, or false when there are no parts.
        /// </summary>
        public bool IsLastPartManualTermination
        {
            get
            {
                if (this.SIDSTARParts == null || !this.SIDSTARParts.Any())
                    return false;

                return this.SIDSTARParts.Last().IsLastLegManualTermination;
            }
        }
        /// <summary>
        /// Removes parts with a null or empty path, except the common part of a multi departure,
        /// which is kept even when empty. Null entries are kept. Removals are collected first
        /// because changing a List inside its own foreach throws InvalidOperationException. The
        /// path cache is not cleared.
        /// </summary>
        public void RemovePartsWithNoPoints()
        {
            if (this.SIDSTARParts == null || !this.SIDSTARParts.Any())
                return;

            List<ESIDSTARPart> removableParts = new List<ESIDSTARPart>();
            foreach (ESIDSTARPart part in this.SIDSTARParts)
            {
                if (part != null && (part.Path == null || !part.Path.Any()))
                    if (this.Type != SIDSTARType.MultiDeparture || part.Transition != ESIDSTARPart.TransitionType.DepartureCommonPart)
                    {
                        removableParts.Add(part);
                    }
            }
            foreach (ESIDSTARPart part in removableParts)
            {
                this.SIDSTARParts.Remove(part);
            }
        }
        #endregion
    }
}
