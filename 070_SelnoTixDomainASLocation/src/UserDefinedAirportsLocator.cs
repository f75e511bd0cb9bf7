/*
 * Resolves locations through the MGISLocator base with two overrides: shared corporate locations
 * go to the account's shared flight plan data directory, and current user locations go to the
 * default user's flight plan data directory. ResolveLocationOLD is a separate public dispatcher on
 * exact runtime type; it maps user locations to the legacy PPS directory and global locations to a
 * fixed web service address. One lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class UserDefinedAirportsLocator : MGISLocator
    {
        private static UserDefinedAirportsLocator s_Instance;

        private UserDefinedAirportsLocator()
        { }

        public static UserDefinedAirportsLocator Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new UserDefinedAirportsLocator();
                }

                return s_Instance;
            }
        }


        public IAddress ResolveLocationOLD(ILocation location)
        {
            // This is an exact type match, so subclasses fall through to the exception at the end.
            if (location.GetType() == typeof(MDefaultAirportLocation))
            {
                MDefaultLocation defLoc = (MDefaultLocation)location;
                // The unwrapped location goes to the inherited ResolveLocation, not back into this
                // method, so it follows the base dispatch and the overrides below.
                return ResolveLocation(defLoc.ActualLocation);
            }
            else if (location.GetType() == typeof(MCurrentUserLocation))
            {
                MLocalDirectoryAddress directoryAddress = this.getDirectoryAddress((MCurrentUserLocation)location);
                ASDirectory dir = new ASDirectory(new ASUri(directoryAddress.Path));

                // A new address carrying only the helper's path is returned.
                return new MLocalDirectoryAddress(directoryAddress.Path, null);
            }
            else if (location.GetType() == typeof(MGlobalLocation))
            {
                return this.getDirectoryAddress((MGlobalLocation)location);

            }
            // There is no catch here, so any exception, location-related or not, reaches the
            // caller as thrown.
            throw new ASLocationNotImplementedException();
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            return new MLocalDirectoryAddress(EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.FlightPlanDataset, location.Account).Name, null);
        }
        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            // The location is not read, so every user location gives the default user's directory.
            return new MLocalDirectoryAddress(EApplication.DefaultUserInstance.UserSettings.GetUserDataDir(PPSDataType.FlightPlanDataset).Name, null);
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MDefaultAirportLocation Location)
        {
            try
            {
                return new MLocalDirectoryAddress(SelnoTix.Legacy.PPS2CBSettings.PPSDir, null);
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
                return new MLocalDirectoryAddress(SelnoTix.Legacy.PPS2CBSettings.PPSDir, null);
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
                MWebServiceAddress directoryAddress = new MWebServiceAddress("http://www.weather-service.example/Service20100324/wxservice.asmx");
                return directoryAddress;
            }
            catch (SystemException e)
            {
                throw new ASLocationException(e);
            }
        }
    }
}
