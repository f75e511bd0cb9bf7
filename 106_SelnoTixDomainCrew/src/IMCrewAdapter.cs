using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.Crew.Entity;

namespace SelnoTix.Domain.Crew
{
    /// <summary>
    /// An adapter that reads crew members; the crew repository is built on it.
    /// </summary>
    public interface IMCrewAdapter : IMGenericAdapter<string, ICrewMember>
    {
    }
}
