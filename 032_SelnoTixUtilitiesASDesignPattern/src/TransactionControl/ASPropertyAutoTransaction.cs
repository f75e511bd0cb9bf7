using System.Linq;

namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    ///  <summary>
    ///  Class implementing a automated version of using/will dispose transaction control. This will automatically starts a transaction when the class is initialized
    ///  and ends it when Dispose occures
    /// </summary>
    public class ASPropertyAutoTransaction : ASAutoTransaction
    {

        /// <summary>
        /// Shortcut for the constructor below. Each name in propertyNames is raised once as
        /// PropertyChanged when the outermost transaction commits.
        /// </summary>
        public static ASPropertyAutoTransaction BeginTransaction(INotifyPropertyTransactionEnabledObject sender, params string[] propertyNames)
        {
            return new ASPropertyAutoTransaction(sender, propertyNames);
        }

        /// <summary>
        /// Initializes a new instance of the ASPropertyAutoTransaction class.
        /// </summary>
        /// <param name="sender">The notifying object.</param>
        /// <param name="propertyNames">Names of the changed properties.</param>
        public ASPropertyAutoTransaction(INotifyPropertyTransactionEnabledObject sender, params string[] propertyNames)
            : this(sender, ASDataChangedGroup.DefaultGroup, propertyNames)
        {

        }

        /// <summary>
        /// Same as above, but the change notices are tagged with the given group.
        /// </summary>
        public static ASPropertyAutoTransaction BeginTransaction(INotifyPropertyTransactionEnabledObject sender, ASDataChangedGroup group, params string[] propertyNames)
        {
            return new ASPropertyAutoTransaction(sender, group, propertyNames);
        }

        /// <summary>
        /// Initializes a new instance of the ASPropertyAutoTransaction class.
        /// </summary>
        /// <param name="sender">The notifying object.</param>
        /// <param name="group">Transaction group. Used in cases where multiple aggregators register on the same transaction controller.</param>
        /// <param name="propertyNames">Names of the changed properties.</param>
        public ASPropertyAutoTransaction(INotifyPropertyTransactionEnabledObject sender, ASDataChangedGroup group, params string[] propertyNames)
            : base(sender)
        {
            // The handler is read from the sender now, while the transaction begins. Handlers
            // attached later are not called for this part. A null propertyNames array throws here
            // in ToList.
            var args = new ASPropertyChangedEventArgs(sender, sender.GetPropertyEventHandler(), propertyNames.ToList(), group);
            initializeTransactionPart(args);
        }
    }
}
