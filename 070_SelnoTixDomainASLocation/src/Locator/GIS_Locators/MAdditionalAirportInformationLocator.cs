/*
 * A single lazily created instance resolves airport data directories. Shared locations go to the
 * account's AirportData shared directory, and user locations go to the default user's AirportData
 * directory, replacing MGISLocator's throwing user resolution. Default and global locations keep
 * the MGISLocator and MLocator behaviour. Three getDirectoryAddress overloads, picked by the
 * static type of their argument, return fixed addresses and wrap any failure in
 * ASLocationException.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASLocation.Locator.GIS_Locators
{
    public class MAdditionalAirportInformationLocator : MGISLocator
    {
        private static MAdditionalAirportInformationLocator s_Instance;

        private MAdditionalAirportInformationLocator()
        {
        }

        public static MAdditionalAirportInformationLocator Instance
        {
            get
            {
                // The instance is created on first access and reused afterward; the private
                // constructor makes Instance the only way to obtain one.
                if (s_Instance == null)
                {
                    s_Instance = new MAdditionalAirportInformationLocator();
                }

                return s_Instance;
            }
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            return new MLocalDirectoryAddress(((ASPath)global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.AirportData, location.Account)).Name);
        }

        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            // The location argument is not read, so every user location maps to the same
            // directory.
            return new MLocalDirectoryAddress(((ASPath)global::ASConfiguration.EApplication.DefaultUserInstance.UserSettings.GetUserDataDir(PPSDataType.AirportData)).Name);
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MDefaultAirportLocation Location)
        {
            try
            {
                // The default-airport and user overloads both return the same legacy PPS
                // directory.
                var address = new MLocalDirectoryAddress(PPS2CBSettings.PPSDir);
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MCurrentUserLocation Location)
        {
            try
            {
                var address = new MLocalDirectoryAddress(PPS2CBSettings.PPSDir);
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }

        protected MWebServiceAddress getDirectoryAddress(MGlobalLocation Location)
        {
            try
            {
                MWebServiceAddress address = new MWebServiceAddress("http://www.briefing-host.example/service20100324/wxservice.asmx");
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }
    }
}
