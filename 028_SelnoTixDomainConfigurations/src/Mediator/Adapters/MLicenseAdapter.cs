/*
 * Turns license data for one account into IUser and license objects through a data accessor chosen
 * at call time. Each public call goes through getLicenseDataAccessor. On the first call it creates
 * a service-backed accessor, and the first time the current accessor is not readable it replaces
 * it with a cached-data accessor, which is then kept. GetLicensedUsers drops empty entries and
 * deserializes the rest from XML into EUser objects.
 */
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using System.IO;
using System.Xml.Serialization;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Configurations.Adapters.User;
using System.Linq;
using SelnoTix.Domain.Users;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    /// <summary>
    /// Retrieves a list of User/License tuples
    /// </summary>
    class MLicenseAdapter : IMLicenseAdapter
    {

        /// <summary>
        /// Starts null; once it holds the cached accessor, nothing in this class sets the service
        /// accessor again.
        /// </summary>
        MLicenseDataAccessor m_LicenseAdapter;
        IAccount m_Account;


        internal MLicenseAdapter(IAccount account)
        {
            m_Account = account;
        }

        public IEnumerable<IUser> GetLicensedUsers()
        {
            // Where and Select are deferred, so user strings are decoded only while the result is
            // enumerated. The accessor, however, is fetched at call time, and it may throw at that
            // point.
            return getLicenseDataAccessor()
                        .GetValidPPSUsers()
                        .Where(userString => !string.IsNullOrEmpty(userString))
                        .Select(userString => decodeUserString(userString));
        }

        public IUserLicense GetUserLicense(IUser user)
        {
            return getLicenseDataAccessor().GetPPSUserLicense(user);
        }

        private MLicenseDataAccessor getLicenseDataAccessor()
        {
            // These values are read on every call but are used only when an accessor is created.
            var wsUrl =
                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString(null);
            var icao = m_Account.Name;
            var userName = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser.UserName.UserName;
            var licenseFileDirectory = m_Account.Path.Name;

            if (m_LicenseAdapter == null)
                m_LicenseAdapter =
                    new MServiceLicenseDataAccessor(wsUrl, icao, userName, true, licenseFileDirectory);
            // if the server data is not readable, fall back to the cached data
            if (!m_LicenseAdapter.IsReadable)
            {
                // An unreadable cached accessor means both sources have failed, so this throws
                // rather than creating it again.
                if (m_LicenseAdapter is MCachedLicenseDataAccessor)  // if the accessor is already the cached one, then throw an exception
                    throw new ASLicenseException("Unable to locate cached license data.");
                // else use cached one
                m_LicenseAdapter = new MCachedLicenseDataAccessor(wsUrl, icao, userName, true, licenseFileDirectory);
                if (!m_LicenseAdapter.IsReadable)
                    throw new ASLicenseException("Unable to read cached license data.");
            }
            return m_LicenseAdapter;
        }

        

        private IUser decodeUserString(string userString)
        {
            var content = decode(userString);
            var serializer = new XmlSerializer(typeof(EUser));
            var reader = new StringReader(content);
            return (IUser)serializer.Deserialize(reader);
        }

        protected IUserLicense decodeLicenseString(string licenseString)
        {
            var content = decode(licenseString);
            var serializer = new XmlSerializer(typeof(EUserLicense));
            var reader = new StringReader(content);
            return (IUserLicense)serializer.Deserialize(reader);
        }

        private string decode(string userString)
        {
            return "";
        }
    }
}
