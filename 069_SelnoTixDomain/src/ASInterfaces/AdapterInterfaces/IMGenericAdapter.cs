/*
 * Defines the read contract for keyed data. Each item type must be identifiable by the key type
 * and equatable to itself, and an adapter returns all items, or one item by key, and offers Clean.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMGenericAdapter<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        IEnumerable<DataType> GetAllData();

        DataType GetData(IdentifierType identifier);

        void Clean();
    }

    /// <summary>
    /// Adds StartTransaction, which returns an object that collects operations through Add and
    /// exposes Execute.
    /// </summary>
    public interface IMGenericUpdateableAdapter<IdentifierType, DataType> : IMGenericAdapter<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        IMTransactionBase<IdentifierType, DataType> StartTransaction();
    }
}
