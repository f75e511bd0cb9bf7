/*
 * Carries one upload request's user, file path and description, and declares the delegate used by
 * the communication handler's event.
 */
using ASInterfaces.UserInterfaces;

namespace MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling
{
    public class SendToUploadDocumentRequest
    {
        public string Description { get; set; }
        public string FlowInfoDocFile { get; set; }
        public IUser User { get; set; }

        /// <summary>
        /// Takes the description before the path, the reverse of the delegate's order.
        /// </summary>
        public SendToUploadDocumentRequest(string fileDescription, string filePath, IUser user)
        {
            Description = fileDescription;
            FlowInfoDocFile = filePath;
            User = user;
        }
    }

    public delegate bool SendToUploadDocumentEventDelegate(IUser user, string filePath, string fileDescription);
}
