// Stand-in back-end (see Program.cs): the control panel, crew briefing user, customer code
// (licence: always refuses) and token (sign-in: plain) services.
using System;
using System.Collections.Concurrent;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using SelnoTix.Foundation.ASWebServices.ControlPanelServiceReference;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference;
using SelnoTix.Foundation.ASWebServices.TokenServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ControlPanelStandIn : IControlPanel
    {
        private readonly DataFiles m_Data;

        public ControlPanelStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public string TestConnect() => "Connected " + DateTime.UtcNow.ToString("o");

        public bool ValidateUserCredentials(string userName, string password) => m_Data.User(userName, password) != null;

        public string ValidatePassword(string userName, string password) => m_Data.User(userName, password)?[2] ?? string.Empty;

        public DataSet GetGroupInfo(string userName, string password)
        {
            // One row for the user's group: the remote name of its group file and the
            // comma-separated wildcards of the files it takes and leaves out.
            string group = KnownUser(userName, password)[7];
            var table = new DataTable("GroupInfo");
            table.Columns.Add("GroupFileName");
            table.Columns.Add("SelectionWildCards");
            table.Columns.Add("ExclusionWildCards");
            foreach (var row in m_Data.Rows("groups").Where(r => r[0] == group))
                table.Rows.Add(row[1], row[2], row[3]);

            var dataSet = new DataSet(group);
            dataSet.Tables.Add(table);
            return dataSet;
        }

        public void SpeciaUpload_UploadDocumentPart(string id, string chunk, bool firstPart, bool lastPart)
        {
            string part = m_Data.RecordPath("upload_" + Path.GetFileName(id) + ".part");
            if (firstPart)
                File.Delete(part);
            else if (!File.Exists(part))
                throw new FaultException("No upload " + id + " was started.");

            using (var stream = new FileStream(part, FileMode.Append))
            {
                byte[] bytes = Convert.FromBase64String(chunk);
                stream.Write(bytes, 0, bytes.Length);
            }

            if (lastPart)
                File.Copy(part, m_Data.RecordPath("upload_" + Path.GetFileName(id)), true);
        }

        public string GetAcuKwikLink(string userName, string password, string icaoCode) => Link("AcuKwik", userName, password, icaoCode);

        public string GetCrewBriefingFlightMenuLink(string userName, string password) => Link("CrewBriefingFlightMenu", userName, password, null);

        public string GetCrewBriefingExtraLink(string userName, string password) => Link("CrewBriefingExtra", userName, password, null);

        private string Link(string name, string userName, string password, string icaoCode)
        {
            string user = KnownUser(userName, password)[0];
            return m_Data.Value("links", name).Replace("{user}", Uri.EscapeDataString(user)).Replace("{icao}", Uri.EscapeDataString(icaoCode ?? string.Empty));
        }

        private string[] KnownUser(string userName, string password)
        {
            return m_Data.User(userName, password) ?? throw new FaultException("Unknown user name or wrong password.");
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class CrewBriefingUserStandIn : ICrewBriefingUser
    {
        private readonly DataFiles m_Data;

        public CrewBriefingUserStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public CBUser GetCBUser(string userName, string password)
        {
            string[] row = m_Data.User(userName, password);
            if (row == null)
                return null;

            return new CBUser
            {
                UserName = row[0],
                PPSName = row[2],
                UserFirstName = row[3],
                UserLastName = row[4],
                UserAdminRights = bool.Parse(row[5]),
                CompanySettingsAdminRights = bool.Parse(row[6])
            };
        }
    }

    /// <summary>
    /// The licence server: it issues no customer codes and refuses every request.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class CustomerCodeStandIn : ICustomerCode
    {
        public CustomerCodes GetCustomerCodes(string ppsName)
        {
            throw new FaultException("No customer codes for '" + ppsName + "': the licence server stand-in refuses every request.");
        }
    }

    /// <summary>
    /// The sign-in service: any named user gets a token, good for an hour. It keeps the tokens it
    /// issued, so that the web configurations API takes only those.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class TokenStandIn : IToken
    {
        private readonly ConcurrentDictionary<string, string> m_Issued = new ConcurrentDictionary<string, string>();

        public TokenResponse GetToken(string userName, string password)
        {
            if (string.IsNullOrEmpty(userName))
                return null;

            string token = Convert.ToBase64String(Encoding.UTF8.GetBytes(userName + ":" + Guid.NewGuid()));
            m_Issued[token] = userName;
            return new TokenResponse { AccessToken = token, ExpiresIn = 3600 };
        }

        /// <summary>
        /// The user the token was issued to, or null for a token this service never issued.
        /// </summary>
        public string UserOf(string token) => m_Issued.TryGetValue(token, out string userName) ? userName : null;
    }
}
