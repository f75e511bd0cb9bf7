/*
 * Supplies aircraft adapters for an address through one lazily created shared factory. A directory
 * address is the only supported kind, and each call builds a new AC6 adapter on that directory's
 * path.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Pressure;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class MACAdapterFactory : IMAdapterFactory<string, IEAircraft>
    {
        private static MACAdapterFactory instance;

        private MACAdapterFactory()
        {

        }

        public static MACAdapterFactory Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new MACAdapterFactory();
                }

                return instance;
            }
        }

        /// <summary>
        /// Any other address type, including null, fails the is check and raises a Critical
        /// ASAircraftException whose inner exception is a NotImplementedException.
        /// </summary>
        public IMGenericAdapter<string, IEAircraft> GetAdapter(IAddress adress)
        {
            if (adress is MDirectoryAddress)
            {
                return new MAircraftAC6Adapter((adress as MDirectoryAddress).Path);
            }
            else
                throw new ASAircraftException(SeverityLevel.Critical, Ressources.StringRessource.ERR_DATA_LOCATION_NOT_SUPPORTED, new NotImplementedException(), this);
        }
    }
}
