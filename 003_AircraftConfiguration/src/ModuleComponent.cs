/*
 * Module object the host creates for a user. The constructor builds a DependencyInjector, takes
 * its wrapper view as Content, and subscribes to the inter-module handler's upload event. Upload
 * requests raised there are re-raised as application events that carry a
 * SendToUploadDocumentRequest. Disposing releases the injector.
 */
using AircraftConfiguration.Views;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using System;

namespace AircraftConfiguration
{
    public class ModuleComponent : BaseUserDependentModule, IUniqueDataModule, IDisposable
    {
        #region Fields
        private DependencyInjector _iocContainer;
        private IInterModuleCommunicationHandler _interModuleCommunicationHandler;
        #endregion
        #region Constructor
        public ModuleComponent(IModuleSpecification moduleSpecification, IUser user) : base(moduleSpecification, user)
        {
            // The injector must exist before Content is set, because InitializeZaldeDorModule
            // resolves everything from its container.
            _iocContainer = new DependencyInjector(this, AssociatedUser);
            Content = this._iocContainer.InitializeZaldeDorModule();
            _interModuleCommunicationHandler = _iocContainer.GetInterModuleCommunicationHandler();
            //subscribe to uploadDocument Event for Uploading
            _interModuleCommunicationHandler.SendToUploadDocumentEvent += UploadFile;
        }
        #endregion
        #region private functions
        /// <summary>
        /// Reports true no matter what handles the raised event.
        /// </summary>
        private bool UploadFile(ASInterfaces.UserInterfaces.IUser user, string filePath, string fileDescription)
        {
            RaiseApplicationEvent(new ApplicationEvent()
            {
                Data = new SendToUploadDocumentRequest(fileDescription, filePath, user),
                EventIdentifier = InterModuleCommunicationIdentifiers.UploadFlowDocument
            });
            return true;
        }
        #endregion
        #region protected Functions
        virtual protected void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The null-conditional skips disposal if the injector was never assigned.
                _iocContainer?.Dispose();
            }
        }
        #endregion
        #region public Functions
        /// <summary>
        /// Declared with new, so it hides the base member. A call through a base-class reference
        /// reaches the base Dispose, while calls through IDisposable or this type run this one.
        /// </summary>
        public new void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);

        }
        #endregion
    }
}
