/*
 * Keeps one process-wide store of information, warning and critical messages and broadcasts each
 * to observers of the event for its level. SendMessage logs a message, stores it under a fresh
 * Guid and notifies. Subscribe replays stored messages of the subscribed kind, so late observers
 * still receive them. A background thread sweeps every timerIntervalSeconds and drops information
 * and warning messages older than the configured timeout, while critical ones stay until
 * RemoveNotification or UserHandledNotification is called. Every removal raises UserHandled, and
 * removals asked for while a Send is notifying are parked in messagesToRemove until the outermost
 * Send finishes.
 */
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController.Events;
using ASConfiguration;

namespace CErrorController
{
    public class CInfoErrorController : ASSubject
    {
        /// <summary>
        /// The extra names share the three base values, so any switch case on Information, Warning
        /// or Critical also catches them; for example ErrorLevel.WARN hits the Warning case in
        /// SendMessage, ConvertToSeverityLevel and SendUpdates.
        /// </summary>
        public enum ErrorLevel
        {
            Information,
            Warning,
            Critical,

            // The other names the callers post under.
            Info = Information, INFO = Information, information = Information, Inform = Information, Message = Information, Normal = Information, NONE = Information,
            WARNING = Warning, warning = Warning, WARN = Warning, UserWarning = Warning, eWarning = Warning, eWarningMessage = Warning,
            Error = Critical, ERROR = Critical, High = Critical, HIGH = Critical, Grave = Critical, CriticalException = Critical, CRITICAL = Critical, critical = Critical, CEFATAL = Critical, FLIGHTERROR = Critical
        };

        /// <summary>
        /// These static events are shared by the single instance. UserHandled carries an
        /// InfoErrorHandled with the removed id, and the other three carry an InfoErrorEventArgs.
        /// </summary>
        public static ASEvent UserHandled = new ASEvent("CInfoErrorController::InfoErrorHandled");
        public static ASEvent InformationAvailable = new ASEvent("CInfoErrorController::InformationAvailable");
        public static ASEvent WarningAvailable = new ASEvent("CInfoErrorController::WarningAvailable");
        public static ASEvent CriticalExceptionoccurred = new ASEvent("CInfoErrorController::CriticalExceptionoccurred");

        /// <summary>
        /// Stored messages keyed by InfoErrorIdent, guarded by collectionLock because both the
        /// sweep thread and callers read and change it.
        /// </summary>
        private readonly Dictionary<Guid, ASErrorMessage> infoErrors;
        /// <summary>
        /// Ids whose removal was requested during a Send. This list is guarded by
        /// removeCollectionLock together with isSending and sendDepth.
        /// </summary>
        private readonly List<Guid> messagesToRemove;
        private bool isSending;
        /// <summary>
        /// Counts Send calls currently notifying, so nested or concurrent sends keep isSending true
        /// until the last one ends.
        /// </summary>
        private int sendDepth;
        private static CInfoErrorController instance;
        private static readonly object instanceLock = new object();

        private readonly object removeCollectionLock = new object();

        private readonly object collectionLock = new object();

        private readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(CInfoErrorController));

        /// <summary>
        /// Sleep between two runs of DismissTimedOutMessages.
        /// </summary>
        private long timerIntervalSeconds = 10;
        /// <summary>
        /// Age after which information and warning messages are dropped; the constructor replaces
        /// it from configuration.
        /// </summary>
        private double messageTimeoutSeconds = 10;

        private CInfoErrorController()
        {
            // The timeout is read first, and the sweep thread is started last, after infoErrors
            // exists and the events are registered.
            InitializeTimer();
            infoErrors = new Dictionary<Guid, ASErrorMessage>();
            messagesToRemove = new List<Guid>();
            RegisterEvent(WarningAvailable);
            RegisterEvent(InformationAvailable);
            RegisterEvent(CriticalExceptionoccurred);
            RegisterEvent(UserHandled);
            StartCleanInfoMessages();
        }

        public static CInfoErrorController Instance
        {
            // The null check is locked, so only one instance and one sweep thread are created.
            get
            {
                lock (instanceLock)
                {
                    if (instance == null)
                    {
                        instance = new CInfoErrorController();
                    }
                    return instance;
                }
            }
        }

        private void InitializeTimer()
        {
            messageTimeoutSeconds = GetMessageTimeoutSeconds();
        }

        private double GetMessageTimeoutSeconds()
        {
            var timeout = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds;

            // Zero in configuration means the 10-second default. Negative values are clamped to 0;
            // for example, -5 gives 0, so a message goes at the first sweep after its ErrorTime.
            if (timeout == 0)
            {
                timeout = 10;
            }

            if (timeout < 0)
            {
                timeout = 0;
            }

            return timeout;
        }

