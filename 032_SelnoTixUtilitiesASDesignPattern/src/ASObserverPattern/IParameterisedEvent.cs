/*
 * An event that also carries a readable and writable value of type T.
 */
namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public interface IParameterisedEvent<T> : IEvent
    {
        T Parameter
        {
            get;
            set;
        }
    }
}
