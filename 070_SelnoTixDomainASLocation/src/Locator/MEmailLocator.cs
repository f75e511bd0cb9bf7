/*
 * A single lazily created instance resolves configuration locations to the EmailTemplates shared
 * directory of the location's account, attaching the first installed user of that account. Other
 * location kinds keep MLocator's behaviour, where user, shared and global resolution throw.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Legacy;
using System;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Location;
using System.Linq;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MEmailLocator : MLocator
    {
        private static MEmailLocator instance;

        private MEmailLocator()
        {
        }

        public static MEmailLocator Instance
        {
            get
            {
                if (instance is null)
                {
                    instance = new MEmailLocator();
                }
                return instance;
            }
        }

        protected override IAddress resolveConfigurationLocation(MConfigurationLocation location)
        {
            try
            {
                // Repeats the checks MLocator.ResolveLocation makes, with the same results: null
                // gives a wrapped NullReferenceException, and an invalid location gives a wrapped
                // ArgumentException.
                if (location is null || !location.IsValid)
                {
                    if (location is null)
                    {
                        throw new ASLocationException(new NullReferenceException());
                    }
                    else
                    {
                        throw new ASLocationException(new ArgumentException("Invalid location specific for address resolution in Locator."));
                    }
                }

                // FirstOrDefault yields null when no installed user has this account, and the
                // address is then built without a user.
                var User = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Where(a =>a.CurrentAccount.Equals(location.Account)).FirstOrDefault();

                MLocalDirectoryAddress AddressObj = new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.EmailTemplates, location.Account)).Name, User);
                return AddressObj;
            }
            catch (ASLocationException)
            {
                // Only ASLocationException is caught and rethrown; other exceptions also propagate
                // unchanged.
                throw;
            }
        }
    }
}
