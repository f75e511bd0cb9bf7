using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// A complex location: an ordered list of locations whose data is taken together.
    /// </summary>
    public interface ISequencedLocation : ILocation, IEnumerable<ILocation>
    {
    }
}
