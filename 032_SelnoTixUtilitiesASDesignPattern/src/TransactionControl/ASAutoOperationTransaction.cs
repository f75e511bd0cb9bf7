namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    ///  <summary>
    ///  Class implementing a automated version of using/will dispose transaction control for easier concept of operation transactions. This will automatically starts a transaction
    ///  and ends it when Dispose occures
    /// </summary>
    public class ASAutoOperationTransaction : ASAutoTransaction
    {
        /// <summary>
        /// Shortcut for the constructor below. The transaction starts as soon as the object exists,
        /// so wrap it in a using block and call Commit before the block ends.
        /// </summary>
        public static ASAutoOperationTransaction BeginTransaction(INotifyPropertyTransactionEnabledObject sender, string operationName)
        {
            return new ASAutoOperationTransaction(sender, operationName);
        }

        /// <summary>
        /// Initializes a new instance of the ASAutoOperationTransaction class.
        /// </summary>
        /// <param name="sender">The notifying object.</param>
        /// <param name="operationName">Name of the operation.</param>
        public ASAutoOperationTransaction(INotifyPropertyTransactionEnabledObject sender, string operationName)
            : this(sender, ASDataChangedGroup.DefaultGroup, operationName)
        {

        }

        /// <summary>
        /// Shortcut for the grouped constructor below. The returned object has already begun its
        /// transaction part.
        /// </summary>
        public static ASAutoOperationTransaction BeginTransaction(INotifyPropertyTransactionEnabledObject sender, ASDataChangedGroup group, string operationName)
        {
            return new ASAutoOperationTransaction(sender, group, operationName);
        }

        /// <summary>
        /// Initializes a new instance of the ASAutoOperationTransaction class.
        /// </summary>
        /// <param name="sender">The notifying object.</param>
        /// <param name="group">Transaction group. Used in cases where multiple aggregators register on the same transaction controller.</param>
        /// <param name="operationName">Name of the operation.</param>
        public ASAutoOperationTransaction(INotifyPropertyTransactionEnabledObject sender, ASDataChangedGroup group, string operationName)
            : base (sender)
        {
            // The operation args carry the given group and no properties. On completion they show
            // up only in the ended event's list and never raise PropertyChanged.
            ASOperationEventArgs args = new ASOperationEventArgs(operationName, group);
            // If the sender has no transaction controller, no part is created, and Commit and
            // Dispose do nothing.
            initializeTransactionPart(args);
        }
    }

}
