namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    using System.Collections.Generic;
    using System.ComponentModel;
    /// <summary>
    /// Transaction controller that builds upon INotifyPropertyChanged, and raises this when a transaction container INotifypropertyargs has been completed
    /// </summary>
    public class ASInotifyEnabledTransactionController : ASTransactionController
    {
        /// <summary>
        /// Raises INotifyPropertyChanged and the transaction end event should transaction part contains property arguments
        /// </summary>
        /// <param name="parts"></param>
        protected override void RaiseTransactionEndedEvent(IEnumerable<ITransactionPart> parts)
        {
            // Every part passed in must be an ASTransactionPart, or this cast throws. Only
            // committed parts arrive here, in commit order.
            foreach (ASTransactionPart part in parts)
            {
                if (part.EventArgs is ASPropertyChangedEventArgs)
                {
                    ASPropertyChangedEventArgs args = part.EventArgs as ASPropertyChangedEventArgs;
                    // PropertyChanged is raised for each property part before the general
                    // TransactionEnded event, so listeners of that event see updated bindings.
                    raisePropertyChanged(args);
                }
            }

            base.RaiseTransactionEndedEvent(parts);
        }

        private void raisePropertyChanged(ASPropertyChangedEventArgs args)
        {
            PropertyChangedEventHandler handler = args.Handler;

            // Duplicate names, whether within one part or across parts, are raised once per
            // occurrence.
            foreach (string propertyName in args.PropertyNames)
            {
                if (handler != null)
                {
                    handler(args.Sender, new PropertyChangedEventArgs(propertyName));
                }
            }
        }
    }
}
