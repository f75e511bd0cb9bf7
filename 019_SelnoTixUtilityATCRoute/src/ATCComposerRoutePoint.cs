/*
 * Holds one point of a composed ATC route as plain strings and renders it as a single text line.
 * Every property starts non-null, and speed and altitude get fixed defaults, so the rendered
 * speed-altitude pair is never blank.
 */
namespace SelnoTix.Utility.ATCRoute
{
    public class ATCComposerRoutePoint : IATCComposerRoutePoint
    {
        public string Identifier { get; set; }
        public string ConnectionToNext { get; set; }
        public string Altitude { get; set; }
        public string Speed { get; set; }
        public string FlightRule { get; set; }
        public string StayInfo { get; set; }

        /// <summary>
        /// Default values for speed and alt.. Otherwise empty strings
        /// </summary>
        public ATCComposerRoutePoint()
        {
            Identifier = "";
            ConnectionToNext = "";
            Altitude = "A000"; 
            Speed = "N0000";
            FlightRule = "";
            StayInfo = "";
        }

        public override string ToString()
        {
            string s2 = string.IsNullOrEmpty(StayInfo) ? string.Empty : ", STAY=" + StayInfo;
            string s3 = string.IsNullOrEmpty(FlightRule) ? string.Empty : ", " + FlightRule;
            // Stay info and flight rule are appended only when non-empty, each after a comma. For
            // example, Identifier "ABC" with the other defaults gives "ABC/N0000A000 ", keeping
            // the trailing space even when ConnectionToNext is empty.
            return Identifier + "/" + Speed + Altitude + " " + ConnectionToNext + s2 + s3;
        }
    }
}
