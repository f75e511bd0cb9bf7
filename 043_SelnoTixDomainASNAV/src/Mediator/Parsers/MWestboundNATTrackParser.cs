/*
 * Turns the text of a westbound NAT track message into an EWestboundNatTrackPublication.
 * ParseMessageParts from the base class splits the text into message parts. The first part's
 * header supplies the validity window and the flight level range. The tracks of every part are
 * gathered, in part order, into one collection. Debug text that the base class writes reaches this
 * class's logger through WriteDebugInfoToLog.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;


namespace SelnoTix.Domain.ASNAV.Mediator.Parsers
{
    /// <summary>
    /// Class to parse West bound NAT track messages
    /// </summary>
    public class MWestboundNATTrackParser : MNATTrackParserBase
    {

        #region Private Members

        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MWestboundNATTrackParser));

        #endregion Private Members

        #region Construction

        /// <summary>
        /// Initialize an object
        /// </summary>
        /// <param name="dateTime">Date and time to use for valid from, valid to and creation date of the track publication</param>
        public MWestboundNATTrackParser(DateTime dateTime) : base(dateTime)
        {

        }

        #endregion Construction

        #region Public Methods

        /// <summary>
        /// Parses the given message content
        /// </summary>
        /// <param name="fileContent">Message content</param>
        /// <returns>Track publication</returns>
        public EWestboundNatTrackPublication ParseFileContent(string fileContent)
        {
            string tmpFileContent = fileContent;
            List<ENATTrackMessagePart> messageParts;

            // A false result and an empty list both end parsing with an exception, so the header
            // lookup below always has a first part.
            if (!ParseMessageParts(tmpFileContent, out messageParts))
            {
                throw new Exception("Error parsing Messageparts");
            }

            if (messageParts.Count <= 0)
            {
                throw new Exception("Error parsing Messageparts - PartList contains no elements");
            }

            // Only the first part's header is used; headers of later parts are ignored.
            ENATTrackMessageHeader header = messageParts[0].Header;

           
            EOrganizedTrackCollection tracks = new EOrganizedTrackCollection();
            foreach (ENATTrackMessagePart messagePart in messageParts)
            {
                // A part without a track list adds nothing, but gathering continues with the next
                // part.
                if (messagePart.Tracks != null)
                {
                    tracks.AddRange(messagePart.Tracks);
                }
            }
            
            // Number on the new message identifier is not set here, so it keeps int's default of
            // zero.
            return new EWestboundNatTrackPublication()
                       {
                           OrganizedTrackMessageIdentifier = new EOrganizedTrackMessageIdentifier()
                                                                 {
                                                                     ValidFrom = header.Validity.ValidFrom, 
                                                                     ValidTo = header.Validity.ValidTo, 
                                                                     Name = "Westbound NAT Tracks"
                                                                 },
                           MinimumFlightlevel = header.FLSLine.MinimumLevel,
                           MaximumFlightlevel = header.FLSLine.MaximumLevel,
                           Tracks = tracks
                       };
        }

        /// <summary>
        /// Routes the base parser's debug text to this class's logger at Debug level.
        /// </summary>
        protected override void WriteDebugInfoToLog(string logText)
        {
            s_Log.Debug(logText);
        }


        #endregion Public Methods

        

    }
}
