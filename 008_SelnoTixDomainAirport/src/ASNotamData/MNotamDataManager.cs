using System;
using ASInterfaces.UserInterfaces;

namespace ASNotamData.Mediator
{
    /// <summary>
    /// The NOTAM data manager that 008 and 112 ask for the NOTAMs of airports. The NOTAM service
    /// behind it is not part of the suite and has no stand-in, so a request stops here with that reason.
    /// </summary>
    public class MNotamDataManager
    {
        private static readonly MNotamDataManager s_Instance = new MNotamDataManager();

        private MNotamDataManager() { }

        public static MNotamDataManager Instance
        {
            get { return s_Instance; }
        }

        /// <summary>The NOTAM text of the airports, leaving out flight-related NOTAMs.</summary>
        public string GetNonFlightAirfieldNotams(IUser user, string[] airportICAOCodes, bool includeHeader)
        {
            throw new NotSupportedException("The NOTAM service is not available here: no NOTAMs for " + string.Join(", ", airportICAOCodes));
        }
    }
}
