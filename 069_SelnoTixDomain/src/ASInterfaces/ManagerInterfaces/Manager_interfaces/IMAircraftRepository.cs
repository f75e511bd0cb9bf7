/*
 * Declares a string-keyed aircraft repository. It looks aircraft up by name or by tail number,
 * lists them all, runs a free-text search, and offers a Clean call.
 */
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMAircraftRepository : IMGenericRepository<string, IEAircraft>
    {
       IEAircraft GetAircraft(string name);
       ICollection<IEAircraft> GetAllAircrafts();
       ICollection<IEAircraft> SearchForAircraft(string searchString);
        IEAircraft GetAircraftByTailNumber(string p);
        void Clean();
    }
}
