/*
 * Maps parsed PACOTS track objects from the utility parser's namespace into the domain's own
 * PacotsTrack entities. ConvertPacotsTracks loops over the input and hands each track to
 * ConvertPacotsTrack, which builds the result from separate helpers for the body text, main route,
 * identifier, post-route info and validity. The helpers share no state. When a source part is
 * null, each helper returns an empty domain object rather than null, so a converted track's Route,
 * Identifier, PostRouteInfo and Validity are never null. Route items become EPoint values that
 * carry only a latitude, a longitude and the item's identifier.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.OceanicTrackParser.Entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.Domain.OceanicTrackParser.Converter
{
    public class PacotsConverter
    {
        /// <summary>
        /// Null or empty input yields an empty list rather than null. Null tracks are dropped, so
        /// the result can be shorter than the input while keeping the input order of the rest.
        /// </summary>
        public static IEnumerable<PacotsTrack> ConvertPacotsTracks(List<Utility.OceanicTrackParser.PACOTS.Entities.PacotsTrack> pacotsTracks)
        {
            var result = new List<PacotsTrack>();

            if (pacotsTracks == null || !pacotsTracks.Any())
            {
                return result;
            }

            foreach (var pacotsTrack in pacotsTracks)
            {
                var track = ConvertPacotsTrack(pacotsTrack);
                if (track != null)
                {
                    result.Add(track);
                }
            }

            return result;
        }

        /// <summary>
        /// IsValid and ValidationText are copied unchanged from the parsed track, so no validation
        /// is repeated during conversion.
        /// </summary>
        private static PacotsTrack ConvertPacotsTrack(Utility.OceanicTrackParser.PACOTS.Entities.PacotsTrack pacotsTrack)
        {
            if (pacotsTrack == null)
            {
                return null;
            }

            var track = new PacotsTrack
            {
                Body = FormatPacotsBody(pacotsTrack.Body),
                Route = ConvertRoute(pacotsTrack.Route),
                Identifier = ConvertIdentifier(pacotsTrack.Identifier),
                PostRouteInfo = ConvertPostRouteInfo(pacotsTrack.PostRouteInfo),
                Validity = ConvertValidity(pacotsTrack.Validity),
                IsValid = pacotsTrack.IsValid,
                ValidationText = pacotsTrack.ValidationText
            };

            return track;
        }

        private static string FormatPacotsBody(string pacotsTrackBody)
        {
            if (string.IsNullOrEmpty(pacotsTrackBody))
            {
                return string.Empty;
            }

            // The platform newline is replaced before lone "\n", so a "\r\n" pair becomes a single
            // space on platforms where that pair is the newline. A lone "\r" is not replaced by
            // any of these steps.
            var formattedPacotsBody = pacotsTrackBody.Replace(System.Environment.NewLine, " ");
            formattedPacotsBody = formattedPacotsBody.Replace("\n", " ");
            formattedPacotsBody = formattedPacotsBody.Replace("\t", " ");
            formattedPacotsBody = formattedPacotsBody.RemoveExcessSpaces();

            // The body is made to open with a parenthesis, so "TRACK A ..." becomes "(TRACK A
            // ...", and a body already starting with "(" is left as is. Null or empty input
            // returned earlier as an empty string, with no parenthesis added.
            if (!formattedPacotsBody.StartsWith("("))
            {
                formattedPacotsBody = "(" + formattedPacotsBody;
            }

            return formattedPacotsBody;
        }

        private static TrackValidity ConvertValidity(Utility.OceanicTrackParser.General.TrackValidity pacotsTrackValidity)
        {
            var result = new TrackValidity();

            if (pacotsTrackValidity == null)
            {
                return result;
            }

            result.ValidFrom = pacotsTrackValidity.ValidFrom;
            result.ValidTo = pacotsTrackValidity.ValidTo;

            return result;
        }

        private static PostRouteInfo ConvertPostRouteInfo(Utility.OceanicTrackParser.General.PostRouteInfo pacotsTrackPostRouteInfo)
        {
            var result = new PostRouteInfo();

            if (pacotsTrackPostRouteInfo == null)
            {
                return result;
            }

            // Remarks come from the source's GetRemarks. Routes fall back to an empty list when
            // AdditionalRoutes is null or empty.
            result.Remarks = pacotsTrackPostRouteInfo.GetRemarks();
            result.Routes = ConvertAdditionalRoutes(pacotsTrackPostRouteInfo.AdditionalRoutes);

            return result;
        }

        /// <summary>
        /// Null routes are skipped, and the result keeps the input order of the others.
        /// </summary>
        private static List<PacotsRoute> ConvertAdditionalRoutes(List<Utility.OceanicTrackParser.PACOTS.Entities.PacotsRoute> additionalRoutes)
        {
            var result = new List<PacotsRoute>();

            if (additionalRoutes == null || !additionalRoutes.Any())
            {
                return result;
            }

            foreach (var additionalRoute in additionalRoutes)
            {
                if (additionalRoute == null)
                {
                    continue;
                }

                var convertedAdditionalRoute = ConvertAdditionalRoute(additionalRoute);

                if (convertedAdditionalRoute != null)
                {
                    result.Add(convertedAdditionalRoute);
                }
            }

            return result;
        }

        private static PacotsRoute ConvertAdditionalRoute(Utility.OceanicTrackParser.PACOTS.Entities.PacotsRoute additionalRoute)
        {
            if (additionalRoute == null)
            {
                return null;
            }

            var route = new PacotsRoute();
            route.RouteString = additionalRoute.RouteString;

            // A route with no items still yields a PacotsRoute rather than null, so the
            // caller keeps one entry for each non-null source route. Its RouteItems are left as
            // the constructor sets them.
            if (additionalRoute.RouteItems == null || !additionalRoute.RouteItems.Any())
            {
                return route;
            }

            route.RouteItems = ConvertRouteItems(additionalRoute.RouteItems);

            return route;
        }

        private static OrganizedTrackIdentifier ConvertIdentifier(Utility.OceanicTrackParser.Entities.OrganizedTrackIdentifier pacotsTrackIdentifier)
        {
            var result = new OrganizedTrackIdentifier();

            if (pacotsTrackIdentifier == null)
            {
                return result;
            }

            result.Identifier = pacotsTrackIdentifier.Identifier;
            result.Name = pacotsTrackIdentifier.Name;

            return result;
        }

        /// <summary>
        /// Unlike ConvertAdditionalRoute, this path always assigns RouteItems. A source with null
        /// or empty items gets the fresh empty list from ConvertRouteItems.
        /// </summary>
        private static PacotsRoute ConvertRoute(Utility.OceanicTrackParser.PACOTS.Entities.PacotsRoute pacotsTrackRoute)
        {
            var result = new PacotsRoute();

            if (pacotsTrackRoute == null)
            {
                return result;
            }

            result.RouteString = pacotsTrackRoute.RouteString;
            result.RouteItems = ConvertRouteItems(pacotsTrackRoute.RouteItems);

            return result;
        }

        private static List<PacotsRouteItem> ConvertRouteItems(List<Utility.OceanicTrackParser.PACOTS.Entities.PacotsRouteItem> routeItems)
        {
            // Null or empty input gives an empty list. Null items are skipped, so the output can
            // have fewer entries than the input.
            var result = new List<PacotsRouteItem>();

            if (routeItems == null || !routeItems.Any())
            {
                return result;
            }

            foreach (var routeItem in routeItems)
            {
                if (routeItem == null)
                {
                    continue;
                }

                // The point is built from -1, the item's latitude and longitude, and its
                // Identifier, with every other string argument empty. A non-null item must have a
                // non-null Position, since Position is read here without a check.
                var point = new EPoint(-1, routeItem.Position.Latitude, routeItem.Position.Longitude, string.Empty,
                    string.Empty, routeItem.Identifier, string.Empty, string.Empty, string.Empty, string.Empty);
                var convertedRouteItem = new PacotsRouteItem
                {
                    Point = point
                };

                result.Add(convertedRouteItem);
            }

            return result;
        }
    }
}
