/*
 * One part of a transaction: it can be committed or aborted, reports which has happened, and
 * exposes its data-change arguments.
 */
using System;

namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    public interface ITransactionPart
    {
        void Commit();
        void Abort();

        bool IsCommitted
        {
            get;
        }
        bool IsAborted
        {
            get;
        }

        ASDataChangedEventArgs EventArgs
        {
            get;
        }
    }
}
