/*
 * Resolves quote locations by exact runtime type: a default quote location is unwrapped and
 * resolved again, and a current user location maps to the legacy PPS directory. A global location
 * goes to getWcfAddress, which always throws. Any other type ends in
 * ASLocationNotImplementedException, and one lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class QuoteLocator : MLocator
    {
        private static QuoteLocator instance;

        private QuoteLocator()
        { }

        public static QuoteLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new QuoteLocator();
                }

                return instance;
            }
        }

        public override SelnoTix.Domain.ASInterfaces.EntityInterfaces.IAddress ResolveLocation(SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation location)
        {
            try
            {
                if (location.GetType() == typeof(MDefaultQuoteLocation))
                {
                    MDefaultLocation defLoc = (MDefaultLocation)location;
                    return ResolveLocation(defLoc.ActualLocation);
                }
                else if (location.GetType() == typeof(MCurrentUserLocation))
                {
                    // The helper's address is returned as it is, with no new address built around
                    // its path.
                    return this.getDirectoryAddress((MCurrentUserLocation)location);

                }
                else if (location.GetType() == typeof(MGlobalLocation))
                {
                    return this.getWcfAddress((MGlobalLocation)location);
                }


                throw new ASLocationNotImplementedException();
            }
            catch (ASLocationException e)
            {
                // The exception from getWcfAddress is an ASLocationException, so it passes through
                // this catch to the caller.
                throw e;
            }
        }

        protected MWcfServiceAddress getWcfAddress(MGlobalLocation Location)
        {
            // Every global quote location ends here, wrapped so that callers can catch a location
            // exception.
            throw new ASLocationException(new System.NotImplementedException());
        }

        protected MLocalDirectoryAddress getDirectoryAddress(MDefaultQuoteLocation Location)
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
                // The SystemException is wrapped so that it reaches ResolveLocation's catch as a
                // location exception.
                throw new ASLocationException(e);
            }
        }
    }
}
