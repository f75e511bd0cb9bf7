/*
 * Control panel wrapper over one ControlPanelClient: each method forwards to the client and
 * returns its reply. Some calls take an IUser and send user.UserName.UserName with its password,
 * while others take name and password as plain strings. Only the document-part upload runs on the
 * thread pool; the rest block the caller.
 */
using System.Data;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.ControlPanelServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Pass-through to the control panel client; a user is sent as its user name and password.
    /// </summary>
    public class ControlPanelService : WebServiceClientOwner<ControlPanelClient>, IControlPanelService
    {
        public ControlPanelService(ControlPanelClient client) : base(client)
        {
        }

        /// <summary>
        /// The address the client was built with, as text.
        /// </summary>
        public string ControlPanelServiceEndpoint => Client.Endpoint.Address.ToString();

        public string TestConnect() => Client.TestConnect();

        public bool ValidateUserCredentials(IUser user) => Client.ValidateUserCredentials(user.UserName.UserName, user.Password);

        public string ValidatePassword(string userName, string password) => Client.ValidatePassword(userName, password);

        public DataSet GetGroupInfo(string userName, string password) => Client.GetGroupInfo(userName, password);

        public Task SpeciaUpload_UploadDocumentPartAsync(string id, string chunk, bool firstPart, bool lastPart)
        {
            // firstPart and lastPart go through unchanged; the Task completes when the part's call
            // returns and carries any exception from it.
            return Task.Run(() => Client.SpeciaUpload_UploadDocumentPart(id, chunk, firstPart, lastPart));
        }

        public string GetAcuKwikLink(IUser user, string icaoCode) => Client.GetAcuKwikLink(user.UserName.UserName, user.Password, icaoCode);

        public string GetCrewBriefingFlightMenuLink(IUser user) => Client.GetCrewBriefingFlightMenuLink(user.UserName.UserName, user.Password);

        public string GetCrewBriefingExtraLink(IUser user) => Client.GetCrewBriefingExtraLink(user.UserName.UserName, user.Password);
    }
}
