/*
 * Raises a send-to-upload event on a handler and checks that the user, file path and description
 * reach the subscribed handler unchanged.
 */
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using SelnoTix.Domain.Users;
using Xunit;

namespace SelnoTix.Tests.MvvmFoundationModuleIntegration
{
    public class InterModuleCommunicationTests
    {
        [Fact]
        public void DocumentSentFromOneModuleReachesTheUploadModule()
        {
            IInterModuleCommunicationHandler handler = new InterModuleCommunicationHandler();
            var user = new EUser();
            SendToUploadDocumentRequest received = null;
            // The handler answers true; the request constructor takes its arguments in the order
            // description, path, user.
            handler.SendToUploadDocumentEvent += (u, path, description) =>
            {
                received = new SendToUploadDocumentRequest(description, path, u);
                return true;
            };

            handler.RaiseSendToUploadDocumentEvent(user, "/tmp/flow.pdf", "Flow information");

            Assert.Same(user, received.User);
            Assert.Equal("/tmp/flow.pdf", received.FlowInfoDocFile);
            Assert.Equal("Flow information", received.Description);
        }
    }
}
