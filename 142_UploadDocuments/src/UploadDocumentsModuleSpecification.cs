/*
 * Describes the upload module to the shell. CreateModule builds one UploadDocumentsModule for the
 * given user. LaunchDefintion places a launch button in the crew briefing group of the home ribbon
 * page. ApplicationEventRegistrations subscribes CreateModuleForFlowUpload to the
 * "UploadFlowDocument" event. That handler builds a separate module, fills it with the request's
 * file and description, and asks the shell to open it.
 */
using System;
using System.Collections.Generic;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;

namespace UploadDocuments
{
    public class UploadDocumentsModuleSpecification : UserDependentModuleSpecificationBase
    {
        #region public

        public override IModule CreateModule(ASInterfaces.UserInterfaces.IUser user)
        {
            return new UploadDocumentsModule(this, user);
        }

        /// <summary>
        /// The getter builds a new list each time it is read, holding one registration.
        /// </summary>
        public override IEnumerable<IApplicationEventRegistration> ApplicationEventRegistrations
        {
            get
            {
                return new List<IApplicationEventRegistration>
                {
                    new ApplicationEventRegistration()
                         {
                             Identifier = "UploadFlowDocument",
                             Handler = new Action<object, IApplicationEvent>(this.CreateModuleForFlowUpload)
                         }
        };
            }
        }

        /// <summary>
        /// Always true, so launching this module is never blocked here.
        /// </summary>
        public override bool CanExecute { get { return true; } }

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                var launchdef = new RibbonLaunchDefinition()
                {
                    ButtonTitle = RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingDataGroup_UploadDocumentsItem,
                    Image = BitmapLoader.Instance.Load("Upload-Documents.png"),
                    GroupName = RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup,
                    UserChildTemplate = RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingDataGroup_UploadDocumentsItem_User,
                    PageName = RibbonStringResources.Ribbon_HomePage
                };

                return launchdef;
            }
        }

        #endregion

        #region Events
    
        /// <summary>
        /// If Data is not a SendToUploadDocumentRequest, user, filename and description all stay
        /// null, and a module is still created and opened with them.
        /// </summary>
        private void CreateModuleForFlowUpload(object sender, IApplicationEvent ev)
        {
            ASInterfaces.UserInterfaces.IUser user = null;
            string filename = null;
            string description = null;

            if (ev.Data is SendToUploadDocumentRequest)
            {
                var data = ev.Data as SendToUploadDocumentRequest;
                user = data.User;
                description = data.Description;
                filename = data.FlowInfoDocFile;
            }

            var module = new UploadDocumentsModule(this, user);
            // Filling in the view comes before the open request, so the file and description are
            // already in place when the shell shows the module.
            module.InitializeViewForFlowUpload(filename, description);

            this.RaiseRequestApplicationAction(new OpenModuleApplicationAction() { Module = module });
        }
        #endregion
    }
}
