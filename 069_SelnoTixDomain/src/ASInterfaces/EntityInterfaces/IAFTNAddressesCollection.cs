/*
 * Describes a collection of ICAO AFTN addresses. Addresses are added one at a time, read through
 * AllItems or the enumerator, and changes are reported through CollectionChanged.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IAFTNAddressesCollection
    {
        void Add(ICAOAFTNAddress address);

        Collection<ICAOAFTNAddress> AllItems { get; }

        event NotifyCollectionChangedEventHandler CollectionChanged;

        IEnumerator<ICAOAFTNAddress> GetEnumerator();

        string ToString();
    }
}
