/*
 * Maps flight locations to addresses by their exact runtime type: a default flight location is
 * unwrapped and resolved again, a current user location becomes a local directory at the legacy
 * PPS directory, and a global location becomes a fixed web service address. Every other type ends
 * in ASLocationNotImplementedException, and the helpers turn system errors into
 * ASLocationException. One lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Legacy;

namespace SelnoTix.Domain.ASLocation
{
    public class FlightDirectoryLocator : MLocator
    {
        private static FlightDirectoryLocator instance;

        private FlightDirectoryLocator()
        { }

        public static FlightDirectoryLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new FlightDirectoryLocator();
                }

                return instance;
            }
        }

        public override SelnoTix.Domain.ASInterfaces.EntityInterfaces.IAddress ResolveLocation(SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation location)
        {
            try
            {
                // This tests exact type equality, not is, so a subclass of any of these types
                // falls through to the exception below.
                if (location.GetType() == typeof(MDefaultFlightLocation))
                {
                    MDefaultLocation defLoc = (MDefaultLocation)location;
                    // Resolution repeats until the unwrapped location is no longer a default
                    // flight location.
                    return ResolveLocation(defLoc.ActualLocation);
                }
                else if (location.GetType() == typeof(MCurrentUserLocation))
                {
                    MLocalDirectoryAddress directoryAddress = this.getDirectoryAddress((MCurrentUserLocation)location);
                    ASDirectory dir = new ASDirectory(new ASUri(directoryAddress.Path));

                    // A new address is returned that carries only the helper's path.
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
                // Only location exceptions pass through this catch; others, such as the
                // NullReferenceException from a null location, are not caught.
                throw e;
            }
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MDefaultFlightLocation Location)
        {
            try
            {
                return new MLocalDirectoryAddress(PPS2CBSettings.PPSDir, null);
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
                return new MLocalDirectoryAddress(PPS2CBSettings.PPSDir, null);
            }
            catch (SystemException e)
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
