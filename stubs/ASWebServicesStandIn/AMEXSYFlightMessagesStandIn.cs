// Stand-in back-end (see Program.cs): the AMEXSY flight-plan message service, as far as Fastrouting's
// flight list (093) reads it: the messages of a flight, from data/amexsymessages.txt
// ("fplId;message text" per line, oldest first) for a known user.
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class AMEXSYStandIn : IAMEXSY
    {
        private readonly DataFiles m_Data;

        public AMEXSYStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public FPLMessage[] GetMsgsForFlight(string userName, string password, string accountId, int fplId)
        {
            if (m_Data.User(userName, password) == null)
                throw new FaultException("Unknown user name or wrong password.");
            return m_Data.Rows("amexsymessages").Where(r => r[0] == fplId.ToString())
                         .Select(r => new FPLMessage { Text = string.Join(";", r.Skip(1)) }).ToArray();
        }
    }
}