        private void StartCleanInfoMessages()
        {
            // The Guid suffix keeps thread names distinct, and IsBackground stops the thread from
            // keeping the process alive at exit.
            var t = new Thread(() =>
            {
                while (true)
                {
                    try
                    {
                        Thread.Sleep(TimeSpan.FromSeconds(timerIntervalSeconds));
                        DismissTimedOutMessages();
                    }
                    catch(Exception ex)
                    {
                        // A failure in one sweep is logged, and the loop carries on with the next.
                        log.Warning("Exception when dismissing banner messages", ex);
                    }
                    
                }
            }) {IsBackground = true, Name = "CInfoErrorController.StartCleanInfoMessages" + Guid.NewGuid()};

            t.Start();
        }

        private void DismissTimedOutMessages()
        {
            List<Guid> removeMessages;

            // Keys are copied out under the lock and removed afterwards, so the dictionary isn't
            // changed while enumerated and UserHandled handlers run without collectionLock held.
            lock (collectionLock)
            {
                // A message is due once ErrorTime plus the timeout is earlier than UtcNow. With 10
                // s for both, a message posted 3 s after a sweep is due at 13 s but goes at the
                // next sweep, at 20 s, 17 s after posting.
                removeMessages = infoErrors.Where(information =>
                    (information.Value.SeverityLevel == SeverityLevel.Information ||
                     information.Value.SeverityLevel == SeverityLevel.Warning) &&
                    information.Value.ErrorTime.AddSeconds(messageTimeoutSeconds) < DateTime.UtcNow).Select(information => information.Key)
                    .ToList();
            }

            foreach (var guid in removeMessages)
            {
                // RemoveMessage is called directly, so these removals are not parked even while a
                // Send is notifying.
                RemoveMessage(guid);
            }
        }

        public Guid SendMessage(ErrorLevel level,string message, Guid? senderId = null)
        {
            // Only Critical is logged as a critical error; every other level goes to debug output.
            switch (level)
            {
                case ErrorLevel.Warning:
                    log.Debug($"Level:{level} Sender:{senderId} Message:{message}");
                    break;
                case ErrorLevel.Critical:
                    log.CriticalError(message);
                    break;
                case ErrorLevel.Information:
                    log.Debug($"Level:{level} Sender:{senderId} Message:{message}");
                    break;
                default:
                    log.Debug($"Level:{level} Sender:{senderId} Message:{message}");
                    break;
            }

            // A null senderId is stored as Guid.Empty.
            var errMessage = new ASErrorMessage
            {
                SeverityLevel = ConvertToSeverityLevel(level), 
                ErrorString = message,
                InfoErrorIdent = CreateGuid(),
                SenderId = senderId ?? Guid.Empty
            };
            
            // The message is stored before notifying, so it is kept even with no observers and is
            // replayed to later subscribers.
            lock (collectionLock)
            {
                infoErrors.Add(errMessage.InfoErrorIdent, errMessage);
            }
           
            SendUpdates(errMessage, level);

            // Callers keep this id to pass to RemoveNotification or UserHandledNotification.
            return errMessage.InfoErrorIdent;
        }

        private static SeverityLevel ConvertToSeverityLevel(ErrorLevel level)
        {
            switch (level)
            {
                case ErrorLevel.Information:
                    return SeverityLevel.Information;
                case ErrorLevel.Warning:
                    return SeverityLevel.Warning;
                case ErrorLevel.Critical:
                    return SeverityLevel.Critical;
                default:
                    return SeverityLevel.Information;
            }
        }

        private void SendUpdates(ASErrorMessage errMessage, ErrorLevel level)
        {
            // A level's event is sent only when it has observers. A cast integer outside the three
            // base values matches no case, so it is stored as information but not broadcast here.
            switch (level)
            {
                case ErrorLevel.Critical:
                    if (NumberOfObservers(CriticalExceptionoccurred) > 0)
                    {
                        Send(errMessage, CriticalExceptionoccurred);
                    }
                    break;
                case ErrorLevel.Warning:
                    if (NumberOfObservers(WarningAvailable) > 0)
                    {
                        Send(errMessage, WarningAvailable);
                    }
                    break;
                case ErrorLevel.Information:
                    if (NumberOfObservers(InformationAvailable) > 0)
                    {
                        Send(errMessage, InformationAvailable);
                    }
                    break;
            }
        }

        public override bool Subscribe(IObserver observer, IEvent whichEvent = null,bool allowSyncUpdate = false)
        {
            // A failed base subscription returns false with no replay.
            var success = base.Subscribe(observer, whichEvent,allowSyncUpdate);

            if (success == false)
            {
                return false;
            }
            
            // A subscription to all events replays every stored message: information first, then
            // warnings, then critical. Subscribing to UserHandled replays nothing.
            if (whichEvent == null)
            {
                SendInfoIfAvailable();
                SendWarningIfAvailable();
                SendCriticalIfAvailable();
            }
            else if (whichEvent == InformationAvailable)
            {
                SendInfoIfAvailable();
            }
            else if (whichEvent == CriticalExceptionoccurred)
            {
                SendCriticalIfAvailable();
            }
            else if (whichEvent == WarningAvailable)
            {
                SendWarningIfAvailable();
            }
            return true;
        }

