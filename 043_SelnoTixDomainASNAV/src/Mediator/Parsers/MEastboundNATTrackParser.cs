/*
 * Turns the text of an eastbound track message into one publication. The base class's
 * ParseMessageParts splits the text into parts, and the tracks from all parts are merged into one
 * collection. Validity and the flight-level bounds come from the first part's header alone.
 * Parsing failure, or success with no parts, throws a plain Exception.
 */
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Mediator.Parsers
{
    public class MEastboundNATTrackParser : MNATTrackParserBase
    {
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MEastboundNATTrackParser));

        public MEastboundNATTrackParser(DateTime dateTime)
            : base(dateTime)
        {
        }

        public EEastboundNatTrackPublication ParseFileContent(string fileContent)
        {
            string fileParts = fileContent;

            List<ENATTrackMessagePart> parsedParts;
            // Success is reported through the bool return value, and the parts come back through
            // the out list.
            var result = ParseMessageParts(fileParts, out parsedParts);

            if (result == false)
            {
                throw new Exception("Error parsing Messageparts");
            }

            if (parsedParts.Count <= 0)
            {
                throw new Exception("Error parsing Messageparts - PartList contains no elements");
            }

            // Headers of later parts are not read, so the first part decides validity and levels
            // for the whole publication.
            ENATTrackMessageHeader firstMessageHeader = parsedParts[0].Header;
            EOrganizedTrackCollection tracks = new EOrganizedTrackCollection();
            foreach (ENATTrackMessagePart messagePart in parsedParts)
            {
                // Parts with null Tracks are skipped, so the merged collection can be empty even
                // though parsing succeeded.
                if (messagePart.Tracks != null)
                {
                    tracks.AddRange(messagePart.Tracks);
                }
            }

            return new EEastboundNatTrackPublication()
            {
                OrganizedTrackMessageIdentifier = new EOrganizedTrackMessageIdentifier()
                {
                    ValidFrom = firstMessageHeader.Validity.ValidFrom,
                    ValidTo = firstMessageHeader.Validity.ValidTo,
                    Name = "Eastbound NAT Tracks"
                },
                MinimumFlightlevel = firstMessageHeader.FLSLine.MinimumLevel,
                MaximumFlightlevel = firstMessageHeader.FLSLine.MaximumLevel,
                Tracks = tracks
            };
        }

        /// <summary>
        /// Overrides the base hook so that debug text goes to this class's logger.
        /// </summary>
        protected override void WriteDebugInfoToLog(string logText)
        {
            s_Log.Debug(logText);
        }
    }
}
