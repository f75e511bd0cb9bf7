/*
 * Main part of AMEXSYService, the one that declares its base and interface; its other partial
 * files add settings, filing and routes. One AMEXSYClient, handed to the constructor, serves every
 * call, and each method forwards its arguments to the client operation of the same name. Array
 * replies stay arrays except where the interface wants a List, where ToList copies them. A few
 * calls send no user at all: the test and ATC unit address lists, the pending-message check and
 * message-type help.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Pass-through to the AMEXSY client; a user is sent as its user name and password.
    /// </summary>
    public partial class AMEXSYService : WebServiceClientOwner<AMEXSYClient>, IAMEXSYService
    {
        /// <summary>
        /// The client is kept by WebServiceClientOwner and read back through Client.
        /// </summary>
        public AMEXSYService(AMEXSYClient client) : base(client)
        {
        }

        public FPLListItem[] GetPPSUserFPLListWithInterval(IUser user, string interval) => Client.GetPPSUserFPLListWithInterval(user.UserName.UserName, user.Password, interval);
        public List<int> GetPPSUserFPLValidationModeList(IUser user) => Client.GetPPSUserFPLValidationModeList(user.UserName.UserName, user.Password).ToList();
        public FPLMessage[] GetMsgsForFlight(IUser user, int fplId) => Client.GetMsgsForFlight(user.UserName.UserName, user.Password, fplId);
        public FPLMessage[] GetMsgsForArcId(IUser user, string arcId, bool archived, DateTime fromDate) => Client.GetMsgsForArcId(user.UserName.UserName, user.Password, arcId, archived, fromDate);
        public List<string> GetTestAddressList() => Client.GetTestAddressList().ToList();
        public List<string> GetATCUnitAddressList() => Client.GetATCUnitAddressList().ToList();
        public string GetAllOutgoingFPLAddressesForFlight(IUser user, int fplId) => Client.GetAllOutgoingFPLAddressesForFlight(user.UserName.UserName, user.Password, fplId);
        public List<string> GetAddressGroupList(IUser user, string addresses) => Client.GetAddressGroupList(user.UserName.UserName, user.Password, addresses).ToList();
        public bool SendTo(IUser user, string addresses, string text, int fplId) => Client.SendTo(user.UserName.UserName, user.Password, addresses, text, fplId);
        public string RequestATCCNL(IUser user, int fplId) => Client.RequestATCCNL(user.UserName.UserName, user.Password, fplId);
        public string RequestATCDLA(IUser user, int fplId, string newTime) => Client.RequestATCDLA(user.UserName.UserName, user.Password, fplId, newTime);
        /// <summary>
        /// newEOBT and dayAdd go through unchanged; the call returns nothing, so a failure shows
        /// only as an exception.
        /// </summary>
        public void UpdateEOBT(IUser user, int fplId, string newEOBT, int dayAdd) => Client.UpdateEOBT(user.UserName.UserName, user.Password, fplId, newEOBT, dayAdd);
        public bool ExistsPendingMessage(int fplId) => Client.ExistsPendingMessage(fplId);
        /// <summary>
        /// Only the item's Id, ActionNeeded and Action go to the service; the rest of the item is
        /// not sent.
        /// </summary>
        public void SaveFPLItemAction(IUser user, FPLListItem item) => Client.SaveFPLItemAction(user.UserName.UserName, user.Password, item.Id, item.ActionNeeded, item.Action);
        public string GetAMEXSYMsgTypeHelp(string msgType) => Client.GetAMEXSYMsgTypeHelp(msgType);
        public CBFlightLog[] GetCBFlightLogsNotFiled(IUser user) => Client.GetCBFlightLogsNotFiled(user.UserName.UserName, user.Password);
        public void SetCBFlightLogNotFiledDisregard(IUser user, int cbId, bool disregard) => Client.SetCBFlightLogNotFiledDisregard(user.UserName.UserName, user.Password, cbId, disregard);
    }
}
