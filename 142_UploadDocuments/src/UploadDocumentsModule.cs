/*
 * Builds the upload documents screen for one user. The constructor creates the view, binds a new
 * view model to it, and turns the view model's Finished event into a "CloseModule" application
 * event that carries this module. InitializeViewForFlowUpload later finds that same view model
 * again through Content and DataContext. It then hands the view model a file name and description
 * that come from another module.
 */
using System.Collections.ObjectModel;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using UploadDocuments.View;
using UploadDocuments.ViewModel;

namespace UploadDocuments
{
    public class UploadDocumentsModule : BaseUserDependentModule
    {
        #region public

        public UploadDocumentsModule(IModuleSpecification specification, ASInterfaces.UserInterfaces.IUser user) : base(specification, user)
        {
            // Starts as an empty collection, so this module adds no ribbon groups of its own.
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();

            var uploadDocumentsView = new UploadDocumentsView();
            // The view model gets the module itself, and its Title is set to a fixed English text,
            // not a resource string.
            var viewModel = new UploadDocumentsViewModel(this) { Title = "Upload documents" };
            uploadDocumentsView.DataContext = viewModel;
            // Cancel finishes the view model: the shell closes the module.
            viewModel.Finished += (sender, e) => this.RaiseApplicationEvent(new ApplicationEvent { EventIdentifier = "CloseModule", Data = this });

            this.Content = uploadDocumentsView;
        }

        /// <summary>
        /// Returns null when Content is not an UploadDocumentsView or when its DataContext is not
        /// an UploadDocumentsViewModel; otherwise it returns the view model set up in the
        /// constructor.
        /// </summary>
        private UploadDocumentsViewModel GetViewModel()
        {
            var uploadDocumentsView = this.Content as UploadDocumentsView;

            if (uploadDocumentsView == null)
            {
                return null;
            }

            var uploadDocumentsViewModel = uploadDocumentsView.DataContext as UploadDocumentsViewModel;

            if (uploadDocumentsViewModel == null)
            {
                return null;
            }

            return uploadDocumentsViewModel;
        }

        /// <summary>
        /// Does nothing when no view model is found; fileName and description may both be null, as
        /// CreateModuleForFlowUpload passes them when the event data is not a request.
        /// </summary>
        public void InitializeViewForFlowUpload(string fileName, string description)
        {
            var viewModel = this.GetViewModel();

            if (viewModel == null)
            {
                return;
            }

            viewModel.InitializeFromOtherModule(fileName, description);
        }

        #endregion
    }
}
