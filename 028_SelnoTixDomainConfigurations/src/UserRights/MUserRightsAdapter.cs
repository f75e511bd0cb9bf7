using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Configurations.UserRights
{
    public class MUserRightsAdapter
    {
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MUserRightsAdapter));

        /// <summary>
        /// Never throws on a service failure; the exception is logged and UserRights is null, so the
        /// failure is not taken for the user's rights. A null user gives both rights false and an
        /// empty Message. "Ok" is set only when a user comes back.
        /// </summary>
        public EUserRightsResult GetUserRights(string userName, string passWord) {
            var rights  = new EUserRights() { AdminRights = false, CompanySettingsAdminRights = false };
            var result  = new EUserRightsResult() { Message = string.Empty, UserRights = rights };
            SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference.CBUser user = null;
            try {
                user = WebServiceFactoryFacade.GetCrewBriefingUserService().GetCBUser(userName, passWord);
            } catch (Exception ex) {
                s_Log.Warning("Error while loading user rights", ex);
                result.UserRights = null;
            }

            if (user !=null) {            
                result.Message = "Ok";
                rights.AdminRights = user.UserAdminRights;
                rights.CompanySettingsAdminRights = user.CompanySettingsAdminRights;
            }
            return result;
        }
    }
}
