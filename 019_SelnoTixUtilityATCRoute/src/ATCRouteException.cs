/*
 * Carries route-parsing errors as exceptions that pair a readable message with a numeric Code. The
 * codes are private constants grouped by thousands, one block per route element kind: SID,
 * waypoint, airway, STAR, DCT, flight rule, STAY, overall ATC input, syntax and user-defined
 * points. The constructor is private, so every instance comes from a static factory that binds one
 * fixed code to its message and formats any given identifiers into it. The factories return the
 * exception rather than throwing it, so callers write throw on the result.
 */
namespace SelnoTix.Utility.ATCRoute
{
    using System;

    public class ATCRouteException : Exception
    {
        /// <summary>
        /// Codes 1001 to 1004 cover SID placement and resolution. All the constants are private, so
        /// outside code sees only the integer through Code, and these numbers are how callers tell
        /// errors apart.
        /// </summary>
        const int SIDNotFirst = 1001;
        const int SIDMissingExit = 1002;
        const int SIDNextNotPoint = 1003;
        const int SIDEmptySID = 1004;

        /// <summary>
        /// Codes 2001 and 2002 produce identical message text, so only Code separates a plain
        /// waypoint lookup failure from an extended one.
        /// </summary>
        const int NAVPointNotFound = 2001;
        const int NAVExtendedPointNotFound = 2002;
        const int NAVAbsolutePointWrongFormat = 2003;

        /// <summary>
        /// Airway codes 3001 to 3004 cover an airway at either end of the route, an airway that
        /// does not join its neighbouring points, and a speed or level change placed on an airway.
        /// </summary>
        const int AWYAirwayAtEnd = 3001;
        const int AWYAirwayAtStart = 3002;
        const int AWYAirwayDoNotConnect = 3003;
        const int AWYSpeedandLevelChangeNotAllowed = 3004;

        const int STARATCCannotBeginWithStar = 4001;
        const int STARHasToBeAtEnd = 4002;
        const int STAREmptyStar = 4003;
        
        const int DCTCannotFollowDCT = 5001;
        const int DCTSpeedandLevelChangeNotAllowed = 5002;
        
        const int FRMustFollowPoint = 6001;
        const int FRSpeedandLevelChangeNotAllowed = 6002;
        const int FRRuleConflict = 6003;

        const int STAYATCCannotStartWithStay = 7001;
        const int STAYFormatNumberOfChars = 7002;
        const int STAYFormatExpectingDigit = 7003;
        const int STAYFormatExpectingSlash = 7004;
        const int STAYFormatExpectingTime = 7005;
        const int STAYMustFollowPointOrFR = 7006;
        const int STAYSpeedandLevelChangeNotAllowed = 7007;

        /// <summary>
        /// Codes 8001 to 8006 concern the request as a whole: missing departure, destination or
        /// route text, airports that cannot be resolved, and tokens that match no element kind.
        /// </summary>
        const int ATCNoDeparture = 8001;
        const int ATCNoDestination = 8002;
        const int ATCNoATCString = 8003;
        const int ATCDepartureNotFound = 8004;
        const int ATCDestinationNotFound = 8005;
        const int ATCUnknownElement = 8006;

        /// <summary>
        /// Codes 9001 to 9004 are pure syntax errors, raised for malformed speed and level change
        /// text and for a slash standing alone.
        /// </summary>
        const int SyntaxInvalidSpeedandLevelChange_invalidformat = 9001;
        const int SyntaxInvalidSpeedandLevelChange_speedonly = 9002;
        const int SyntaxInvalidSpeedandLevelChange_speed3digits = 9003;
        const int SyntaxInvalidLonelySlash = 9004;

        /// <summary>
        /// User-defined waypoint misses get their own block at 10001, even though their message
        /// differs from code 2001 only by its prefix.
        /// </summary>
        const int UserDefinedNAVPointNotFound = 10001;

        /// <summary>
        /// Set once by the constructor. The private setter keeps the value fixed after creation.
        /// </summary>
        public int Code { get; private set; }

        /// <summary>
        /// Private, so no code can be paired with an arbitrary message from outside. The text
        /// reaches Exception.Message through the base constructor.
        /// </summary>
        private ATCRouteException(int errorcode, string message)
            : base(message)
        {
            Code = errorcode;
        }


        public static ATCRouteException SIDExceptionNotFirst()
        {
            return new ATCRouteException(SIDNotFirst, "SID must be first in ATC string");
        }

        public static ATCRouteException SIDExceptionMissingExit()
        {
            return new ATCRouteException(SIDMissingExit, "Missing SID exit point");
        }

