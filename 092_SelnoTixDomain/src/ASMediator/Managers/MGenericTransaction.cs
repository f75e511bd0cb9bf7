/*
 * Queues insert, update and delete operations and replays them in order against abstract storage
 * hooks that subclasses implement. Execute takes a mutex, calls InitializeExecution, dispatches
 * each queued operation, then calls Commit. Any exception triggers Rollback and is rethrown.
 * FinalizeExecution and the mutex release run on every path. Nothing here clears the list, so
 * operations stay queued after Execute and a second call replays them.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator.Managers
{
    public abstract class MGenericTransaction<IdentifierType, DataType>
        : IMTransactionBase<IdentifierType, DataType>, IDisposable
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        List<IMTransactionOperation<IdentifierType, DataType>> m_operations;
        /// <summary>
        /// Unnamed, so it serializes Execute only among threads sharing this instance; the thread
        /// that holds it can wait on it again without blocking.
        /// </summary>
        Mutex                                                  m_mutex;


        protected abstract void InitializeExecution();
        protected abstract void Insert(IdentifierType identifier, DataType data);
        protected abstract void Update(IdentifierType identifier, DataType data);
        protected abstract void Delete(IdentifierType identifier, DataType data);
        protected abstract void Commit();
        protected abstract void Rollback();
        protected abstract void FinalizeExecution();

        public MGenericTransaction()
        {
            m_operations = new List<IMTransactionOperation<IdentifierType, DataType>>();
            m_mutex      = new Mutex();
        }


        public void Add(TransactionOperation operation, IdentifierType identifier, DataType data)
            => m_operations.Add(new MGenericTransactionOperation<IdentifierType, DataType>(operation, identifier, data));

        public void Add(IMTransactionOperation<IdentifierType, DataType> operation)
            => m_operations.Add(operation);

        public void Execute()
        {
            // An empty list returns before locking, so none of the hooks run, not even
            // InitializeExecution or FinalizeExecution.
            if (m_operations.Count == 0)
            {
                return;
            }

            try
            {
                m_mutex.WaitOne();

                InitializeExecution();

                foreach (IMTransactionOperation<IdentifierType, DataType> operation in m_operations)
                {
                    switch (operation.Operation)
                    {
                        case TransactionOperation.Insert:
                            Insert(operation.Identifier, operation.Data);
                            break;

                        case TransactionOperation.Update:
                            Update(operation.Identifier, operation.Data);
                            break;

                        case TransactionOperation.Delete:
                            Delete(operation.Identifier, operation.Data);
                            break;

                        default:
                            // An operation value outside the three cases aborts the batch; the
                            // catch below rolls back and rethrows this exception.
                            throw new NotImplementedException();
                    }
                }

                Commit();
            }
            catch (Exception)
            {
                // Rollback runs for any failure, including one from InitializeExecution or Commit,
                // and the bare throw then passes the original exception on with its stack trace.
                Rollback();
                
                throw;
            }
            finally
            {
                FinalizeExecution();
                
                // A Mutex must be released on the thread that acquired it, which holds here
                // because Execute runs synchronously; it is released after FinalizeExecution, so
                // the next caller never overlaps finalization.
                m_mutex.ReleaseMutex();
            }
        }


        public int Count
            => m_operations.Count;


        public void Dispose()
            => m_mutex?.Dispose();
    }
}
