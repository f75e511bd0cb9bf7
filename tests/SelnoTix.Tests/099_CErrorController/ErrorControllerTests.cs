/*
 * Checks the singleton hub that passes handled exceptions to subscribed views one at a time, and
 * checks that its data access resource texts are filled. A view subscribes for the
 * handled-exception event and keeps each argument it receives. The tests see that an exception
 * added early waits for a subscriber, and that a further exception is sent only after
 * FinishedShowingException. Both hub tests use the same singleton instance, so each unsubscribes
 * its view in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using CErrorController;
using SelnoTix.Domain.ASMediator.Exceptions;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;
using ErrorHub = SelnoTix.Controller.ErrorController.CErrorController;
using ASExceptionEventArgs = SelnoTix.Controller.ErrorController.ASExceptionEventArgs;

namespace SelnoTix.Tests.ErrorController
{
    public class ErrorControllerTests
    {
        // A view that shows the handled exceptions, as the program's views subscribe.
        class View : IObserver
        {
            public readonly List<EventArgs> Shown = new List<EventArgs>();
            /// <summary>
            /// Keeps every argument and returns true for each notification.
            /// </summary>
            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null) { Shown.Add(args); return true; }
            public void OnExceptionoccurred(ASException ex) { }
        }

        [Fact]
        public void HandledExceptionReachesTheViewWithItsText()
        {
            var view = new View();
            // Added before anybody observes, the exception waits for the first subscriber.
            var ex = new ASInvalidDataException("The aircraft file is damaged");
            ErrorHub.Instance.AddException(ex);
            // Subscribing delivers the exception added earlier right away, so view.Shown already
            // holds it when it is checked below.
            ErrorHub.Instance.Subscribe(view, ErrorHub.HandledExceptionoccurred);
            try
            {

                var shown = Assert.IsType<ASExceptionEventArgs>(Assert.Single(view.Shown));
                Assert.Same(ex, shown.Exception);
                // No text is kept for this exception type.
                Assert.Equal("An unkown error has occurred", shown.ErrorText);

                // Nothing else is queued.
                ErrorHub.Instance.FinishedShowingException();
                // Still one entry: finishing with an empty queue sends nothing.
                Assert.Single(view.Shown);
            }
            finally
            {
                ErrorHub.Instance.Unsubscribe(view);
            }
        }

        [Fact]
        public void AnExceptionAddedWhileAnotherIsShownWaitsUntilThatOneIsFinished()
        {
            var view = new View();
            ErrorHub.Instance.Subscribe(view, ErrorHub.HandledExceptionoccurred);
            try
            {
                var first = new ASInvalidDataException("The aircraft file is damaged");
                var second = new ASInvalidDataException("The crew file is damaged");
                ErrorHub.Instance.AddException(first);
                ErrorHub.Instance.AddException(second);
                // Only the first exception reaches the view while it is being shown; the second
                // stays queued.
                Assert.Same(first, Assert.IsType<ASExceptionEventArgs>(Assert.Single(view.Shown)).Exception);

                ErrorHub.Instance.FinishedShowingException();
                Assert.Equal(2, view.Shown.Count);
                Assert.Same(second, Assert.IsType<ASExceptionEventArgs>(view.Shown[1]).Exception);
                // Closes the second one too, as the view would after showing it.
                ErrorHub.Instance.FinishedShowingException();
            }
            finally
            {
                ErrorHub.Instance.Unsubscribe(view);
            }
        }

        [Fact]
        public void EveryDataAccessTextIsInTheResource()
        {
            // The designer class is internal; its texts are read as its properties read them.
            var texts = typeof(CInfoErrorController).Assembly.GetType("CErrorController.ErrorTexts.DataAccessTexts", true);
            // Resource designer properties are static and non-public, hence these binding flags;
            // the named warning must be among them.
            var properties = texts.GetProperties(BindingFlags.Static | BindingFlags.NonPublic);
            Assert.Contains(properties, p => p.Name == "WARN_INVALID_CREW_FILE");
            foreach (var property in properties)
            {
                // Only string properties hold texts, so the designer's other properties, such as
                // its culture, are skipped.
                if (property.PropertyType == typeof(string))
                {
                    Assert.False(string.IsNullOrEmpty((string)property.GetValue(null)), property.Name);
                }
            }
        }
    }
}
