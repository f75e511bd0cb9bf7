/*
 * Abstract base for locators that turn a location description into an address. ResolveLocation
 * validates the location, tests its flags in a fixed order and casts it to the matching concrete
 * type. It then calls one protected resolve method, which subclasses override, and default
 * locations recurse on the location they wrap. The base resolve methods throw
 * ASLocationNotImplementedException, except for specific locations, which return their stored
 * address. Two domain strings are built lazily from ASDomain and cached.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public abstract class MLocator : IMLocator
    {
        /// <summary>
        /// Cached on the first GlobalDomain read; null means it has not been computed yet.
        /// </summary>
        private string m_GlobalDomain;

        /// <summary>
        /// Cached on the first CurrentDomain read in the same way.
        /// </summary>
        private string m_CurrentDomain;

        protected MLocator()
        {
        }

        /// <summary>
        /// These capability flags are for callers only. ResolveLocation never reads them, so a
        /// subclass must override the matching resolve method to actually handle a kind.
        /// </summary>
        public virtual bool SupportsDefaultLocation
        {
            get
            {
                return true;
            }
        }

        public virtual bool SupportsSequencedLocation
        {
            get
            {
                return false;
            }
        }

        public virtual bool SupportsUserLocation
        {
            get
            {
                return false;
            }
        }

        public virtual bool SupportsSharedCorporateLocation
        {
            get
            {
                return false;
            }
        }

        public virtual bool SupportsGlobalLocation
        {
            get
            {
                return false;
            }
        }

        public string GlobalDomain
        {
            get
            {
                // If ASDomain yields null, the lookup repeats on every read.
                if (m_GlobalDomain is null)
                {
                    ASDomain Domain = new ASDomain();
                    m_GlobalDomain = Domain.GlobalDomain;
                }
                return m_GlobalDomain;
            }
        }

        public string CurrentDomain
        {
            get
            {
                if (m_CurrentDomain is null)
                {
                    ASDomain Domain = new ASDomain();
                    m_CurrentDomain = Domain.CurrentDomain;
                }
                return m_CurrentDomain;
            }
        }

        public virtual IAddress ResolveLocation(ILocation location)
        {
            try
            {
                // Null gives a wrapped NullReferenceException and an invalid location a wrapped
                // ArgumentException, both thrown as ASLocationException.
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
                else if (location.IsDefaultLocation)
                {
                    // Flags are tested in this order, so a location reporting several flags takes
                    // the first match. The cast throws InvalidCastException if a flag and the
                    // concrete type disagree.
                    return resolveDefaultLocation((MDefaultLocation)location);
                }
                else if (location.IsSharedCorporateLocation)
                {
                    return resolveSharedCorporateLocation((MSharedCorporateLocation)location);
                }
                else if (location.IsGlobalLocation)
                {
                    return resolveGlobalLocation((MGlobalLocation)location);
                }
                else if (location is MSpecificLocation)
                {
                    // Specific locations are matched by type, ahead of the user flag that they also
                    // report, and return their stored address.
                    return resolveSpecificLocation((MSpecificLocation)location);
                }
                else if (location.IsUserLocation)
                {
                    return resolveUserLocation((MCurrentUserLocation)location);
                }
                else if (location.IsConfigurationLocation)
                {
                    return resolveConfigurationLocation((MConfigurationLocation)location);
                }
                // Reached when no tested flag is set and the location is not an MSpecificLocation.
                throw new ASLocationNotImplementedException(null);
            }
            catch (ASLocationException)
            {
                throw;
            }
        }

        /// <summary>
        /// Global, user and shared kinds all throw here unless a subclass overrides them.
        /// </summary>
        protected virtual IAddress resolveGlobalLocation(MGlobalLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve global location with locator."));
        }

        protected virtual IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve global location with locator."));
        }

        protected virtual IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve shared corporate location with locator."));
        }

        protected virtual IAddress resolveSpecificLocation(MSpecificLocation location)
        {
            // Returns whatever address the location holds, without any checks.
            return location.Address;
        }

        protected virtual IAddress resolveDefaultLocation(MDefaultLocation location)
        {
            // Goes back through ResolveLocation, so the wrapped location is validated and
            // dispatched again. A default that wraps another default recurses further.
            return ResolveLocation(location.ActualLocation);
        }

        protected virtual IAddress resolveSequenceLocation(MSequencedLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve sequenced location with locator."));
        }

        /// <summary>
        /// MEmailLocator overrides this; every other locator here throws.
        /// </summary>
        protected virtual IAddress resolveConfigurationLocation(MConfigurationLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve configuration location with locator."));
        }
    }
}
