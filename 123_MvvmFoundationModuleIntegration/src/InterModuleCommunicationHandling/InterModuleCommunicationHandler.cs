/*
 * One relay through which a module asks for a document upload. Callers raise the event, and
 * subscribers on the same handler instance receive the user, path and description.
 */
using ASInterfaces.UserInterfaces;

namespace MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling
{
    public interface IInterModuleCommunicationHandler
    {
        event SendToUploadDocumentEventDelegate SendToUploadDocumentEvent;
        void RaiseSendToUploadDocumentEvent(IUser user, string filePath, string fileDescription);
    }

    public class InterModuleCommunicationHandler : IInterModuleCommunicationHandler
    {
        public event SendToUploadDocumentEventDelegate SendToUploadDocumentEvent;

        public void RaiseSendToUploadDocumentEvent(IUser user, string filePath, string fileDescription)
        {
            // With no subscribers, nothing happens; the subscribers' boolean results are
            // discarded.
            SendToUploadDocumentEvent?.Invoke(user, filePath, fileDescription);
        }
    }
}
