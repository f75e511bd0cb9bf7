/*
 * Builds user settings once per user and caches them in this resolver instance, returning null for
 * a null or invalid user.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.Configurations.Exceptions;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations
{
    public class UserSettingsResolver : IUserSettingsResolver
    {
        Dictionary<IUser, EUserSettings> s_Settings = new Dictionary<IUser, EUserSettings>();

        public IUserSettings ResolveUserSettings(EDomainSettings domainSettings, IUser user)
        {
            if (user == null || !user.IsValid)
                return null;

            if (!s_Settings.ContainsKey(user))
            {
                try
                {
                    // If the constructor fails, the error is wrapped in ASSettingsException and
                    // nothing is cached, so the next call retries. Once a user's settings are
                    // cached, the domainSettings argument of later calls for that user is ignored.
                    s_Settings.Add(user, new EUserSettings(domainSettings, user));
                }
                catch (Exception e)
                {
                    throw new ASSettingsException($"Error while initalizing user settings for user: {user.UserName}", e);
                }
            }

            return s_Settings[user];
        }
    }
}