        private void SendInfoIfAvailable()
        {
            List<ASErrorMessage> filteredMessages;

            // Matches are copied under the lock and sent outside it, so other threads aren't
            // blocked on collectionLock while observers run.
            lock (collectionLock)
            {
                filteredMessages = infoErrors.Values.Where(warnings =>
                    warnings.SeverityLevel == SeverityLevel.Information).ToList();
            }

            if (filteredMessages.Any())
            {
                foreach (var erMessage in filteredMessages)
                {

                    Send(erMessage, InformationAvailable);
                }
            }
        }

        private void SendWarningIfAvailable()
        {
            List<ASErrorMessage> filteredMessages;

            lock (collectionLock)
            {
                filteredMessages = infoErrors.Values.Where(warnings =>
                    warnings.SeverityLevel == SeverityLevel.Warning).ToList();
            }

            if (filteredMessages.Any())
            {
                foreach (var erMessage in filteredMessages)
                {

                    Send(erMessage, WarningAvailable);
                }
            }
        }

        /// <summary>
        /// If a Send is notifying, the id is parked and removed when the outermost Send ends;
        /// otherwise it is removed at once. isSending is checked under removeCollectionLock so the
        /// check agrees with Send's counter updates.
        /// </summary>
        public void RemoveNotification(Guid guid)
        {
            lock (removeCollectionLock)
            {
                if (isSending)
                {
                    messagesToRemove.Add(guid);
                    return;
                }
            }

            RemoveMessage(guid);
        }

        public void UserHandledNotification(Guid guid)
        {
            // Follows the same parking rule as RemoveNotification; both end in RemoveMessage and
            // raise UserHandled.
            lock (removeCollectionLock)
            {
                if (isSending)
                {
                    messagesToRemove.Add(guid);
                    return;
                }
            }

            RemoveMessage(guid);
        }

        private void RemoveMessage(Guid guid)
        {
            var messageRemoved = false;

            lock (collectionLock)
            {
                // An unknown or already removed id only logs a warning and raises no UserHandled,
                // so removing the same id twice notifies once.
                if (!infoErrors.ContainsKey(guid))
                {
                    log.Warning("Cannot remove error message, message not present in dictioanry");
                    return;
                }
                infoErrors.Remove(guid);
                messageRemoved = true;
            }

            if (messageRemoved)
            {
                // Observers are notified after collectionLock is released, so handlers can call
                // back into the controller.
                NotifyObservers(UserHandled, new InfoErrorHandled(guid));
            }
        }

        private Guid CreateGuid()
        {
            Guid guid;
            lock (collectionLock)
            {
                // A new Guid is drawn until it is not already a key in infoErrors.
                do
                {
                    guid = Guid.NewGuid();
                } while (infoErrors.ContainsKey(guid));

                return guid;
            }
        }

        /// <summary>
        /// Critical messages are replayed like the others but are never swept, so they stay until
        /// removed explicitly.
        /// </summary>
        private void SendCriticalIfAvailable()
        {
            List<ASErrorMessage> filteredMessages;

            lock (collectionLock)
            {
                filteredMessages =
                infoErrors.Values.Where(warnings => warnings.SeverityLevel == SeverityLevel.Critical).ToList();
            }

            if (filteredMessages.Any())
            {
                foreach (var erMessage in filteredMessages)
                {

                    Send(erMessage, CriticalExceptionoccurred);
                }
            }


        }

        private void Send(ASErrorMessage errMessage, ASEvent ev)
        {
            // The counter rises on every Send, including nested ones from an observer that posts
            // inside its handler. Depth goes 1, 2 and back to 1 with isSending still true; only
            // reaching 0 clears it.
            lock (removeCollectionLock)
            {
                sendDepth++;
                isSending = true;
            }

            try
            {
                NotifyObservers(ev, new InfoErrorEventArgs(errMessage));
            }
            finally
            {
                // This block runs even when an observer throws. The exception then propagates and
                // the draining below is skipped, leaving parked ids for the next completed Send.
                lock (removeCollectionLock)
                {
                    sendDepth--;
                    isSending = sendDepth > 0;
                }
            }
            
            List<Guid> deletedMessagesToRemove = new List<Guid>();

            // Only the Send that brings the depth to 0 drains parked ids. They are copied and
            // cleared under the lock, then removed outside it, and each removal raises
            // UserHandled.
            lock (removeCollectionLock)
            {
                if (!isSending && messagesToRemove.Count > 0)
                {
                    foreach (var guid in messagesToRemove)
                    {
                        deletedMessagesToRemove.Add(guid);
                    }
                    messagesToRemove.Clear();
                }
            }

            foreach (var guid in deletedMessagesToRemove)
            {
                RemoveMessage(guid);
            }
        }
    }
}
