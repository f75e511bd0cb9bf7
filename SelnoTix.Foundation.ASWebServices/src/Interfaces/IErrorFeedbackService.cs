/*
 * Declares the error-feedback client and its factory. One call stores an error along with its
 * application name. In the other path, the id from GetErrorId is what SendErrorFile (per base64
 * chunk) and SaveErrorFileToDatabase take.
 */
using System;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IErrorFeedbackServiceFactory
    {
        IErrorFeedbackService GetErrorFeedbackService();
    }

    public interface IErrorFeedbackService : IDisposable
    {
        void SendErrorDBWithApplicationName(string userName, string ppsName, string machineName, string subject, string message, string applicationName);
        long GetErrorId(string userName, string accountName, string machineName, string subject, string errorText, string product);
        void SendErrorFile(long errorId, string base64Chunk);
        bool SaveErrorFileToDatabase(long errorId, string fileName);
    }
}
