/*
 * A single lazily created instance resolves settings locations to registry addresses by exact
 * runtime type. An MDefaultSettingsLocation is unwrapped and resolved again, and a plain
 * MCurrentUserLocation gets a registry address whose key path must be well formed. Everything
 * else, including subclasses of these two types, throws ASLocationNotImplementedException.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation
{
    public class SettingsRegistryLocator : MLocator
    {
        private static SettingsRegistryLocator instance;

        private SettingsRegistryLocator() 
        {
        }

        public static SettingsRegistryLocator Instance
        {
            get
            {
                if (instance is null)
                {
                    instance = new SettingsRegistryLocator();
                }
                return instance;

            }
        }

        public override IAddress ResolveLocation(ILocation location)
        {
            try
            {
                // Exact type comparison rather than is, so derived types fall through to the
                // throw. A null location throws NullReferenceException here, which the catch does
                // not wrap.
                if (location.GetType() == typeof(MDefaultSettingsLocation))
                {
                    MDefaultLocation DefaultSettingsLocation = (MDefaultLocation)location;
                    // Succeeds only when the wrapped chain ends in an exact MCurrentUserLocation
                    // with a well-formed key.
                    return this.ResolveLocation(DefaultSettingsLocation.ActualLocation);
                }
                else if (location.GetType() == typeof(MCurrentUserLocation))
                {
                    MRegistryAddress RegistryAddress = this.getRegistryAddress((MCurrentUserLocation)location);
                    ASRegistryKey RegistryKey = new ASRegistryKey(RegistryAddress.Path);

                    // A malformed key path skips this block and reaches the throw below.
                    if (RegistryKey.IsWellFormed)
                    {
                        // A fresh address is built from the same path instead of returning the one
                        // from getRegistryAddress.
                        MRegistryAddress address = new MRegistryAddress(RegistryAddress.Path);
                        return address;
                    }
                }
                throw new ASLocationNotImplementedException(null);
            }
            catch (ASLocationException exception)
            {
                throw exception;
            }
        }

        protected MRegistryAddress getRegistryAddress(MDefaultSettingsLocation Location)
        {
            try
            {
                // Built with the parameterless constructor, so the path comes from
                // MRegistryAddress's own defaults; the location is not read.
                MRegistryAddress address = new MRegistryAddress();
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }

        protected MRegistryAddress getRegistryAddress(MCurrentUserLocation Location)
        {
            try
            {
                MRegistryAddress address = new MRegistryAddress();
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }
    }
}
