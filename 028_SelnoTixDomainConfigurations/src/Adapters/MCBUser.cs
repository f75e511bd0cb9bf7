/*
 * A plain holder for one user record: the account is fixed when the object is built, and every
 * other value is an auto-property that callers fill and read with no checks or conversion.
 */
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Foundation.ASWebServices;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MCBUser
    {
        private string m_PPSAccount;

        private CBUser m_CBUser;

        /// <summary>
        /// Every property starts at its type default, null or false, until a caller sets it.
        /// </summary>
        public MCBUser(string ppsAccount)
        {
            m_PPSAccount = ppsAccount;
        }

        public string Password { get; set; }
        public string PPSName { get; set; }
        public string RedirectDirDefault { get; set; }
        public string RedirectVirtDirForCompany { get; set; }
        public string RedirectVirtDirForUser { get; set; }
        public bool SearchRights { get; set; }
        public bool Secure { get; set; }
        public string ThreeLetterICAOCode { get; set; }
        public bool UserAdminRights { get; set; }
        public string UserFirstName { get; set; }
        public string UserLastName { get; set; }
        public string UserName { get; set; }
        public string UserRemarks { get; set; }
        /// <summary>
        /// Kept as text, so no date is parsed or checked here.
        /// </summary>
        public string ValidTo { get; set; }
        public string WebProtocol { get; set; }
        public bool WriteMsgRights { get; set; }
    }

}
