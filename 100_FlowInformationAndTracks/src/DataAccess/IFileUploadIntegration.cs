/*
 * Declares a file upload as a path plus a description, and implements it by raising the shell's
 * upload-document event on behalf of the user given at construction.
 */
using ASInterfaces.UserInterfaces;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;

namespace FlowInformationAndTracks.DataAccess
{
  internal interface IFileUploadIntegration
  {
    bool UploadFile(string filePath, string fileDescription);
  }

  /// <summary>
  /// Hands a file to the shell's document upload through the module's inter-module handler.
  /// </summary>
  internal class FileUploadIntegration : IFileUploadIntegration
  {
    private readonly IInterModuleCommunicationHandler _handler;
    private readonly IUser _user;

    public FileUploadIntegration(IInterModuleCommunicationHandler handler, IUser user)
    {
      _handler = handler;
      _user = user;
    }

    public bool UploadFile(string filePath, string fileDescription)
    {
      _handler.RaiseSendToUploadDocumentEvent(_user, filePath, fileDescription);
      // True is returned once the event is raised without an exception; the outcome of the upload
      // itself is not reported back through this method.
      return true;
    }
  }
}
