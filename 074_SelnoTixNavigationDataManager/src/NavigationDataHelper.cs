/*
 * Looks up airports and airways in NavRepo and converts the matching entities into the legacy
 * clsAPT, clsAirWay and clsMapItem types. Airport lookups match on the identifier string and
 * convert through ConvertToApt. Airway lookups filter NavRepo.Airways by identifier and then by a
 * contained point, an entry/exit pair or an Id, and some of them drop TACAN routes through
 * IsTacanRoute. Identifier and point lookups build results with ConvertToClsAirway followed by
 * SetCDRStatus(..., true), while the entry/exit lookups pass the chosen entity and both point
 * identifiers to GetAWY. Most lookups return null when nothing matches, and the list-returning
 * ones return an empty list.
 */
using SelnoTix.NavigationDatabase.Route;
using System;
using System.Collections.Generic;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System.Linq;
using SelnoTix.NavigationDataManager.ExtensionMethods;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
        private Dictionary<int, string> pointAirwayCollection;

        #region Constants

        private const double AusotsLonRef = 125.0;
        private const double AusotsLatRef = -20;
        private const string AllString = "ALL";

        #endregion

        /// <summary>
        /// The length check runs first, so an identifier that is not four characters long returns
        /// false without scanning NavRepo.Airports. A null id throws on id.Length.
        /// </summary>
        private bool IsAirport(string id)
        {
            return (id.Length == 4) && NavRepo.Airports.Any(a => a.Identifier == id);
        }

        /// <summary>
        ///     Find an airport
        /// </summary>
        /// <param name="id">Identifier of the airport</param>
        public clsAPT FindApt(string id)
        {
            // A miss returns null instead of being converted. FindAirport's SingleOrDefault rules
            // also apply here.
            EAirport foundAirport = FindAirport(id);
            if (foundAirport == null)
                return null;
            return ConvertToApt(foundAirport);
        }

        public EAirport FindAirport(string id)
        {
            // SingleOrDefault returns null when nothing matches, but throws
            // InvalidOperationException if two airports share the identifier.
            return NavRepo.Airports.SingleOrDefault(a => a.Identifier == id);
        }

        public static clsAPT ConvertToApt(EAirport airport)
        {
            // Elevation and longest runway length are narrowed to short. The runway length is then
            // multiplied by 100 as an int, so a LongestRunwayLength of 95 is passed to clsAPT as
            // 9500.
            var elev = (short) airport.AirportElevation;
            var len = (short) airport.LongestRunwayLength;
            var id = airport.Identifier;
            var iata = airport.IATA;
            // Math.Round rounds half to even by default, so a variation of 2.5 becomes 2 and 3.5
            // becomes 4.
            var variation = (int) Math.Round(airport.MagneticVariation);
            return new clsAPT(id, airport.Position.Latitude, airport.Position.Longitude, variation, airport.Name, elev,
                len*100, iata, airport.FIR, airport.IFR, airport.AirportOfEntry);
        }

        public string GetAirwaysFromPointId(int pointId)
        {
            return NavRepo.GetAirwaysFromPointId(pointId);
        }

        /// <summary>
        ///     Find the airway segment
        /// </summary>
        /// <param name="id">Identifier of the airway</param>
        public clsMapItem FindAWYItem(string id, int flightlevel, bool useTacanRoutes)
        {
            // This delegates to the identifier-only FindAirway, so duplicate entities are merged
            // there. A null result passes straight through instead of being wrapped.
            clsAirWay foundAirway = FindAirway(id, flightlevel, useTacanRoutes);
            if (foundAirway == null)
            {
                return null;
            }


            return new clsMapItem(foundAirway);
        }

        /// <summary>
        ///     Find the airway segment
        /// </summary>
        /// <param name="id">Identifier of the airway</param>
        /// <param name="fromPt">Airway entry point</param>
        /// <param name="toPt">Airway exit point</param>
        public clsMapItem FindAWYItem(string id, string fromPt, string toPt, int flightlevel, bool useTacanRoutes)
        {
            // The entry/exit matching is done by FindAWY, and its null result passes through
            // unchanged.
            clsAirWay foundAirway = FindAWY(id, fromPt, toPt, flightlevel, useTacanRoutes);
            if (foundAirway == null)
                return null;
            return new clsMapItem(foundAirway);
        }


        public clsAirWay FindAirway(string airwayIdentifier, int flightlevel, bool useTacanRoutes)
        {
            // When useTacanRoutes is false, airways that IsTacanRoute reports as TACAN are
            // dropped. When it is true, every airway with the identifier is kept.
            List<EAirway> airways = NavRepo.Airways.Where(a => (a.Identifier == airwayIdentifier) && (useTacanRoutes || !IsTacanRoute(a.Identifier))).ToList();
            EAirway foundAirway = null;
            // If several entities share the identifier, they go to TryMergeAirways and its result
            // stands for the airway. With one match no merge happens, and with zero matches
            // FirstOrDefault yields null.
            if (airways.Count() > 1)
            {
                foundAirway = TryMergeAirways(airways);
            }
            else
                foundAirway = airways.FirstOrDefault();

            if (foundAirway == null)
            {
                return null;
            }
            var retAirway = ConvertToClsAirway(foundAirway);
            // The status is applied after conversion, so the caller receives the clsAirWay with
            // SetCDRStatus already run.
            SetCDRStatus(retAirway, true);
            return retAirway;
        }

        public clsAirWay FindAirwayById(int id)
        {
            // Only the first entity with this Id is converted, and any others sharing the Id are
            // ignored. No TACAN filtering applies here.
            var matchingAirways = NavRepo.Airways.Where(a => a.Id == id).ToList();
            if (!matchingAirways.Any())
            {
                return null;
            }

            var retAirway = ConvertToClsAirway(matchingAirways.First());
            SetCDRStatus(retAirway, true);
            return retAirway;
        }

        public clsAirWay FindAWY(string id, string fromPt, string toPt, int flightlevel, bool useTacanRoutes)
        {
            // first get the airways
            List<EAirway> airways = NavRepo.Airways.Where(a =>
                                                          a.Identifier == id && 
                                                          (a.Segments.Any(s => s.MatchesPointIdentifier(fromPt)) ||
                                                              a.Segments.Any(s => s.MatchesPointIdentifier(toPt)))).ToList();

            // The candidates are airways with the identifier that contain at least one of the two
            // endpoints. If none contain either endpoint, the method stops here and never reaches
            // the second, identifier-only search.
            if (!airways.Any())
            {
                return null;
            }

            // The preferred match is the first candidate, in repository order, that contains both
            // fromPt and toPt.
            EAirway foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s.MatchesPointIdentifier(fromPt)) &&
                                                              a.Segments.Any(s => s.MatchesPointIdentifier(toPt)));

            // This retry only runs when there are several candidates. It skips null segments, and
            // any exception is logged with its full text at debug level and then rethrown
            // unchanged.
            if (foundAirway == null && airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPt)))
                                                              && a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(toPt))));

                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat(
                        "Error occurred finding airway after merge: {0}", e.ToString());
                    throw;
                }
                
            }

            if (foundAirway != null)
            {
                // GetAWY receives the whole entity together with both point identifiers.
                return GetAWY(foundAirway, fromPt, toPt);
            }

            // The second pass takes every airway with the identifier, with neither the endpoint
            // filter nor the TACAN filter.
            airways = NavRepo.Airways.Where(a => a.Identifier == id).ToList();

            if (!airways.Any())
                return null;

            // A lone airway must contain both points or the method returns null. For example, an
            // airway that holds fromPt but not toPt ends the search here.
            if (airways.Count == 1)
            {
                foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPt)))
                                                          && a.Segments.Any(s => (s!= null && s.MatchesPointIdentifier(toPt))));

                if (foundAirway == null)
                    return null;
            }

            // With several airways, the first one containing both points wins, checked with the
            // null-segment guard and the same log-and-rethrow handling.
            if (airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPt)))
                                                              && a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(toPt))));

                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat(
                        "Error occurred finding airway after merge: {0}", e.ToString());
                    throw;
                }
            }

            if (foundAirway != null)
            {
                return GetAWY(foundAirway, fromPt, toPt);
            }

            // This is reached only when several airways share the identifier and none contains
            // both points.
            return null;
        }

        public List<clsAirWay> FindAirwaysWithPoint(string airwayIdentifier, string pointIdentifier, int flightlevel,
            bool useTacanRoutes)
        {
            var retVal = new List<clsAirWay>();

            // A null or empty argument returns the empty list rather than null, so callers can
            // iterate the result without a null check.
            if (string.IsNullOrEmpty(airwayIdentifier) || string.IsNullOrEmpty(pointIdentifier)) return retVal;

            // Every entity that matches the identifier and has a segment matching the point is
            // returned separately, with no merging. For example, two entities of the same airway
            // that both hold the point give a two-element list.
            var airways = NavRepo.Airways.Where(a =>
                (a.Identifier == airwayIdentifier) && a.Segments.Any(s => s.MatchesPointIdentifier(pointIdentifier)) &&
                (useTacanRoutes || !IsTacanRoute(a.Identifier))).ToList();

            if (!airways.Any()) return retVal;

            foreach (var airway in airways)
            {
                var cAirway = ConvertToClsAirway(airway);
                SetCDRStatus(cAirway, true);
                retVal.Add(cAirway);
            }

            return retVal;
        }

        public List<clsAirWay> FindAirwaysWithPoint(string airwayIdentifier, IPoint point, int flightlevel,
            bool useTacanRoutes)
        {
            var retVal = new List<clsAirWay>();

            // The flow is the same as the string overload, except that segments are matched
            // against an IPoint through MatchesPoint instead of by identifier.
            if (string.IsNullOrEmpty(airwayIdentifier) || point == null) return retVal;

            var airways = NavRepo.Airways.Where(a =>
                (a.Identifier == airwayIdentifier) && a.Segments.Any(s => s.MatchesPoint(point)) &&
                (useTacanRoutes || !IsTacanRoute(a.Identifier))).ToList();

            if (!airways.Any()) return retVal;

            foreach (var airway in airways)
            {
                var cAirway = ConvertToClsAirway(airway);
                SetCDRStatus(cAirway, true);
                retVal.Add(cAirway);
            }

            return retVal;
        }

        /// <summary>
        /// Find airway - provide from and to point identifiers
        /// </summary>
        public clsAirWay FindAirway(string airwayIdentifier, string fromPointIdentifier, string toPointIdentifier, int flightlevel, bool useTacanRoutes)
        {

            // Unlike FindAWY, a null or empty argument returns null before NavRepo is queried. The
            // rest of the method repeats FindAWY's two-pass search.
            if (string.IsNullOrEmpty(airwayIdentifier) || string.IsNullOrEmpty(fromPointIdentifier) ||
                string.IsNullOrEmpty(toPointIdentifier)) return null;

            // first get the airways
            List<EAirway> airways = NavRepo.Airways.Where(a =>
                                                          a.Identifier == airwayIdentifier &&
                                                          (a.Segments.Any(s => s.MatchesPointIdentifier(fromPointIdentifier)) ||
                                                              a.Segments.Any(s => s.MatchesPointIdentifier(toPointIdentifier)))).ToList();

            if (!airways.Any())
            {
                return null;
            }

            // As in FindAWY, the first candidate holding both identifiers is preferred.
            EAirway foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s.MatchesPointIdentifier(fromPointIdentifier)) &&
                                                              a.Segments.Any(s => s.MatchesPointIdentifier(toPointIdentifier)));

            // This retry skips null segments, and any exception is logged at debug level and then
            // rethrown.
            if (foundAirway == null && airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPointIdentifier)))
                                                              && a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(toPointIdentifier))));

                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat(
                        "Error occurred finding airway after merge: {0}", e.ToString());
                    throw;
                }

            }

            if (foundAirway != null)
            {
                return GetAWY(foundAirway, fromPointIdentifier, toPointIdentifier);
            }

            // The second pass takes every airway with the identifier, without the endpoint filter.
            airways = NavRepo.Airways.Where(a => a.Identifier == airwayIdentifier).ToList();

            if (!airways.Any())
                return null;

            // A single airway that lacks either point ends the search with null.
            if (airways.Count == 1)
            {
                foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPointIdentifier)))
                                                          && a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(toPointIdentifier))));

                if (foundAirway == null)
                    return null;
            }

            // With several airways, the first one containing both points is chosen, or null if
            // none of them qualifies.
            if (airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(fromPointIdentifier)))
                                                              && a.Segments.Any(s => (s != null && s.MatchesPointIdentifier(toPointIdentifier))));

                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat(
                        "Error occurred finding airway after merge: {0}", e.ToString());
                    throw;
                }
            }

            if (foundAirway != null)
            {
                return GetAWY(foundAirway, fromPointIdentifier, toPointIdentifier);
            }

            return null;
        }
    }
}
