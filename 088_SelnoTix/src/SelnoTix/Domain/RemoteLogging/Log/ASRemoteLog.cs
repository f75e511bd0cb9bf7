/*
 * Implements log4net's ILog by sending every message, whatever its level, to a remote
 * error-feedback web service instead of to log4net appenders. Overloads that take an exception
 * append a newline and the exception text. Format overloads run String.Format first. All of them
 * end in Debug, Info, Warn, Error or Fatal(object), which call SendErrorFeedbackMessage. That
 * method gets a service from WebServiceFactoryFacade for each message and sends the stored
 * identity strings, the machine name, a subject and the text.
 */
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using log4net;
using log4net.Core;
using System;

namespace SelnoTix.Domain.RemoteLogging.Log
{
    public class ASRemoteLog : ILog
    {
        /// <summary>
        /// These identity values go unchanged into every service call as user, PPS name and
        /// application name.
        /// </summary>
        private string m_UserName;
        private string m_PPSName;
        private string m_AppName;

        public ASRemoteLog(System.Type classType, string userName, string ppsName, string appName)
        {
		    m_UserName = userName;
            m_PPSName = ppsName;
            m_AppName = appName;

            // All levels report as enabled and the setters are private, so callers that check an
            // IsXxxEnabled flag before logging always go ahead.
            this.IsDebugEnabled = true;
            this.IsInfoEnabled = true;
            this.IsWarnEnabled = true;
            this.IsErrorEnabled = true;
            this.IsFatalEnabled = true;
        }

        public ILogger Logger {get; private set;}

        #region ILog Implementation
        public void Debug(object message)
        {
            // Debug sends a fixed subject and the other levels send an empty one; no level value
            // is passed to the service, so the subject is all that marks a Debug entry. A null
            // message throws NullReferenceException at ToString.
            SendErrorFeedbackMessage("Error report from PPS8", message.ToString());
        }

        public void Debug(object message, Exception exception)
        {
            // String concatenation turns a null message into an empty string, but a null exception
            // throws at exception.ToString(). The combined text goes back through Debug(object).
            this.Debug(message + Environment.NewLine + exception.ToString());
        }

        public void DebugFormat(string format, params object[] args)
        {
            // A bad placeholder or too few arguments raises FormatException before anything is
            // sent; DebugFormat("{0} of {1}", 3, 5) sends "3 of 5".
            this.Debug(String.Format(format, args));
        }

        public void DebugFormat(string format, object arg0)
        {
            this.Debug(String.Format(format, arg0));
        }

        public void DebugFormat(string format, object arg0, object arg1)
        {
            this.Debug(String.Format(format, arg0, arg1));
        }

        public void DebugFormat(string format, object arg0, object arg1, object arg2)
        {
            this.Debug(String.Format(format, arg0, arg1, arg2));
        }

        public void DebugFormat(IFormatProvider provider, string format, params object[] args)
        {
            this.Debug(String.Format(provider, format, args));
        }

        public void Info(object message)
        {
            // Info, Warn, Error and Fatal all send an empty subject, so the service receives the
            // same fields for each of them.
            SendErrorFeedbackMessage("", message.ToString());
        }

        public void Info(object message, Exception exception)
        {
            this.Info(message + Environment.NewLine + exception.ToString());
        }

        public void InfoFormat(string format, params object[] args)
        {
            this.Info(String.Format(format, args));
        }

        public void InfoFormat(string format, object arg0)
        {
            this.Info(String.Format(format, arg0));
        }

        public void InfoFormat(string format, object arg0, object arg1)
        {
            this.Info(String.Format(format, arg0, arg1));
        }

        public void InfoFormat(string format, object arg0, object arg1, object arg2)
        {
            this.Info(String.Format(format, arg0, arg1, arg2));
        }

        public void InfoFormat(IFormatProvider provider, string format, params object[] args)
        {
            this.Info(String.Format(provider, format, args));
        }

        public void Warn(object message)
        {
            SendErrorFeedbackMessage("", message.ToString());
        }

        public void Warn(object message, Exception exception)
        {
            this.Warn(message + Environment.NewLine + exception.ToString());
        }

        public void WarnFormat(string format, params object[] args)
        {
            this.Warn(String.Format(format, args));
        }

        public void WarnFormat(string format, object arg0)
        {
            this.Warn(String.Format(format, arg0));
        }

        public void WarnFormat(string format, object arg0, object arg1)
        {
            this.Warn(String.Format(format, arg0, arg1));
        }

        public void WarnFormat(string format, object arg0, object arg1, object arg2)
        {
            this.Warn(String.Format(format, arg0, arg1, arg2));
        }

        public void WarnFormat(IFormatProvider provider, string format, params object[] args)
        {
            this.Warn(String.Format(provider, format, args));
        }

        public void Error(object message)
        {
            // Error reaches the service the same way as Info and Warn, with no marker of its
            // level.
            SendErrorFeedbackMessage("", message.ToString());
        }

        public void Error(object message, Exception exception)
        {
            this.Error(message + Environment.NewLine + exception.ToString());
        }

        public void ErrorFormat(string format, params object[] args)
        {
            this.Error(String.Format(format, args));
        }

        public void ErrorFormat(string format, object arg0)
        {
            this.Error(String.Format(format, arg0));
        }

        public void ErrorFormat(string format, object arg0, object arg1)
        {
            this.Error(String.Format(format, arg0, arg1));
        }

        public void ErrorFormat(string format, object arg0, object arg1, object arg2)
        {
            this.Error(String.Format(format, arg0, arg1, arg2));
        }

        public void ErrorFormat(IFormatProvider provider, string format, params object[] args)
        {
            this.Error(String.Format(provider, format, args));
        }

        public void Fatal(object message)
        {
            SendErrorFeedbackMessage("", message.ToString());
        }

        public void Fatal(object message, Exception exception)
        {
            this.Fatal(message + Environment.NewLine + exception.ToString());
        }

        public void FatalFormat(string format, params object[] args)
        {
            this.Fatal(String.Format(format, args));
        }

        public void FatalFormat(string format, object arg0)
        {
            this.Fatal(String.Format(format, arg0));
        }

        public void FatalFormat(string format, object arg0, object arg1)
        {
            this.Fatal(String.Format(format, arg0, arg1));
        }

        public void FatalFormat(string format, object arg0, object arg1, object arg2)
        {
            this.Fatal(String.Format(format, arg0, arg1, arg2));
        }

        public void FatalFormat(IFormatProvider provider, string format, params object[] args)
        {
            this.Fatal(String.Format(provider, format, args));
        }

        /// <summary>
        /// Every log call creates and disposes its own service instance and makes a separate remote
        /// call. Nothing here catches exceptions, so a failure in the factory or the service
        /// reaches the code that logged.
        /// </summary>
        private void SendErrorFeedbackMessage(string subject, string message)
        {
            using (IErrorFeedbackService errorFeedbackService = WebServiceFactoryFacade.GetErrorFeedbackService())
            {
                // Environment.MachineName identifies the sending host. Calling ToString on a
                // string returns that same string.
                errorFeedbackService.SendErrorDBWithApplicationName(
                        m_UserName, m_PPSName, Environment.MachineName,
                        subject, message.ToString(), m_AppName);
            }
        }

        /// <summary>
        /// The constructor sets these to true and no code here changes them.
        /// </summary>
        public bool IsDebugEnabled { get; private set; }

        public bool IsInfoEnabled { get; private set; }

        public bool IsWarnEnabled { get; private set; }

        public bool IsErrorEnabled { get; private set; }

        public bool IsFatalEnabled { get; private set; }

        #endregion ILog Implementation
    }
}
