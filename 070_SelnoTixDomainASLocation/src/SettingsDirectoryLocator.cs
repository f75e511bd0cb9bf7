/*
 * Maps settings locations to addresses by exact runtime type: a default settings location is
 * unwrapped and resolved again, a current user location becomes a local directory at the legacy
 * PPS directory, and a global location becomes a fixed web service address. Any other type ends in
 * ASLocationNotImplementedException, and the helpers convert system errors into
 * ASLocationException. Instance shares one lazily created object.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class SettingsDirectoryLocator : MLocator
    {
        private static SettingsDirectoryLocator instance;

        private SettingsDirectoryLocator()
        { }

        public static SettingsDirectoryLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new SettingsDirectoryLocator();
                }

                return instance;
            }
        }

        public override SelnoTix.Domain.ASInterfaces.EntityInterfaces.IAddress ResolveLocation(SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation location)
        {
            try
            {
                // This tests GetType equality rather than is, so subclasses of these location
                // types reach the exception below.
                if (location.GetType() == typeof(MDefaultSettingsLocation))
                {
                    MDefaultLocation defLoc = (MDefaultLocation)location;
                    // Resolution repeats until the unwrapped location is not a default settings
                    // location.
                    return ResolveLocation(defLoc.ActualLocation);
                }
                else if (location.GetType() == typeof(MCurrentUserLocation))
                {
                    MLocalDirectoryAddress directoryAddress = this.getDirectoryAddress((MCurrentUserLocation)location);
                    ASDirectory dir = new ASDirectory(new ASUri(directoryAddress.Path));

                    // Only the path from the helper is kept, in a new local directory address.
                    return new MLocalDirectoryAddress(directoryAddress.Path, null);
                }
                else if (location.GetType() == typeof(MGlobalLocation))
                {
                    return this.getDirectoryAddress((MGlobalLocation)location);

                }


                throw new ASLocationNotImplementedException();
            }
            catch (ASLocationException e)
            {
                // Only location exceptions are caught and rethrown; anything else, such as the
                // NullReferenceException from a null location, is left unhandled.
                throw e;
            }
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MDefaultSettingsLocation Location)
        {
            try
            {
                return new MLocalDirectoryAddress(SelnoTix.Legacy.PPS2CBSettings.PPSDir, null);
            }
            catch (SystemException e)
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
            catch (SystemException e)
            {
                // A SystemException becomes an ASLocationException so that the caller's catch
                // handles it.
                throw new ASLocationException(e);
            }
        }

        protected MWebServiceAddress getDirectoryAddress(MGlobalLocation Location)
        {
            try
            {
                // The global location itself is not read, and the address is fixed.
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
