/*
 * Declares the factory that hands out AMEXSY clients, along with the main part of IAMEXSYService.
 * That part lists a user's flight plans, reads messages per flight id or per aircraft id, and
 * gives address lists. It also sends text, requests cancel and delay messages, updates EOBT and
 * handles crew-briefing flight logs that were not filed. The settings, filing and route calls sit
 * in the other partial parts of the same interface.
 */
using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IAMEXSYServiceFactory
    {
        IAMEXSYService GetAMEXSYService();
    }

    public partial interface IAMEXSYService : IDisposable
    {
        FPLListItem[] GetPPSUserFPLListWithInterval(IUser user, string interval);
        List<int> GetPPSUserFPLValidationModeList(IUser user);
        FPLMessage[] GetMsgsForFlight(IUser user, int fplId);
        FPLMessage[] GetMsgsForArcId(IUser user, string arcId, bool archived, DateTime fromDate);
        List<string> GetTestAddressList();
        List<string> GetATCUnitAddressList();
        string GetAllOutgoingFPLAddressesForFlight(IUser user, int fplId);
        List<string> GetAddressGroupList(IUser user, string addresses);
        bool SendTo(IUser user, string addresses, string text, int fplId);
        string RequestATCCNL(IUser user, int fplId);
        string RequestATCDLA(IUser user, int fplId, string newTime);
        void UpdateEOBT(IUser user, int fplId, string newEOBT, int dayAdd);
        bool ExistsPendingMessage(int fplId);
        void SaveFPLItemAction(IUser user, FPLListItem item);
        string GetAMEXSYMsgTypeHelp(string msgType);
        CBFlightLog[] GetCBFlightLogsNotFiled(IUser user);
        void SetCBFlightLogNotFiledDisregard(IUser user, int cbId, bool disregard);
    }
}