        /// <summary>
        /// Formats the offending token into the message. string.Format renders a null ident as an
        /// empty string instead of failing.
        /// </summary>
        public static ATCRouteException SIDExceptionNextNotPoint(string ident)
        {
            return new ATCRouteException(SIDNextNotPoint, string.Format("A SID must be followed by a point, {0} is not a point", ident));
        }

        public static ATCRouteException SIDExceptionEmptySID(string sid, string next)
        {
            return new ATCRouteException(SIDEmptySID, string.Format("Error resolving SID {0} connecting to {1}", sid, next));
        }

        public static ATCRouteException NAVPointExceptionPointNotFound(string ident)
        {
            return new ATCRouteException(NAVPointNotFound, string.Format("Waypoint {0} not found.", ident));
        }

        public static ATCRouteException UserDefinedNAVPointExceptionPointNotFound(string ident)
        {
            return new ATCRouteException(UserDefinedNAVPointNotFound, string.Format("User Defined Waypoint {0} not found.", ident));
        }

        public static ATCRouteException NAVPointExceptionExtendedPointNotFound(string ident)
        {
            return new ATCRouteException(NAVExtendedPointNotFound, string.Format("Waypoint {0} not found.", ident));
        }

        public static ATCRouteException NAVPointExceptionWrongAbsoluteFormat(string ident)
        {
            return new ATCRouteException(NAVAbsolutePointWrongFormat, string.Format("Wrong waypoint format {0}", ident));
        }

        public static ATCRouteException AWYExceptionAirwayAtEnd()
        {
            return new ATCRouteException(AWYAirwayAtEnd, "ATC cannot end with an airway");
        }

        public static ATCRouteException AWYExceptionAirwayAtStart()
        {
            return new ATCRouteException(AWYAirwayAtStart, "ATC cannot start with an airway");
        }

        /// <summary>
        /// Takes the airway plus the entry and exit points in that order. For example, ("A1", "P",
        /// "Q") gives "A1 does not connect P and Q".
        /// </summary>
        public static ATCRouteException AWYExceptionDoNotConnect(string airway, string entry, string exit)
        {
            return new ATCRouteException(
                AWYAirwayDoNotConnect, 
                string.Format("{0} does not connect {1} and {2}", airway, entry, exit));
        }

        public static ATCRouteException AWYExceptionSpeedandLevelChangeNotAllowed(string airway)
        {
            return new ATCRouteException(AWYSpeedandLevelChangeNotAllowed, string.Format("Speed and Level change not allowed on airway {0}", airway));
        }

        /// <summary>
        /// Uses code 4001, but its message text matches that of 4002, so the two cases can be told
        /// apart by Code alone.
        /// </summary>
        public static ATCRouteException STARExceptionATCCannotBeginWithSTAR()
        {
            return new ATCRouteException(STARATCCannotBeginWithStar, "A STAR must be last in ATC");
        }

        public static ATCRouteException STARExceptionSTARMustBeAtEnd()
        {
            return new ATCRouteException(STARHasToBeAtEnd, "A STAR must be last in ATC");
        }

        public static ATCRouteException STARExceptionEmptySTAR(string star, string prev)
        {
            return new ATCRouteException(STAREmptyStar, string.Format("Error resolving STAR {0} connecting from {1}", star, prev));
        }

        /// <summary>
        /// The DCT factories take no argument, so their messages cannot name the element involved.
        /// Codes 5001 and 5002 carry all the distinction.
        /// </summary>
        public static ATCRouteException DCTExceptionCannotFollowDCT()
        {
            return new ATCRouteException(DCTCannotFollowDCT, "DCT cannot follow DCT");
        }

        public static ATCRouteException DCTExceptionSpeedandLevelChangeNotAllowed()
        {
            return new ATCRouteException(DCTSpeedandLevelChangeNotAllowed, "Speed and Level change not allowed on DCT");
        }

        public static ATCRouteException FRExceptionMustFollowPoint()
        {
            return new ATCRouteException(FRMustFollowPoint, "Flight rule must follow a point");
        }

        public static ATCRouteException FRExceptionFRSpeedandLevelChangeNotAllowed()
        {
            return new ATCRouteException(FRSpeedandLevelChangeNotAllowed, "Speed and Level change not allowed on flight rule");
        }

        /// <summary>
        /// Raised when one point carries two conflicting flight rules. Its text is fixed and its
        /// code is 6003.
        /// </summary>
        public static ATCRouteException FRExceptionFRRuleConflict()
        {
            return new ATCRouteException(FRRuleConflict, "Using both VFR and IFR on same point is now allowed");
        }

        /// <summary>
        /// The STAY block, 7001 to 7007, separates placement errors from format errors. That lets a
        /// caller distinguish a misplaced STAY from a malformed one without parsing message text.
        /// </summary>
        public static ATCRouteException STAYExceptionATCCannotStartWithStay()
        {
            return new ATCRouteException(STAYATCCannotStartWithStay, "ATC cannot start with a STAY");
        }

