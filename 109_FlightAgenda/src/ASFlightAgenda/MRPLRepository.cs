using System.Collections.Generic;
using System.IO;
using System.Linq;
using ASRPLFoundation;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASMediator;

namespace ASFlightAgenda.Mediator
{
    /// <summary>The repetitive flight plans of the account's RPL file, and of any other RPL file by its path.</summary>
    public class MRPLRepository : MGenericRepository<string, IERPLItem>, IMRPLRepository
    {
        public MRPLRepository(IMRPLAdapter adapter) : base(adapter)
        {
        }

        public IEnumerable<IERPLItem> GetAllData(string path)
        {
            return ((IMRPLAdapter)adapter).GetAllData(path);
        }
    }

    /// <summary>RPL files (ICAO repetitive flight plan listings) read by the RplFileReader; the own one is FlightAgenda.rpl of a folder.</summary>
    public class MRPLFileAdapter : IMRPLAdapter
    {
        private readonly string m_FileName;

        public MRPLFileAdapter(string directoryPath)
        {
            m_FileName = Path.Combine(directoryPath, "FlightAgenda.rpl");
        }

        public IEnumerable<IERPLItem> GetAllData()
        {
            return File.Exists(m_FileName) ? GetAllData(m_FileName) : new IERPLItem[0];
        }

        public IEnumerable<IERPLItem> GetAllData(string path)
        {
            return RplFileReader.Read(path);
        }

        public IERPLItem GetData(string identifier)
        {
            return GetAllData().FirstOrDefault(i => i.GetIdentifier() == identifier);
        }

        public void Clean()
        {
        }
    }
}
