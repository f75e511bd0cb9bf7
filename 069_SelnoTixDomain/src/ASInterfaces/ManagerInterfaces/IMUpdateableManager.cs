/*
 * Changes keyed data at a location, either by single inserts, updates and deletes, or through a
 * transaction started for that location that groups several operations.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMUpdateableManager<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        void Insert(ILocation location, DataType data);

        void Update(ILocation location, DataType data);

        void Delete(ILocation location, DataType data);

        IMTransactionBase<IdentifierType, DataType> StartTransaction(ILocation location);
    }
}
