/*
 * Declares the logging operations callers use at five severities, each with a message-only
 * overload and one that also takes an exception, plus a factory for named timers.
 */
using System;

namespace SelnoTix.Utility.ASErrorHandling.Log
{
    public interface IASLog
    {
        void Debug(string message);
        void Debug(object message, Exception exception);
        void Info(string message);
        void Info(string message, Exception exception);
        void CriticalError(string message);
        void CriticalError(object message, Exception exception);
        void FatalError(string message);
        void FatalError(string message, Exception ex);
        void Warning(string message);
        void Warning(string message, Exception exception);
        IASTimer GetTimer(string operationName);
    }
}
