/*
 * Forwards error reports and error files to the error feedback client without changing any
 * argument.
 */
using SelnoTix.Foundation.ASWebServices.ErrorFeedbackServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class ErrorFeedbackService : WebServiceClientOwner<ErrorFeedbackClient>, IErrorFeedbackService
    {
        public ErrorFeedbackService(ErrorFeedbackClient client) : base(client)
        {
        }

        public void SendErrorDBWithApplicationName(string userName, string ppsName, string machineName, string subject, string message, string applicationName)
            => Client.SendErrorDBWithApplicationName(userName, ppsName, machineName, subject, message, applicationName);

        /// <summary>
        /// The returned id is the key that SendErrorFile and SaveErrorFileToDatabase take, so it
        /// has to be obtained before either of them is called.
        /// </summary>
        public long GetErrorId(string userName, string accountName, string machineName, string subject, string errorText, string product)
            => Client.GetErrorId(userName, accountName, machineName, subject, errorText, product);

        /// <summary>
        /// Sends one base64 chunk per call; splitting a file into chunks is left to the caller.
        /// </summary>
        public void SendErrorFile(long errorId, string base64Chunk) => Client.SendErrorFile(errorId, base64Chunk);

        public bool SaveErrorFileToDatabase(long errorId, string fileName) => Client.SaveErrorFileToDatabase(errorId, fileName);
    }
}
