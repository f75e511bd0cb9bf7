using System;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// Base of the managers whose data is also written: besides the repositories of MBaseManager,
    /// each names the adapter that writes the data of a location.
    /// </summary>
    public abstract class MUpdateableManager<IdentifierType, DataType> : MBaseManager<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        protected abstract IMGenericUpdateableAdapter<IdentifierType, DataType> getUpdateableAdapter(ILocation location);
    }
}
