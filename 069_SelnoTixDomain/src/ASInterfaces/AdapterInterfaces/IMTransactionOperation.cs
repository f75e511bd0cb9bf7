/*
 * Describes a single change to keyed data: the key it targets, the data it carries, and whether it
 * inserts, updates or deletes. All three are read-only.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public enum TransactionOperation
    {
        Insert,
        Update,
        Delete
    }

    public interface IMTransactionOperation<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        IdentifierType Identifier { get; }

        DataType Data { get; }

        TransactionOperation Operation { get; }
    }
}
