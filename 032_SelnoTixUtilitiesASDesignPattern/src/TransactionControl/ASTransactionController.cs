/*
 * Groups nested transaction parts into one outer transaction and reports its outcome in a single
 * ended event. BeginTransaction pushes each new part onto an active stack. A part's Commit or
 * Abort calls back into EndTransactionPart, which pops the part and queues it if committed. When
 * the stack empties, the queued parts go to RaiseTransactionEndedEvent, which subclasses may
 * extend. Both collections are guarded by m_TransactionLock, and events are raised after the lock
 * is released. NoOpTransactionController is the null-object alternative.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    /// <summary>
    /// The default transaction controller. Keeps track of nested transaction parts and raises the transaction ended event
    /// when the outermost part has been ended.
    /// </summary>
    public class ASTransactionController : ITransactionController
    {
        #region Declarations

        public delegate void TransactionEndedHandler(object sender, ASTransactionEndedEventArgs args);

        public delegate void TransactionStartedHandler(object sender, ASTransactionStartedEventArgs args);

        public event TransactionStartedHandler TransactionStarted;

        /// <summary>
        /// Raised once per outermost transaction, not once per part.
        /// </summary>
        public event TransactionEndedHandler TransactionEnded;

        #endregion

        #region Instance methods

        public ITransactionPart BeginTransaction(ASDataChangedEventArgs args)
        {
            var transPart = CreateTransactionPart(args);

            ASTransactionStartedEventArgs eventArgs = new ASTransactionStartedEventArgs(args);

            lock (m_TransactionLock)
            {
                // Null only before the first transaction. After a batch ends, the collections are
                // emptied but kept, so later parts are pushed directly.
                if (m_activeTransactionParts == null)
                {
                    initializeTransaction(transPart);
                }
                else
                {
                    m_activeTransactionParts.Push(transPart);
                }
            }


            // Raised for every part, nested ones included, and outside the lock, so handlers run
            // without holding it.
            RaiseTransactionStartedEvent(eventArgs);

            return transPart;
        }

        public void EndTransactionPart(ITransactionPart part)
        {
            IEnumerable<ITransactionPart> parts = null;

            lock (m_TransactionLock)
            {
                if (part.IsCommitted)
                {
                    // Pops the top of the active stack and queues it. Example: A begins, nested B
                    // begins, then B commits (queue [B], stack [A]). A then commits (queue [B, A],
                    // stack empty), so the ended event lists B before A.
                    m_commitedTransactionParts.Enqueue(m_activeTransactionParts.Pop());
                }
                else
                {
                    if (part.IsAborted)
                    {
                        // An aborted part is popped and discarded, so its args never appear in the
                        // ended event; parts that committed are still reported.
                        m_activeTransactionParts.Pop();
                    }
                    else
                    {
                        if (m_activeTransactionParts == null)
                        {
                            throw new System.InvalidOperationException("No active transaction to end");
                        }

                        if (m_activeTransactionParts.Peek() != part)
                        {
                            throw new System.InvalidOperationException("Given part is not most recently started transaction part!");
                        }

                        // A part that is neither committed nor aborted is always an error; the two
                        // checks above only pick a more specific message.
                        throw new System.ArgumentException("Transaction part must have been either comitted or aborted!");
                    }
                }

                // The outermost part has ended. The queue is copied out and both collections are
                // cleared, so the next BeginTransaction starts a new batch.
                if (m_activeTransactionParts.Count == 0)
                {
                    parts = m_commitedTransactionParts.ToList();
                    m_commitedTransactionParts.Clear();
                    m_activeTransactionParts.Clear();
                }
            }
            // Null while outer parts are still open, in which case nothing is raised.
            if (parts != null)
            {
                RaiseTransactionEndedEvent(parts);
            }
        }

        protected virtual void RaiseTransactionEndedEvent(IEnumerable<ITransactionPart> parts)
        {
            // Keeps queue order. The list is empty if every part aborted, and TriggerEvent then
            // returns null.
            var args = new ASTransactionEndedEventArgs(parts.Select(trans => trans.EventArgs).ToList());
            if (TransactionEnded != null)
            {
                TransactionEnded(this, args);
            }
        }

        protected virtual void RaiseTransactionStartedEvent(ASTransactionStartedEventArgs transStartedArgs)
        {
            if (TransactionStarted != null)
            {
                TransactionStarted(this, transStartedArgs);
            }
        }

        protected virtual ITransactionPart CreateTransactionPart(ASDataChangedEventArgs args)
        {
            return new ASTransactionPart(this, args);
        }

        private void initializeTransaction(ITransactionPart part)
        {
            // Monitor locks are re-entrant, so taking the lock again when called from within
            // BeginTransaction does not block.
            lock (m_TransactionLock)
            {
                m_activeTransactionParts = new Stack<ITransactionPart>();
                m_commitedTransactionParts = new Queue<ITransactionPart>();
                m_activeTransactionParts.Push(part);
            }
        }

        private void cleanUpTransaction()
        {
            lock (m_TransactionLock)
            {
                m_commitedTransactionParts = null;
                m_activeTransactionParts = null;
            }
        }

        /// <summary>
        /// Protected so subclasses can synchronise on the same lock.
        /// </summary>
        protected object m_TransactionLock = new object();

        private Stack<ITransactionPart> m_activeTransactionParts;
        private Queue<ITransactionPart> m_commitedTransactionParts;

        #endregion
    }

    /// <summary>
    /// Implementation of Null object pattern. Can be substituted for real transaction controller to switch off transaction control.
    /// This will create transactionparts which will not cause events.
    ///  </summary>
    public class NoOpTransactionController : ITransactionController
    {
        public NoOpTransactionController()
        {
        }

        public ITransactionPart BeginTransaction(ASDataChangedEventArgs args)
        {
            // Each call returns a new part whose Commit and Abort do nothing; this class never
            // raises its two events.
            return new NoOpTransactionPart();
        }

        public void EndTransactionPart(ITransactionPart transaction)
        {
            // Just ignored.
        }

        public event ASTransactionController.TransactionEndedHandler TransactionEnded;

        public event ASTransactionController.TransactionStartedHandler TransactionStarted;
    }
}
