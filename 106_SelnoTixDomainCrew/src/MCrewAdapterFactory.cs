/*
 * Eagerly created singleton that turns a directory address into a CSV adapter for the crew file
 * inside that directory, building a new MCrewCSVAdapter on each GetAdapter call.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASLocation;

namespace SelnoTix.Domain.Crew
{
    public class MCrewAdapterFactory : 
        IMAdapterFactory<string, ICrewMember>
    {
        private MCrewAdapterFactory()
        {
        }

        //Singleton
        private static MCrewAdapterFactory instance = new MCrewAdapterFactory();
        public static MCrewAdapterFactory Instance
        {
            get
            {
                return instance;
            }
        }
        /// <summary>
        /// Public and writable; MCrewCSVAdapter.IntegrityCheck reads it too, so a change moves both
        /// the adapters' file and the checked file.
        /// </summary>
        public static string FileName = "crew.csv";

        /// <summary>
        /// A directory address gives the adapter of the crew file in that directory.
        /// </summary>
        public IMGenericAdapter<string, ICrewMember> GetAdapter(IAddress address)
        {
            // Any address that is not an MDirectoryAddress throws InvalidCastException here, and
            // the adapter constructor throws if the combined path is malformed or the file does
            // not exist.
            MDirectoryAddress directory = (MDirectoryAddress)address;
            return new MCrewCSVAdapter(System.IO.Path.Combine(directory.Path, FileName));
        }
    }
}
