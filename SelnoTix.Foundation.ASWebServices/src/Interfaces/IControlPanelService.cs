/*
 * Declares the control-panel client and its factory. The client tests its connection, checks
 * credentials and passwords, returns group info as a DataSet and builds AcuKwik and crew-briefing
 * links. Document upload goes in chunks, with each call saying whether it is the first or the last
 * part.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IControlPanelServiceFactory
    {
        IControlPanelService GetControlPanelService();
    }

    public interface IControlPanelService : IDisposable
    {
        string ControlPanelServiceEndpoint { get; }
        string TestConnect();
        bool ValidateUserCredentials(IUser user);
        string ValidatePassword(string userName, string password);
        DataSet GetGroupInfo(string userName, string password);
        Task SpeciaUpload_UploadDocumentPartAsync(string id, string chunk, bool firstPart, bool lastPart);
        string GetAcuKwikLink(IUser user, string icaoCode);
        string GetCrewBriefingFlightMenuLink(IUser user);
        string GetCrewBriefingExtraLink(IUser user);
    }
}
