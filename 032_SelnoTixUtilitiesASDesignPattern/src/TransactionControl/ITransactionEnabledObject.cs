/*
 * Contract for objects holding a settable transaction controller, plus a property-change-notifying
 * variant that also returns its PropertyChanged handler through a method.
 */
namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    public interface ITransactionEnabledObject
    {
        ITransactionController TransactionController { get; set; }
    }

    public interface INotifyPropertyTransactionEnabledObject :
        ITransactionEnabledObject,
        System.ComponentModel.INotifyPropertyChanged
    {
        System.ComponentModel.PropertyChangedEventHandler
            GetPropertyEventHandler();
    }
}
