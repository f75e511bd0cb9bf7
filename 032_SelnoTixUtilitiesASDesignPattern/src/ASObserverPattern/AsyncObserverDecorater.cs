/*
 * Wraps another observer and forwards both calls to it unchanged. Its type alone makes
 * ASSubject.NotifyObserver run the update on a background task and report success at once.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public class AsyncObserverDecorater : IObserver
    {
        readonly IObserver m_Observer;

        public AsyncObserverDecorater(IObserver observer)
        {
            m_Observer = observer;
        }

        public bool Update(ISubject source, IEvent raisedEvent, System.EventArgs args = null)
        {
            return m_Observer.Update(source, raisedEvent, args);
        }

        public void OnExceptionoccurred(ASException ex)
        {
            m_Observer.OnExceptionoccurred(ex);
        }
    }
}
