/*
 * Turns a North Atlantic track message into parts, each with its header, validity and tracks.
 * ParseMessageParts upper-cases the text and cuts it at each "(NAT-". parsePart reads a part's
 * first two lines, then walks the rest, holding the open track until a line ending in "-" closes
 * it. toDate fits the year-less dates to the constructor's date, and parts that cannot be read are
 * logged and dropped.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASNAV.Mediator.Parsers
{
    /// <summary>
    /// Reads the parts of a North Atlantic track message. Each part starts with
    /// "(NAT-n/m TRACKS FLS 310/390 INCLUSIVE" and its validity line "FEB 13/1130Z TO FEB 13/1900Z";
    /// each track is a letter with its route ("A 59/20 60/30 DARUB"), followed by its level lines
    /// ("EAST LVLS ...", "WEST LVLS ...") and connecting routes ("EUR RTS ...", "NAR ..."), and ends
    /// with "-". The message names no year: it is taken from the date given to the parser.
    /// </summary>
    public abstract class MNATTrackParserBase
    {
        /// <summary>
        /// Unanchored; "NAT-1/3 TRACKS FLS 310/390" gives 1, 3, 310 and 390, and each level needs
        /// exactly three digits.
        /// </summary>
        private static readonly Regex s_HeaderLine = new Regex(@"NAT-(\d+)/(\d+)\s+TRACKS\s+FLS\s+(\d{3})/(\d{3})");
        /// <summary>
        /// Groups one to four give the start's month, day, hour and minute, and five to eight the
        /// end's: "FEB 13/1130Z" gives FEB, 13, 11 and 30.
        /// </summary>
        private static readonly Regex s_ValidityLine = new Regex(@"([A-Z]{3})\s+(\d{1,2})/(\d{2})(\d{2})Z\s+TO\s+([A-Z]{3})\s+(\d{1,2})/(\d{2})(\d{2})Z");
        /// <summary>
        /// One letter then whitespace, so lines such as "EAST LVLS 320" or "EUR RTS" never match.
        /// </summary>
        private static readonly Regex s_TrackLine = new Regex(@"^([A-Z])\s+(\S.*)$");
        private static readonly Regex s_LatLon = new Regex(@"^(\d{2})(\d{2})?/(\d{2,3})$");

        private readonly DateTime m_DateTime;

        protected MNATTrackParserBase(DateTime dateTime)
        {
            m_DateTime = dateTime;
        }

        protected abstract void WriteDebugInfoToLog(string logText);

        /// <summary>
        /// False when no part of the message has a readable header.
        /// </summary>
        protected bool ParseMessageParts(string fileContent, out List<ENATTrackMessagePart> messageParts)
        {
            // Assigned before any check, so on false callers get an empty list, not null.
            messageParts = new List<ENATTrackMessagePart>();
            if (string.IsNullOrEmpty(fileContent))
            {
                WriteDebugInfoToLog("NAT track message is empty");
                return false;
            }

            // Upper-casing first means every later match sees capitals; element zero is the text
            // before the first marker and is skipped.
            string[] parts = fileContent.ToUpperInvariant().Split(new[] { "(NAT-" }, StringSplitOptions.None);
            foreach (string part in parts.Skip(1))
            {
                ENATTrackMessagePart messagePart = parsePart("NAT-" + part);
                if (messagePart != null)
                {
                    messageParts.Add(messagePart);
                }
            }
            return messageParts.Count > 0;
        }

        private ENATTrackMessagePart parsePart(string text)
        {
            // Splitting on both CR and LF and dropping blank lines makes the header and validity
            // always lines zero and one.
            string[] lines = text.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.Trim()).Where(l => l.Length > 0).ToArray();
            Match header = lines.Length > 1 ? s_HeaderLine.Match(lines[0]) : Match.Empty;
            Match validity = lines.Length > 1 ? s_ValidityLine.Match(lines[1]) : Match.Empty;
            if (!header.Success || !validity.Success)
            {
                WriteDebugInfoToLog("NAT track message part without header: " + (lines.Length > 0 ? lines[0] : ""));
                return null;
            }

            var messageHeader = new ENATTrackMessageHeader();
            messageHeader.PartNumber = int.Parse(header.Groups[1].Value);
            messageHeader.PartCount = int.Parse(header.Groups[2].Value);
            messageHeader.FLSLine.MinimumLevel = int.Parse(header.Groups[3].Value);
            messageHeader.FLSLine.MaximumLevel = int.Parse(header.Groups[4].Value);
            messageHeader.Validity.ValidFrom = toDate(validity.Groups[1].Value, validity.Groups[2].Value, validity.Groups[3].Value, validity.Groups[4].Value);
            messageHeader.Validity.ValidTo = toDate(validity.Groups[5].Value, validity.Groups[6].Value, validity.Groups[7].Value, validity.Groups[8].Value);
            // With a parser date of 15 July 2023, "DEC 31/2300Z TO JAN 01/0700Z" yields 2023-12-31
            // and 2023-01-01, so the end moves to 2024-01-01.
            if (messageHeader.Validity.ValidTo < messageHeader.Validity.ValidFrom)
            {
                // Valid across the turn of the year.
                messageHeader.Validity.ValidTo = messageHeader.Validity.ValidTo.AddYears(1);
            }

            var tracks = new List<EOrganizedTrack>();
            // Null while no track is open; then only a track line counts and other lines are
            // skipped.
            EOrganizedTrack track = null;
            foreach (string line in lines.Skip(2))
            {
                // Strips any trailing mix of "-" and ")", so "DARUB-" leaves "DARUB".
                string content = line.TrimEnd('-', ')').Trim();
                Match trackLine = s_TrackLine.Match(content);
                if (track == null)
                {
                    if (trackLine.Success)
                    {
                        track = newTrack(trackLine.Groups[1].Value, trackLine.Groups[2].Value);
                        tracks.Add(track);
                    }
                }
                else if (content.StartsWith("EAST LVLS"))
                {
                    track.LevelDefinitions.Add(levels(new ENATTrackEastboundLevelDefinition(), "EAST LVLS", content));
                }
                else if (content.StartsWith("WEST LVLS"))
                {
                    track.LevelDefinitions.Add(levels(new ENATTrackWestboundLevelDefinition(), "WEST LVLS", content));
                }
                else if (content.Length > 0)
                {
                    // Any other non-empty line of an open track is kept as a connecting route, a
                    // track line too, so a new track starts only after "-" closes this one.
                    track.ConnectingRouteDefinitions.Add(new EOrganizedTrackConnectingRouteDefinition() { Definition = content });
                }

                // Tested on the raw line, so "A 59/20 DARUB-" opens and closes a track at once,
                // while a line ending in "-)" closes nothing.
                if (line.EndsWith("-"))
                {
                    track = null;
                }
            }
            WriteDebugInfoToLog(string.Format("NAT track message part {0}/{1}: {2} tracks", messageHeader.PartNumber, messageHeader.PartCount, tracks.Count));
            return new ENATTrackMessagePart() { Header = messageHeader, Tracks = tracks };
        }

        /// <summary>
        /// Each space-separated token becomes a point named by itself, with a position only when it
        /// is a latitude/longitude; the level and route lists start empty for parsePart to fill.
        /// </summary>
        private static EOrganizedTrack newTrack(string letter, string route)
        {
            var points = new EOrganizedTrackRoutePointCollection();
            foreach (string token in route.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                points.Add(new EOrganizedTrackRoutePoint() { Name = token, Position = position(token) });
            }
            return new EOrganizedTrack()
            {
                Identifier = new EOrganizedTrackIdentifier() { Name = letter },
                TrackDefinition = letter + " " + route,
                Route = new EOrganizedTrackRoute() { Definition = route, RoutePointCollection = points },
                LevelDefinitions = new List<IEOrganizedTrackLevelDefinition>(),
                ConnectingRouteDefinitions = new List<IEOrganizedTrackConnectingRouteDefinition>()
            };
        }

        /// <summary>
        /// "59/20" is 59N 20W, "5640/20" is 56°40'N 20W; a named fix has no position here.
        /// </summary>
        private static ISphericalCoordinate position(string token)
        {
            Match latLon = s_LatLon.Match(token);
            if (!latLon.Success)
            {
                return null;
            }
            // "5640/20" gives 56 + 40/60 ≈ 56.667.
            double latitude = int.Parse(latLon.Groups[1].Value) + (latLon.Groups[2].Success ? int.Parse(latLon.Groups[2].Value) / 60.0 : 0);
            // The longitude digits are negated: "20" becomes -20 for 20W.
            return new ASSphereCoord2D(latitude, -int.Parse(latLon.Groups[3].Value));
        }

        /// <summary>
        /// The rest of the line after the name becomes Definition, and Levels keeps its all-digit
        /// tokens: "EAST LVLS 320 340 NIL" gives [320, 340].
        /// </summary>
        private static EOrganizedTrackLevelDefinition levels(EOrganizedTrackLevelDefinition definition, string name, string line)
        {
            definition.Name = name;
            definition.Definition = line.Substring(name.Length).Trim();
            definition.Levels = definition.Definition.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                .Where(l => l.All(char.IsDigit)).Select(int.Parse).ToList();
            return definition;
        }

        /// <summary>
        /// The month and day of the message in the year of the parser's date, or the year next to it
        /// when that is nearer.
        /// </summary>
        private DateTime toDate(string month, string day, string hour, string minute)
        {
            int monthNumber = DateTime.ParseExact(month, "MMM", CultureInfo.InvariantCulture).Month;
            int year = m_DateTime.Year;
            // A month more than six months from the parser's month shifts the year: with January
            // 2024, "DEC" falls in 2023; with December 2023, "JAN" falls in 2024.
            if (monthNumber - m_DateTime.Month > 6)
            {
                year--;
            }
            else if (m_DateTime.Month - monthNumber > 6)
            {
                year++;
            }
            // A day the month lacks, such as FEB 30, throws ArgumentOutOfRangeException.
            return new DateTime(year, monthNumber, int.Parse(day), int.Parse(hour), int.Parse(minute), 0, DateTimeKind.Utc);
        }
    }
}
