using System;

namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    /// <summary>
    /// Default transaction part class.Know what transaction controller created it and can call commit and abort in the controller
    /// </summary>
    public class ASTransactionPart : ITransactionPart
    {
        private ITransactionController m_transactionController;

        public ASTransactionPart(ITransactionController transactionController, ASDataChangedEventArgs args)
        {
            EventArgs = args;
            m_transactionController = transactionController;
        }

        /// <summary>
        /// A part can be ended only once. Its controller is told right after the flag is set, since
        /// EndTransactionPart reads that flag.
        /// </summary>
        public void Commit()
        {
            if (IsCommitted)
            {
                throw new InvalidOperationException("Cannot commit: Transaction already committed!");
            }

            if (IsAborted)
            {
                throw new InvalidOperationException("Cannot commit: Transaction has been aborted!");
            }

            // Set before the controller call, because EndTransactionPart decides from IsCommitted
            // whether to queue the part or throw.
            IsCommitted = true;
            m_transactionController.EndTransactionPart(this);
        }

        public void Abort()
        {
            if (IsCommitted)
            {
                throw new InvalidOperationException("Cannot abort: Transaction has been comitted");
            }

            if (IsAborted)
            {
                throw new InvalidOperationException("Cannot abort: Transaction has already been aborted!");
            }

            // Set before the controller call for the same reason. An aborted part is popped
            // without being queued, so its notices are dropped.
            IsAborted = true;
            m_transactionController.EndTransactionPart(this);
        }

        public bool IsCommitted { get; set; }

        public bool IsAborted { get; set; }

        public ASDataChangedEventArgs EventArgs { get; set; }
    }

    /// <summary>
    /// Implementation of Null Object pattern for transaction part. Does nothin uppon its usage but yet to the calling object we are still using it
    /// as a normal transaction part
    /// </summary>
    public class NoOpTransactionPart : ITransactionPart
    {
        public void Commit()
        {
            // Empty
        }

        public void Abort()
        {
            // Empty
        }

        /// <summary>
        /// Reporting committed keeps ASAutoTransaction.Dispose from calling Abort on a no-op part.
        /// </summary>
        public bool IsCommitted { get { return true; } }

        public bool IsAborted { get { return false; } }

        public ASDataChangedEventArgs EventArgs
        {
            get { return ASDataChangedEventArgs.Empty; }
        }
    }
}
