using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;

namespace SelnoTix.Domain.Configurations.UserRights
{
    public class EUserRights
    {
        public bool AdminRights { set; get; }
        public bool CompanySettingsAdminRights { set; get; }
    }

    public class EUserRightsResult
    {
        public string Message { set; get; }
        public EUserRights UserRights { set; get; }
    }

    /// <summary>
    /// Controls the users rights with a cache of results.
    /// This will prevent network requests from being made 
    /// each time the user rights are checked on the network.
    /// </summary>
    public sealed class MUserRightsManager
    {
        /// <summary>
        /// Lazy with its default mode creates exactly one instance, even under concurrent first
        /// access.
        /// </summary>
        private static readonly Lazy<MUserRightsManager> lazy = new Lazy<MUserRightsManager>(() => new MUserRightsManager());
        private MUserRightsAdapter m_Adapter;

        /// <summary>
        /// Returns an instance of the User Rights Manager
        /// </summary>
        public static MUserRightsManager Instance { get { return lazy.Value; } }

        /// <summary>
        /// The first call for a key queries the service, and the result is cached. A failed call
        /// gives no rights and is not cached, so the next call asks again. Nothing in this class
        /// removes entries, so an answer persists for the instance's lifetime.
        /// </summary>
        public bool IsRight(string userName, string passWord, EUserRightType right) {
            var isRight = false;
            var key = GetCacheKey(userName, passWord);

            lock (userRights) {
            if (!userRights.ContainsKey(key)) {
                EUserRightsResult result = m_Adapter.GetUserRights(userName, passWord);                
                if (result.UserRights != null)
                    userRights.Add(key, result.UserRights);
            }

            if (userRights.ContainsKey(key)) {
                // The editing rights that the modules ask for are the administrator's.
                switch (right) {
                    case EUserRightType.AdminRights:
                    case EUserRightType.ScpuEditor:
                    case EUserRightType.eChangeAircraftConfiguration:
                    case EUserRightType.UR_CHG_BASE_DATA:
                    case EUserRightType.GenericEditor:
                    case EUserRightType.FlightLogLayout:
                        isRight = userRights[key].AdminRights;
                        break;
                    case EUserRightType.CompanySettingsAdminRights:
                        isRight = userRights[key].CompanySettingsAdminRights;
                        break;
                }
            }
            }
            return isRight;
        }

        /// <summary>
        /// The user name is joined with a Base64 SHA-256 of the password. A new password therefore
        /// gets its own entry, and the plain password never appears in a key. Null and empty
        /// passwords share a key, and a null user name throws.
        /// </summary>
        private static string GetCacheKey(string userName, string passWord) {
            if (userName == null) {
                throw new ArgumentNullException(nameof(userName));
            }
            using (var sha = SHA256.Create()) {
                var hash = sha.ComputeHash(Encoding.UTF8.GetBytes(passWord ?? string.Empty));
                return userName + ":" + Convert.ToBase64String(hash);
            }
        }

        private Dictionary<string, EUserRights> userRights = new Dictionary<string, EUserRights>();

        /// <summary>
        /// Default Constructor
        /// </summary>
        private MUserRightsManager()
        {
            m_Adapter = new MUserRightsAdapter();
        }

    }
}
