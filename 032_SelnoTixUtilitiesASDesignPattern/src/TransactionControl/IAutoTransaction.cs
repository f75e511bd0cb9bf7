/*
 * A disposable transaction handle that can be explicitly committed or aborted.
 */
using System;

namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    public interface IAutoTransaction : IDisposable
    {
        void Abort();
        void Commit();
    }
}
