using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Implements the IEATCOhterInfo interface. This class is connected to a EAircraftATCInfo instance related
    /// to a particular EAircraft object.
    /// </summary>
    public class EATCOtherInfo : IEATCOtherInfo
    {
        /// <summary>
        /// A string defined by ICAO and should hold the information to use.
        /// </summary>
        public string Title
        {
            // Both values are stored as given, with no checks; null is allowed.
            get;
            set;
        }

        /// <summary>
        /// A string containing the information. Can for example be more data for title value
        /// </summary>
        public string Information
        {
            get;
            set;
        }
    }
}
