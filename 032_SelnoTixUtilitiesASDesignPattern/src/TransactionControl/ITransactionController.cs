/*
 * Contract for a controller that opens transaction parts from data-change arguments, is told when
 * each part ends, and raises start and end events.
 */
namespace SelnoTix.Utilities.ASDesignPatterns.TransactionControl
{
    public interface ITransactionController
    {
        ITransactionPart BeginTransaction(ASDataChangedEventArgs args);
        void EndTransactionPart(ITransactionPart transaction);

        event ASTransactionController.TransactionEndedHandler TransactionEnded;
        event ASTransactionController.TransactionStartedHandler TransactionStarted;
    }
}
