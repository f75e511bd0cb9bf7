/*
 * Checks the observer subject: registering events, subscribing observers and callbacks, raising
 * events synchronously and through an async decorator, sending exception notices, and flattening
 * composite events. Also checks transaction controllers: nested property transactions hold their
 * PropertyChanged notices until the outer commit, operation transactions end in a given group, and
 * a transaction part can be ended only once.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.Exceptions;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.ASDesignPatterns
{
    public class ObserverAndTransactionTests
    {
        // A subject as the domain classes derive it, with its events registered in the constructor.
        class WeatherSubject : ASCallbackSubject
        {
            /// <summary>
            /// The name string is what identifies the event. A different ASEvent instance with the
            /// same name is treated as this event.
            /// </summary>
            public static readonly ASEvent DataAvailable = new ASEvent("WeatherSubject::DataAvailable");
            public WeatherSubject() { RegisterEvent(DataAvailable); }
            /// <summary>
            /// This exposes the subject's exception notification so a test can trigger it.
            /// </summary>
            public void Fail(ASObserverException ex) { SendExceptionNotification(ex); }
        }

        /// <summary>
        /// Records each update and the thread it ran on, and sets Done so the async test can wait
        /// for the call.
        /// </summary>
        class Recorder : IObserver
        {
            public readonly List<Tuple<IEvent, EventArgs>> Updates = new List<Tuple<IEvent, EventArgs>>();
            public int ThreadId;
            public readonly ManualResetEventSlim Done = new ManualResetEventSlim();
            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
            {
                Updates.Add(Tuple.Create(raisedEvent, args));
                ThreadId = Thread.CurrentThread.ManagedThreadId;
                Done.Set();
                return true;
            }
            public ASException Received;
            public void OnExceptionoccurred(ASException ex) { Received = ex; }
        }

        [Fact]
        public void RaisedEventReachesSubscribedObserverWithItsArgs()
        {
            var subject = new WeatherSubject();
            var observer = new Recorder();
            subject.Subscribe(observer, WeatherSubject.DataAvailable);
            var args = new ASProgressEventArgs(40);

            // A new instance carrying the registered name is accepted for raising.
            Assert.True(subject.RaiseEvent(new ASEvent("WeatherSubject::DataAvailable"), args));

            Assert.Single(observer.Updates);
            // observers compare the raised event with the owner's static event, which is matched by name
            Assert.True(observer.Updates[0].Item1.Equals(WeatherSubject.DataAvailable));
            Assert.Same(args, observer.Updates[0].Item2);
        }

        [Fact]
        public void SubscriptionRulesAndErrors()
        {
            var subject = new WeatherSubject();
            var observer = new Recorder();
            var unknown = new ASEvent("WeatherSubject::Unknown");
            // An event that was never registered can be neither raised nor subscribed to. The
            // error message names the event.
            Assert.Throws<ASObserverException>(() => subject.RaiseEvent(unknown));
            var notRegistered = Assert.Throws<ASObserverException>(() => subject.Subscribe(observer, unknown));
            Assert.Contains("WeatherSubject::Unknown", notRegistered.Message);
            // A second registration under an existing name is rejected.
            Assert.Throws<ASObserverException>(() => subject.RegisterEvent(new ASEvent("WeatherSubject::DataAvailable")));

            subject.Subscribe(observer, WeatherSubject.DataAvailable);
            // Subscribing the same observer to the same event twice is rejected, and the message
            // names the event.
            var twice = Assert.Throws<ASObserverException>(() => subject.Subscribe(observer, WeatherSubject.DataAvailable));
            Assert.Contains("WeatherSubject::DataAvailable", twice.Message);

            subject.StopNotify = true;
            // While StopNotify is set, RaiseEvent returns false.
            Assert.False(subject.RaiseEvent(WeatherSubject.DataAvailable));
            subject.StopNotify = false;
            subject.Unsubscribe(observer, WeatherSubject.DataAvailable);
            subject.RaiseEvent(WeatherSubject.DataAvailable);
            // Nothing was delivered, neither during StopNotify nor after Unsubscribe.
            Assert.Empty(observer.Updates);
        }

        [Fact]
        public void AsyncObserverIsUpdatedOnAnotherThread()
        {
            var subject = new WeatherSubject();
            var observer = new Recorder();
            // The decorator wraps the recorder. The later thread-id check shows that Update runs
            // on a thread other than the one raising the event.
            subject.Subscribe(new AsyncObserverDecorater(observer), WeatherSubject.DataAvailable);

            Assert.True(subject.RaiseEvent(WeatherSubject.DataAvailable));

            Assert.True(observer.Done.Wait(60000)); // the thread pool may be busy with other tests
            Assert.NotEqual(Thread.CurrentThread.ManagedThreadId, observer.ThreadId);
        }

        [Fact]
        public void CallbackIsCalledUntilUnsubscribed()
        {
            var subject = new WeatherSubject();
            var calls = new List<EventArgs>();
            // The same delegate instance is later passed to Unsubscribe to remove it.
            ASyncUpdate callback = a => { calls.Add(a); return true; };
            subject.SubscribeWithCallBack(callback, WeatherSubject.DataAvailable);

            subject.RaiseEvent(WeatherSubject.DataAvailable, EventArgs.Empty);
            subject.Unsubscribe(callback, WeatherSubject.DataAvailable);
            subject.RaiseEvent(WeatherSubject.DataAvailable, EventArgs.Empty);

            // Only the raise made before Unsubscribe reached the callback.
            Assert.Equal(new[] { EventArgs.Empty }, calls);
        }

        [Fact]
        public void ExceptionNoticeGoesToObserversOfThatType()
        {
            var subject = new WeatherSubject();
            var observer = new Recorder();
            ASObserverException got = null;
            // The type argument selects which exception type is delivered. Both the observer and
            // the lambda receive the same instance.
            subject.RegisterForExceptionNotification<ASObserverException>(observer);
            subject.RegisterForExceptionNotification<ASObserverException>(e => got = e);
            var ex = new ASObserverException("weather feed lost");

            subject.Fail(ex);

            Assert.Same(ex, observer.Received);
            Assert.Same(ex, got);
        }

        [Fact]
        public void CompositeEventFlattensNestedCompositesAndRejectsNull()
        {
            var a = new ASEvent("A");
            var inner = new ASCompositeEvent("Inner", new ASEvent("B"));
            inner.AddEvent(new ASEvent("C"));
            var composite = new ASCompositeEvent("Outer", a);

            composite.AddEvent(inner);

            // The nested composite's B and C are flattened into the outer list after A. Each entry
            // is a tuple whose Item1 is the event.
            Assert.Equal(new[] { "A", "B", "C" }, composite.Events.ConvertAll(e => e.Item1.Name));
            // A composite cannot start from a null event.
            Assert.Throws<ASObserverException>(() => new ASCompositeEvent("Empty", null));
        }

        /// <summary>
        /// GetPropertyEventHandler hands out the PropertyChanged delegate itself, because an event
        /// can only be invoked from inside its own class.
        /// </summary>
        class Entity : INotifyPropertyTransactionEnabledObject
        {
            public ITransactionController TransactionController { get; set; }
            public event PropertyChangedEventHandler PropertyChanged;
            public PropertyChangedEventHandler GetPropertyEventHandler() { return PropertyChanged; }
        }

        [Fact]
        public void PropertyChangesOfNestedTransactionsAreRaisedAtOuterCommit()
        {
            var controller = new ASInotifyEnabledTransactionController();
            var entity = new Entity { TransactionController = controller };
            var changed = new List<string>();
            ASTransactionEndedEventArgs ended = null;
            entity.PropertyChanged += (s, e) => changed.Add(e.PropertyName);
            controller.TransactionEnded += (s, e) => ended = e;

            // The outer transaction covers Fuel and the inner one covers Route and Level.
            using (var outer = ASPropertyAutoTransaction.BeginTransaction(entity, "Fuel"))
            {
                using (var inner = ASPropertyAutoTransaction.BeginTransaction(entity, "Route", "Level"))
                    inner.Commit();
                using (ASAutoOperationTransaction.BeginTransaction(entity, "Recalculate"))
                {
                    // left without Commit: aborted on Dispose, so its notices are dropped
                }
                // The inner transaction has committed, yet nothing has been raised, because the
                // outer transaction is still open.
                Assert.Empty(changed);
                outer.Commit();
            }

            // The inner names come first, then the outer's. The aborted operation adds nothing,
            // and the count of 2 covers only the two committed property transactions.
            Assert.Equal(new[] { "Route", "Level", "Fuel" }, changed);
            Assert.Equal(2, ended.NumberOfTransactionEvents);
        }

        /// <summary>
        /// An empty subclass is enough here, because the check below only compares the group
        /// instance.
        /// </summary>
        class RouteGroup : ASDataChangedGroup { }

        [Fact]
        public void GroupedOperationTransactionEndsInItsGroup()
        {
            // The plain controller, without PropertyChanged support, still raises
            // TransactionEnded.
            var controller = new ASTransactionController();
            var entity = new Entity { TransactionController = controller };
            var route = new RouteGroup();
            ASTransactionEndedEventArgs ended = null;
            controller.TransactionEnded += (s, e) => ended = e;

            using (var transaction = ASAutoOperationTransaction.BeginTransaction(entity, route, "Reroute"))
                transaction.Commit();

            // The single event args of the ended transaction carry the same group instance that
            // was passed to BeginTransaction.
            Assert.Same(route, ended.EventArgs.Single().DataChangedGroup);
        }

        [Fact]
        public void TransactionPartEndsOnlyOnce()
        {
            // The part comes straight from the controller, with no entity involved.
            var part = new ASTransactionController().BeginTransaction(new ASOperationEventArgs("Op"));
            part.Commit();
            // After the part has ended, both a second Commit and an Abort throw
            // InvalidOperationException.
            Assert.Throws<InvalidOperationException>(() => part.Commit());
            Assert.Throws<InvalidOperationException>(() => part.Abort());
        }
    }
}
