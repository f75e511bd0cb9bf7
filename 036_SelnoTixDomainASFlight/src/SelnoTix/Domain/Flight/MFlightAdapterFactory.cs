using System;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;

namespace SelnoTix.Domain.Flight
{
    public class MFlightAdapterFactory
    {
        /// <summary>
        /// A directory address gives the adapter of the FLT files in that directory, read for the
        /// address's user or else the current user; a database address gives the SQL adapter on its
        /// connection string. Other addresses throw.
        /// </summary>
        public static IMFlightFoundationAdapter GetAdapter(IAddress address)
        {
            if (address is MDirectoryAddress)
            {
                var user = (address as MLocalDirectoryAddress)?.User
                    ?? ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
                return new MFlightFLTFileAdapter(((MDirectoryAddress)address).Path, user);
            }
            if (address is MDatabaseServiceAddress)
            {
                return new MFlightSQLAdapter(((MDatabaseServiceAddress)address).ConnectionString);
            }
            throw new ASFlightException(new NotImplementedException());
        }
    }
}
