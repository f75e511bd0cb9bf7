/*
 * Resolves program locations by exact runtime type: a default program location is unwrapped and
 * resolved again, and a program location becomes an MPPSProgramAddress under the program files
 * path. Every other type ends in ASLocationNotImplementedException. The helpers turn failures into
 * ASLocationException, and one lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class PPSProgramLocator : MLocator
    {
        private static PPSProgramLocator instance;

        private PPSProgramLocator()
        { }

        public static PPSProgramLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new PPSProgramLocator();
                }

                return instance;
            }
        }

        public override SelnoTix.Domain.ASInterfaces.EntityInterfaces.IAddress ResolveLocation(SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation location)
        {
            try
            {
                if (location.GetType() == typeof(MDefaultPPSProgramLocation))
                {
                    MDefaultLocation defLoc = (MDefaultLocation)location;
                    // Resolution repeats until the unwrapped location is no longer a default
                    // program location.
                    return ResolveLocation(defLoc.ActualLocation);
                }
                else if (location.GetType() == typeof(MPPSProgramLocation))
                {
                    MLocalDirectoryAddress directoryAddress = this.getDirectoryAddress((MPPSProgramLocation)location);
                    ASDirectory dir = new ASDirectory(new ASUri(directoryAddress.Path));

                    // Only the path carries over: the local directory address from the helper is
                    // rewrapped as a program address.
                    return new MPPSProgramAddress(directoryAddress.Path);
                }
                throw new ASLocationNotImplementedException();
            }
            catch (ASLocationException e)
            {
                // Location exceptions are rethrown as they are; other exceptions, such as a null
                // location's NullReferenceException, are not caught.
                throw e;
            }
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MPPSProgramLocation Location)
        {
            try
            {
                // The folder name is appended to Name with no separator, so it lands inside the
                // program files folder only when Name already ends in one.
                return new MLocalDirectoryAddress(EApplication.GenericInstance.ApplicationSettings.ProgramFilesPath.Name + "PPS Console", null);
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
