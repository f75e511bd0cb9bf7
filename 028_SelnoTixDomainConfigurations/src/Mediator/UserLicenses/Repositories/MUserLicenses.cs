/*
 * Holds the licenses fetched for one account as a map from user to license, and answers lookups by
 * user Id. Create builds the map once by asking the adapter for each user's license, using all
 * installed users when no list is given.
 */
using System.Linq;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;

namespace SelnoTix.Domain.Configurations.Mediator.UserLicenses.Repositories
{
    internal class MUserLicenses
    {
        IDictionary<IUser, IUserLicense> m_UserLicenses;

        internal MUserLicenses(IDictionary<IUser, IUserLicense> licenses)
        {
            m_UserLicenses = licenses;
        }

        internal IEnumerable<IUser> GetLicensedUsers()
        {
            return m_UserLicenses.Select(userLicense => userLicense.Key);
        }

        internal static MUserLicenses Create(ICollection<IUser> users, MLicenseAdapter adapter)
        {
            if (users == null)
                users = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();

            var dictionary = new Dictionary<IUser, IUserLicense>();
            foreach (var user in users)
            {
                var userLicense = adapter.GetUserLicense(user);
                // Dictionary.Add throws if the same user key appears twice in the list.
                dictionary.Add(user, userLicense);
            }
            return new MUserLicenses(dictionary);
        }

        internal IUserLicense GetUserLicense(IUser user)
        {
            // Matching by Id lets a different IUser object for the same user find the license; if
            // several keys share that Id, the first one found wins.
            var licensedUser = m_UserLicenses.Keys.FirstOrDefault(x => x.Id == user.Id);
            if (licensedUser != null)
                return m_UserLicenses[licensedUser];
            throw new ASLicenseException(string.Format("License not found for username {0} ", user.UserName));
        }
    }
}
