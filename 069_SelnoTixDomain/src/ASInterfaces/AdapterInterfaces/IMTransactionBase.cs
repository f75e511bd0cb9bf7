/*
 * Groups operations on one key and data type: operations are added one at a time with Add, and
 * Execute is the call that acts on them.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMTransactionBase<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        void Execute();

        void Add(IMTransactionOperation<IdentifierType, DataType> operation);
    }
}
