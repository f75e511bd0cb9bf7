namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// Event args with extra information regarding the transaction group that generated this event
    /// </summary>
    public class ASDataChangedEventArgs : System.EventArgs
    {
        /// <summary>
        /// Parameterless args always belong to the default group. Subclasses may replace the group
        /// through the protected setter.
        /// </summary>
        public ASDataChangedEventArgs()
        {
            DataChangedGroup = ASDataChangedGroup.DefaultGroup;
        }
        /// <summary>
        /// The transaction group
        /// </summary>
        public ASDataChangedGroup DataChangedGroup { get; protected set; }

        /// <summary>
        /// One shared instance, returned for every no-op part. It is a writable static field, so
        /// reassigning it affects every user.
        /// </summary>
        public static ASDataChangedEventArgs Empty = new ASDataChangedEventArgs();
    }

    /// <summary>
    /// Transaction group. Transactions created with a given group only affect listeners listening on the same event group
    /// </summary>
    public abstract class ASDataChangedGroup
    {
        protected ASDataChangedGroup()
        {
        }

        /// <summary>
        /// A single shared default group. Groups have no value equality, so only this exact
        /// instance counts as the default.
        /// </summary>
        public static ASDataChangedGroup DefaultGroup = new ASDefaultDataChangedGroup();
    }

    /// <summary>
    /// The default event group.
    /// </summary>
    public sealed class ASDefaultDataChangedGroup : ASDataChangedGroup
    {
        public ASDefaultDataChangedGroup()
        {
        }
    }

    /// <summary>
    /// Event args class wrapping an operation
    /// </summary>
    public class ASOperationEventArgs : ASDataChangedEventArgs
    {
        private string m_OperationName;

        public ASOperationEventArgs(string operationName)
        {
            m_OperationName = operationName;
        }

        public ASOperationEventArgs(string operationName, ASDataChangedGroup group)
            : this(operationName)
        {
            DataChangedGroup = group;
        }

        public string OperationName
        {
            get { return m_OperationName; }
        }
    }

    /// <summary>
    /// Event args for triggering INotifyPropertyChanged. Implemented to allow notification of an object created by
    /// the 'using ASPropertyAutoTransaction'
    /// </summary>
    public class ASPropertyChangedEventArgs : ASDataChangedEventArgs
    {
        /// <summary>
        /// The list is stored as given, not copied. Changing it before the transaction ends changes
        /// which properties are raised.
        /// </summary>
        public ASPropertyChangedEventArgs(object sender, PropertyChangedEventHandler handler, List<string> propertyNames, ASDataChangedGroup group)
        {
            this.sender = sender;
            this.handler = handler;
            this.propertyNames = propertyNames;
            this.DataChangedGroup = group;
        }

        public object Sender { get { return sender; } }

        public PropertyChangedEventHandler Handler { get { return handler; } }

        public List<string> PropertyNames { get { return propertyNames; } }

        public override string ToString()
        {
            // For example, names "A" and "B" on sender X give "Sender: X, propertyName: A;B".
            return string.Format("Property changed event args. Sender: {0}, propertyName: {1}", this.Sender, string.Join(";", PropertyNames));
        }

        private object sender;
        private PropertyChangedEventHandler handler;
        private List<string> propertyNames;
    }

    /// <summary>
    /// Event args for event on ASTransactionController informing listeners when a transaction has completed
    /// </summary>
    public class ASTransactionEndedEventArgs : System.EventArgs
    {
        private List<ASDataChangedEventArgs> m_eventArgs;

        /// <summary>
        /// The list is stored as given. The controller passes a fresh list for each ended
        /// transaction.
        /// </summary>
        public ASTransactionEndedEventArgs(List<ASDataChangedEventArgs> eventArgs)
        {
            m_eventArgs = eventArgs;
        }

        /// <summary>
        /// Get the list of eventargs for all the transaction part completing the transaction
        /// </summary>
        public List<ASDataChangedEventArgs> EventArgs { get { return m_eventArgs; } }


        /// <summary>
        /// Gets the number of transaction part completing the transaction
        /// </summary>
        public int NumberOfTransactionEvents { get { return m_eventArgs.Count; } }

        /// <summary>
        /// Gets the event args for the first part of the transaction
        /// </summary>
        public ASDataChangedEventArgs TriggerEvent
        {
            get
            {
                // Callers get null when no part committed, for example when every part of the
                // transaction was aborted.
                if (m_eventArgs.Count == 0)
                {
                    SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(ASTransactionEndedEventArgs))
                    .Warning("TriggerEvent: m_eventArgs empty!");
                    return null;
                }
                return m_eventArgs[0];
            }
        }
    }

    /// <summary>
    /// Wraps event args for event informing listeners of the begining of a transaction
    ///  </summary>
    public class ASTransactionStartedEventArgs
    {
        /// <summary>
        /// Holds the args of the part that just began, which may be a nested part rather than the
        /// outermost one.
        /// </summary>
        private System.EventArgs m_triggerEvent;

        public ASTransactionStartedEventArgs(System.EventArgs triggerEvent)
        {
            m_triggerEvent = triggerEvent;
        }

        public System.EventArgs TriggerEvent { get { return m_triggerEvent; } }
    }
}
