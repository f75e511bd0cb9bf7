/*
 * Collects warnings, information messages and critical errors from the info/error controller
 * singleton into Messages, newest first, keeping only those the derived class accepts. The
 * constructor creates the list and subscribes this instance, the controller then calls Update for
 * each event, and OnClose unsubscribes and empties the list.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using CErrorController.Events;
using Meziantou.Framework.WPF.Collections;
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Base viewmodel that collects the warnings, informations and critical errors of the info/error controller
    /// which the derived viewmodel wants to show.
    /// </summary>
    public abstract class MessageLogViewModel : ASViewModelBase, IObserver
    {
        protected abstract bool IsDataAvailable { get; }

        /// <summary>
        /// Decides whether the given message is added to <see cref="Messages"/>.
        /// </summary>
        protected abstract bool ShouldIHandleMessage(ASErrorMessage message);

        public MessageLogViewModel()
        {
            Messages = new ConcurrentObservableCollection<ASErrorMessage>();
            CInfoErrorController.Instance.Subscribe(this, null, false);
        }

        public override void OnClose()
        {
            base.OnClose();
            // Unsubscribing before Clear means later controller events no longer reach Update to
            // refill the list.
            CInfoErrorController.Instance.Unsubscribe(this, null);
            Messages.Clear();
        }

        /// <summary>
        /// The collected messages, newest first.
        /// </summary>
        public ConcurrentObservableCollection<ASErrorMessage> Messages { get; }

        #region IObserver Implementation

        public virtual bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // Any other event leaves the list untouched and is reported as handled by returning
            // true.
            if (!raisedEvent.Equals(CInfoErrorController.WarningAvailable) &&
                !raisedEvent.Equals(CInfoErrorController.InformationAvailable) &&
                !raisedEvent.Equals(CInfoErrorController.CriticalExceptionoccurred))
                return true;

            // A direct cast, so args of another type throws here; null args, or args without a
            // message, return false instead of true.
            var infoErrorArgs = (InfoErrorEventArgs)args;
            if (infoErrorArgs == null || infoErrorArgs.Message == null)
                return false;

            var message = infoErrorArgs.Message;
            if (!ShouldIHandleMessage(message))
                return true;

            try
            {
                // Index 0 keeps the newest first: messages A then B give [B, A]. An insert failure
                // is logged at debug level and Update still returns true.
                Messages.Insert(0, message);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug("Unexpected error occurred in Update method: " + Environment.NewLine + ex);
            }

            return true;
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        #endregion IObserver Implementation
    }
}
