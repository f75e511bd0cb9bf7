/*
 * Holds the account data for a PPSCodeVerify.Verify built in the constructor and exposes that
 * object under several views.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters {
    public class MVerify {
        private string m_NavConnectionString;
        private string m_ppsAccount;
        private string m_ppsDefaultUser;
        private bool m_ForceUpdate;
        private string m_Path;
        private PPSCodeVerify.Verify m_Verify = null;

        public MVerify(string navConnectionString, string ppsAccount, string PPSDefaultUser, bool bForceUpdate, string path) {
            m_NavConnectionString = navConnectionString;
            m_ppsAccount = ppsAccount;
            m_ppsDefaultUser = PPSDefaultUser;
            m_ForceUpdate = bForceUpdate;
            // refresh runs before m_Path is assigned, and it reads only m_ppsAccount and the flag
            // it is given.
            refresh(m_ForceUpdate);
            m_Path = path;
        }
        /// <summary>
        /// Verify access to resources.
        /// </summary>
        public bool IsAccessible {
            // refresh always assigns a newly constructed object, so this is true once the
            // constructor has returned.
            get { return m_Verify != null; }
        }
        /// <summary>
        /// Return the PPS Account number.
        /// </summary>
        public string PPSAccountId {
            // Reads TreeLetterCode from the Verify object.
            get { return m_Verify.TreeLetterCode; }
        }
        public string PPSDefaultUserName {
            get { return ""; }
        }
        public PPSCodeVerify.Verify Code {
            get { return m_Verify; }
        }
        public ILicensedModules LicensedModules {
            // The same Verify instance returned by Code, exposed through its ILicensedModules
            // interface.
            get { return m_Verify; }
        }
        protected void refresh(bool forceRefresh) {
            m_Verify = new PPSCodeVerify.Verify(m_ppsAccount, forceRefresh);
        }
    }
}
