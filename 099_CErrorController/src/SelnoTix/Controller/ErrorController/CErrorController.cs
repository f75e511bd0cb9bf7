using System;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Controller.DataController;

namespace SelnoTix.Controller.ErrorController
{
    /// <summary>
    /// Event object when a handled exception is thrown
    /// </summary>
    public class ASExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// The error text string
        /// </summary>
        private string errorString;

        /// <summary>
        /// The exception
        /// </summary>
        private ASException exception;

        /// <summary>
        /// Constructor
        /// </summary>
        public ASExceptionEventArgs(string str, ASException ex)
            : base()
        {
            errorString = str;
            exception = ex;
        }

        /// <summary>
        /// The exception
        /// </summary>
        public ASException Exception
        {
            get
            {
                return exception;
            }
        }

        /// <summary>
        /// Error text
        /// </summary>
        public string ErrorText
        {
            get
            {
                return errorString;
            }
        }
    }

    /// <summary>
    /// This error controller handles Handled Exceptions. (That is all ASExceptions(SelnoTix Exceptions))
    ///
    /// Exceptions from third part and dlls should be logged and wrapped in an SelnoTix exception and passed to this controller
    ///
    /// Errortexts will be shown and exceptionargs will be passed to observers
    /// </summary>
    public class CErrorController : ASSubject
    {
        /// <summary>
        /// Exception queue
        /// Will contain all exceptions that are added to the controller since only one error text can be show at a time
        /// </summary>
        private System.Collections.Generic.Queue<ASException> m_exceptions;

        /// <summary>
        /// Set while an exception sent to the observers is being shown, until FinishedShowingException
        /// </summary>
        private bool m_showing;

        /// <summary>
        /// Default constructor
        /// </summary>
        private CErrorController() : base()
        {
            m_exceptions = new System.Collections.Generic.Queue<ASException>();

            RegisterEvent(HandledExceptionoccurred);
        }
       
        /// <summary>
        /// The queue is not locked, so adds and sends are expected on a single thread.
        /// </summary>
        public static readonly ASEvent HandledExceptionoccurred = new ASEvent("CDataController::HandledExceptionoccurred");
        public static readonly ASEvent FatalErroroccurred = new ASEvent("CErrorController:FatalErroroccurred");

        /// <summary>
        /// Adds an exception to show
        /// </summary>
        /// <param name="ex"></param>
        public void AddException(ASException ex)
        {
            m_exceptions.Enqueue(ex);
            sendAvailableExceptions();
        }

        /// <summary>
        /// Override base classes subscribe to call send if we already have exceptions available
        /// </summary>
        public override bool Subscribe(IObserver observer, IEvent whichEvent = null, bool allowSyncUpdate = false)
        {
            // allowSyncUpdate is always passed as false here, whatever the caller gives.
            if (base.Subscribe(observer, whichEvent,false) == false)
            {
                return false;
            }

            // A new subscriber to this event, or to all events, starts the queue. Only one queued
            // exception is sent per call.
            if (whichEvent == null || whichEvent.Equals(HandledExceptionoccurred))
            {
                sendAvailableExceptions();
            }

            return true;
        }

        /// <summary>
        /// Sends the next available Exception to all observers; they stay queued while nobody observes
        /// or while an earlier one is being shown
        /// </summary>
        private void sendAvailableExceptions()
        {
            if (!m_showing && m_exceptions.Count > 0 && NumberOfObservers(HandledExceptionoccurred) > 0)
            {
                m_showing = true;
                ASException ex = m_exceptions.Dequeue();

                //Get error text
                string message = CSimpleErrorTextParser.Instance.GetErrorText(ex);

                ASExceptionEventArgs eventArgs = new ASExceptionEventArgs(message, ex);
                NotifyObservers(HandledExceptionoccurred, eventArgs);
            }
        }

        /// <summary>
        /// Informs the CErrorController that it is allowed to call the next exception
        /// </summary>
        public void FinishedShowingException()
        {
            m_showing = false;
            sendAvailableExceptions();
        }

        /// <summary>
        /// Access the only instance of the error controller
        /// </summary>
        /// <value>The errorcontroller</value>
        public static CErrorController Instance
        {
            get 
            {
                return m_instance;
            }
        }

        /// <summary>
        /// This is the only instance of the Errorcontoller
        /// </summary>
        private static CErrorController m_instance = new CErrorController();

        /// <summary>
        /// Gets the error text for the exception and notifies observers with exception text and exception
        /// </summary>
        /// <param name="ex">The exception to notify observers about</param>
        protected void sendExceptionNotify(ASException ex)
        {
            //get attached errormessage
            string message = CSimpleErrorTextParser.Instance.GetErrorText(ex);

            //Notify observers
            NotifyObservers(HandledExceptionoccurred, new ASExceptionEventArgs(message, ex));
        }
    }
}
