/*
 * Narrows the Assets directories of MAssetLocator to a per-aircraft subfolder. Each override asks
 * the base class for its directory and appends the aircraft name. When no name is set, it returns
 * the base address unchanged.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Legacy;
using System.IO;

namespace SelnoTix.Domain.ASLocation.Locator.Assets_Locators
{
    public abstract class MAircraftSpecificAssetLocator : MAssetLocator
    {
        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            // The cast throws InvalidCastException if a plain MCurrentUserLocation reaches this
            // override.
            var  AircraftName = ((MAircrafitSpecificUserLocation)location).AircraftName;

            if (!string.IsNullOrEmpty(AircraftName))
            {
                // Example: base path D:\Assets and name A320 give D:\Assets\A320. The base result
                // must be an MLocalDirectoryAddress for the cast to succeed.
                return new MLocalDirectoryAddress(((MLocalDirectoryAddress)base.resolveUserLocation(location)).Path + "\\" + AircraftName);
            }

            return base.resolveUserLocation(location);
        }


        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            if (!(location is MAircraftSpecificSharedLocation))
            {
                return base.resolveSharedCorporateLocation(location);
            }

            var aircraftName = ((MAircraftSpecificSharedLocation)location).SubfolderPath;

            if (!string.IsNullOrEmpty(aircraftName))
            {
                // The new address carries only the path, so the user that the base address
                // received is not passed on.
                return new MLocalDirectoryAddress(((MLocalDirectoryAddress)base.resolveSharedCorporateLocation(location)).Path + "\\" + aircraftName);
            }

            return base.resolveSharedCorporateLocation(location);
        }
    }
}
