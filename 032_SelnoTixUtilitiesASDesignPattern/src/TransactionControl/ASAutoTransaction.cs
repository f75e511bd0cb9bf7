namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    /// <summary>
    /// Base class for using-block transactions. Dispose aborts any part that was neither committed
    /// nor aborted, so leaving the block without Commit discards the part's notices.
    /// </summary>
    public abstract class ASAutoTransaction : IAutoTransaction
    {
#region Constructors

        // We don't allow construction of the auto transaction.
        // Users should use static constructors that creates the transaction using a type specific transaction controller
        protected ASAutoTransaction(INotifyPropertyTransactionEnabledObject transactionObject)
        {
            // A null controller is allowed. Every later call then does nothing instead of failing.
            m_transactionController = transactionObject.TransactionController;
        }
#endregion

#region Transaction story
        /// <summary>
        /// Creates a new transaction part for the given transaction controller using the given event arguments
        /// Always called from the constructor
        /// </summary>
        /// <param name="args"></param>
        protected virtual void initializeTransactionPart(ASDataChangedEventArgs args)
        {
            // Must run exactly once, from the derived constructor. A second call would start
            // another part and lose track of the first.
            if (m_transactionController != null)
            {
                m_transactionPart = m_transactionController.BeginTransaction(args);
            }
        }

        public void Abort()
        {
            if (m_transactionController != null)
            {
                m_transactionPart.Abort();
            }
        }

        public void Commit()
        {
            if (m_transactionPart != null)
            {
                m_transactionPart.Commit();
            }
        }

        /// <summary>
        /// Called when the object is disposed. Aborts the transaction if not committed.
        /// </summary>
        public void Dispose()
        {
            // Avoids ending a part twice. ASTransactionPart throws if it is aborted after it was
            // committed or already aborted.
            if ((m_transactionPart != null) && !m_transactionPart.IsAborted && !m_transactionPart.IsCommitted)
            {
                Abort();
            }

            // Dropping both references makes repeated Dispose calls harmless.
            m_transactionPart = null;
            m_transactionController = null;
        }

        protected ITransactionController m_transactionController;
        protected ITransactionPart m_transactionPart;

#endregion

    }
}