        /// <summary>
        /// Format factories 7002 to 7005 each embed the raw token, so the message shows exactly
        /// what was rejected. Their texts describe a ten-character token, a digit after STAY, a
        /// slash, and a time after the slash.
        /// </summary>
        public static ATCRouteException STAYExceptionFormatNumberOfChars(string ident)
        {
            return new ATCRouteException(STAYFormatNumberOfChars, string.Format("Incorrect STAY format, {0}. Expecting 10 characters.", ident));
        }

        public static ATCRouteException STAYExceptionFormatExpectingDigit(string ident)
        {
            return new ATCRouteException(STAYFormatExpectingDigit, string.Format("Incorrect STAY format, {0}. Expecting digit after STAY.", ident));
        }

        public static ATCRouteException STAYExceptionFormatExpectingSlash(string ident)
        {
            return new ATCRouteException(STAYFormatExpectingSlash, string.Format("Incorrect STAY format, {0}. Expecting /", ident));
        }

        public static ATCRouteException STAYExceptionFormatExpectingTime(string ident)
        {
            return new ATCRouteException(STAYFormatExpectingTime, string.Format("Incorrect STAY format, {0}. Expecting time after /.", ident));
        }

        /// <summary>
        /// The ident here is the element found before the STAY, not the STAY itself. The message
        /// reports what the STAY wrongly followed.
        /// </summary>
        public static ATCRouteException STAYExceptionStayMustFollowPointOrFR(string ident)
        {
            return new ATCRouteException(STAYMustFollowPointOrFR, string.Format("STAY has to follow a point or flight rule, {0} is not a point or a flight rule.", ident));
        }

        public static ATCRouteException STAYExceptionSpeedandLevelChangeNotAllowed()
        {
            return new ATCRouteException(STAYSpeedandLevelChangeNotAllowed, "Speed and Level change not allowed on STAY");
        }

        /// <summary>
        /// The first three ATC factories report absent input and take no argument. Codes 8004 and
        /// 8005 instead name the airport identifier that could not be resolved.
        /// </summary>
        public static ATCRouteException ATCExceptionNoDeparture()
        {
            return new ATCRouteException(ATCNoDeparture, "Departure is required");
        }

        public static ATCRouteException ATCExceptionNoDestination()
        {
            return new ATCRouteException(ATCNoDestination, "Destination is required");
        }

        public static ATCRouteException ATCExceptionNoATCString()
        {
            return new ATCRouteException(ATCNoATCString, "ATC route is required");
        }

        public static ATCRouteException ATCExceptionDepartureNotFound(string dep)
        {
            return new ATCRouteException(ATCDepartureNotFound, string.Format("Departure airport {0} not found", dep));
        }

        public static ATCRouteException ATCExceptionDestinationNotFound(string dest)
        {
            return new ATCRouteException(ATCDestinationNotFound, string.Format("Destination airport {0} not found", dest));
        }

        public static ATCRouteException ATCExceptionUnknownElement(string ident)
        {
            return new ATCRouteException(ATCUnknownElement, string.Format("Unknown element {0}", ident));
        }

        /// <summary>
        /// Speed and level syntax errors 9001 to 9003 name the element that carried the change. The
        /// DCT, flight-rule and STAY variants (5002, 6002, 7007) take no identifier at all.
        /// </summary>
        public static ATCRouteException SyntaxExceptionInvalidSpeedandLevelChangeInvalidFormat(string ident)
        {
            return new ATCRouteException(SyntaxInvalidSpeedandLevelChange_invalidformat, string.Format("Invalid format of speed and flight level change on element {0}", ident));
        }

        public static ATCRouteException SyntaxExceptionInvalidSpeedandLevelChangeSpeedOnly(string ident)
        {
            return new ATCRouteException(SyntaxInvalidSpeedandLevelChange_speedonly, string.Format("A Speed change must include flight level on element {0}", ident));
        }
        
        public static ATCRouteException SyntaxExceptionInvalidSpeedandLevelChangeSpeed3Digits(string ident)
        {
            return new ATCRouteException(SyntaxInvalidSpeedandLevelChange_speed3digits, string.Format("A Speed change requires 4 digits on element {0}", ident));
        }

        /// <summary>
        /// Takes no identifier, so the message cannot say which slash failed. Only the fixed text
        /// and code 9004 are available to the caller.
        /// </summary>
        public static ATCRouteException SyntaxExceptionInvalidLonelySlash()
        {
            return new ATCRouteException(SyntaxInvalidLonelySlash, string.Format("Syntax error near '/' "));
        }
    }
}
