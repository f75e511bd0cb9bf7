/*
 * Hosts the flow information module. The constructor builds the dependency injector, uses its
 * wrapper view as Content, and forwards the communication handler's upload-document requests as
 * application events. Disposing the module disposes the injector.
 */
using System;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using FlowInformationAndTracks.Resources;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;

namespace FlowInformationAndTracks
{
  public class ModuleComponent : BaseUserDependentModule, IUniqueDataModule, IDisposable
  {
    public ModuleComponent(IModuleSpecification moduleSpecification, IUser user)
      : base(moduleSpecification, user)
    {
      _iocContainer = new DependencyInjector(this, this.AssociatedUser);
      Content = _iocContainer.InitializeZaldeDorModule();
      _interModuleCommunicationHandler = _iocContainer.GetInterModuleCommunicationHandler();
      _interModuleCommunicationHandler.SendToUploadDocumentEvent += UploadFile;
    }

    /// <summary>
    /// Wraps the description, path and user in a request raised under the UploadFlowDocument
    /// identifier. It reports true once the event is raised, whatever happens to the upload.
    /// </summary>
    private bool UploadFile(IUser user, string filePath, string fileDescription)
    {
      this.RaiseApplicationEvent(new ApplicationEvent
      {
        Data = new SendToUploadDocumentRequest(fileDescription, filePath, user),
        EventIdentifier = InterModuleCommunicationIdentifiers.UploadFlowDocument
      });

      return true;
    }

    protected virtual void Dispose(bool disposing)
    {
      // Managed resources are released only when disposing is true.
      if (disposing)
        _iocContainer?.Dispose();
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    #region Private members

    #region Fields

    /// <summary>
    /// Both fields are set once in the constructor.
    /// </summary>
    private readonly DependencyInjector _iocContainer;
    private readonly IInterModuleCommunicationHandler _interModuleCommunicationHandler;

    #endregion Fields

    #endregion Private members
  }
}
