/*
 * Holds one operation as three values set in the constructor: the operation kind, the identifier
 * and the data. The properties have no setters, so none of them can be replaced after
 * construction.
 */
using System;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator.Managers
{
    /// <summary>
    /// One queued insert, update or delete of a transaction.
    /// </summary>
    public class MGenericTransactionOperation<IdentifierType, DataType> : IMTransactionOperation<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        /// <summary>
        /// No argument is checked; a null data or default identifier is stored as given.
        /// </summary>
        public MGenericTransactionOperation(TransactionOperation operation, IdentifierType identifier, DataType data)
        {
            Operation = operation;
            Identifier = identifier;
            Data = data;
        }

        public IdentifierType Identifier { get; }

        public DataType Data { get; }

        public TransactionOperation Operation { get; }
    }
}
