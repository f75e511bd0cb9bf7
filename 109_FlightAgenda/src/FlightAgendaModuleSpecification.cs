/*
 * Describes how the agenda module is offered and created. The launch definition places a "Flight
 * Agenda" button with a large icon in the ribbon's home page. CanExecute always returns true, so
 * the module can always be launched. CreateModule builds a new module for the given user and
 * passes this specification to it.
 */
using PelveTec.StringRessources;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using FlightAgenda.ViewModels;
using FlightAgenda.Views;
using Infrastructure.BaseClasses;

namespace FlightAgenda
{
    public class FlightAgendaModuleSpecification : UserDependentModuleSpecificationBase
    {
        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition is built on every read of this property, so BitmapLoader.Load
                // is called again on each access.
                RibbonLaunchDefinition ldef = new RibbonLaunchDefinition();
                ldef.ButtonTitle = "Flight Agenda";
                ldef.GroupName = "Flight Agenda";
                ldef.PageName = RibbonStringResources.Ribbon_HomePage;
                ldef.UserChildTemplate = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem_User;
                ldef.Image = BitmapLoader.Instance.Load("FlightAgenda_Open.png", ImageCategory.XLarge32);

                return ldef;
            }
        }

        public override bool CanExecute
        {
            get { return true; }
        }

        public override string RibbonContextTitle
        {
            get { return "Flight Agenda"; }            
        }

        public override SelnoTix.UIInfrastructure.Interfaces.IModule CreateModule(ASInterfaces.UserInterfaces.IUser user)
        {
            return new FlightAgendaModule(this, user);
        }
    }
}
