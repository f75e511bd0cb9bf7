/*
 * An event is identified only by its Name, which ASSubject uses as its registration key.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public interface IEvent
    {
        string Name
        {
            get;
        }
    }
}
