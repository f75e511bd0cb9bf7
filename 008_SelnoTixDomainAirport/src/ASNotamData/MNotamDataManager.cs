using System.Text;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace ASNotamData.Mediator
{
    /// <summary>
    /// The NOTAM data manager that the airport domain and FlightPlanning ask for the NOTAMs of airports. It asks the back-end's
    /// airport NOTAM call (of the EROPS alternates service) with the user's credentials.
    /// </summary>
    public class MNotamDataManager
    {
        private static readonly MNotamDataManager s_Instance = new MNotamDataManager();

        private MNotamDataManager() { }

        public static MNotamDataManager Instance
        {
            get { return s_Instance; }
        }

        /// <summary>The NOTAM text of the airports, each airport's under a line with its code when a header is asked for.</summary>
        public string GetNonFlightAirfieldNotams(IUser user, string[] airportICAOCodes, bool includeHeader)
        {
            var notams = new StringBuilder();
            using (IEROPSAltsSpecifierService service = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
            {
                foreach (string airportICAOCode in airportICAOCodes)
                {
                    if (includeHeader)
                        notams.AppendLine(airportICAOCode);
                    notams.AppendLine(service.LoadNOTAMsForAptICAO(airportICAOCode, user));
                }
            }
            return notams.ToString();
        }
    }
}
