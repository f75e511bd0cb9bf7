/*
 * Resolves locations through the MGISLocator base and overrides two cases: the shared corporate
 * case maps to the account's shared flight plan data directory, and the user case maps to the
 * default user's flight plan data directory. The getDirectoryAddress overloads return either the
 * legacy PPS directory or a constant web service address and rethrow failures as
 * ASLocationException. A single lazily created object is shared via Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MViaNotViaLocator : MGISLocator
    {
        private static MViaNotViaLocator s_Instance;

        private MViaNotViaLocator()
        { }

        public static MViaNotViaLocator Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new MViaNotViaLocator();
                }

                return s_Instance;
            }
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            // The account comes from the location and may be null.
            return new MLocalDirectoryAddress(EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.FlightPlanDataset, location.Account).Name, null);
        }
        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            // Nothing from the passed location is used, so every user location resolves to the
            // default user's directory.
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
                // The Location argument plays no part in the result.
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
