/*
 * Defines how the viewer is offered and started. LaunchDefintion builds a ribbon button with its
 * image, placed in the airport-info group of the data page. CreateModule builds a new
 * AcuKwikViewerModule tied to this specification. CanExecute allows launching only while offline
 * mode is off.
 */
using System;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASConfiguration;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;

namespace SelnoTix.AcuKwikViewer
{
    public class AcuKwikViewerModuleSpecification : NonUserDependentModuleSpecification
    {
        #region Properties

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition and a fresh image load happen on every read of the property, so
                // callers never share one instance.
                RibbonLaunchDefinition launchDefinition = new RibbonLaunchDefinition();
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_DataPage_AirportInfoGroup_AcukwikItem;
                launchDefinition.GroupName = RibbonStringResources.Ribbon_DataPage_AirportInfoGroup;
                launchDefinition.Image = BitmapLoader.Instance.Load("AC-U-KWIK.png", ImageCategory.MapToolbar);

                launchDefinition.PageName = RibbonStringResources.Ribbon_DataPage;

                return launchDefinition;
            }
        }
        #endregion

        #region ModuleSpecification implementation
        public override IModule CreateModule()
        {
            return new AcuKwikViewerModule(this);
        }
        #endregion

        public override Boolean CanExecute
        {
            get
            {
                // The viewer downloads its document over the network, so it is disabled in offline
                // mode.
                return !EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled;
            }
        }
    }
}
