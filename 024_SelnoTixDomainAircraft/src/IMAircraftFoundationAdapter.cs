/*
 * Declares loading one aircraft by name, loading every aircraft and saving one, on top of a
 * generic adapter keyed by string.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
    public interface IMAircraftFoundationAdapter : IMGenericAdapter<string, IEAircraft>
    {
       
        IEAircraft LoadAircraft(string name);
        ICollection<IEAircraft> LoadAllAircrafts();
        void SaveAircraft(IEAircraft aircraft);
    }

}
