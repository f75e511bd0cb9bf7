/*
 * Defines the ribbon entry for starting a new flight plan and the application events that open an
 * existing flight for editing or copying. Each path builds a FlightPlanningModule. CreateModule
 * passes the user for a new flight, while the EditFlight and CloneFlight handlers pass the flight
 * from the event. Performance timings start before each module is built. They stop either inside
 * the module or right after the open request is raised.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Utility.WelnoRex;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;
using Infrastructure.EnviromenteCheck;
using Infrastructure.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning
{
    public class FlightPlanningModuleSpecification : UserDependentModuleSpecificationBase
    {
        public override IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks(IUser user)
        {
            // User checks come first in the returned list, followed by the navigation, corporate
            // data and closed-account checks.
            var checks = new List<IEnviromenteCheck>
            {
                new IsUserValidCheck(user),
                new IsCSVDataValidCheck(user)
            };
            var navConnectionCheck = new NavConnectionCheck();
            // Unlike the draft-flight specification, the navigation check here also covers legacy
            // data.
            navConnectionCheck.CheckLegacyData = true;
            checks.Add(navConnectionCheck);
            checks.Add(new CoroporateDataIsAvailableCheck(user.CurrentAccount, true, true, true));
            checks.Add(new AccountClosedCheck(user.CurrentAccount));
            return checks;
        }

        public override bool CanExecute
        {
            get { return true; }
        }

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                var launchDefinition = new RibbonLaunchDefinition();
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem;
                launchDefinition.GroupName = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup;
                launchDefinition.PageName = RibbonStringResources.Ribbon_HomePage;
                launchDefinition.UserChildTemplate = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem_User;
                // OrderPriority is set only here, and the draft-flight launch definition leaves it
                // at its default.
                launchDefinition.OrderPriority = 5;
                launchDefinition.Image = BitmapLoader.Instance.Load("New-Flight-Plan.png", ImageCategory.Ribbon);
                return launchDefinition;
            }
        }

        public override string RibbonContextTitle
        {
            get { return "Flight Planning"; }
        }

        public override IModule CreateModule(IUser user)
        {
            // This timing starts under the shared StartNewFlightPlanGuid. FlightPlanningModule
            // stops it only when its view model yields a flight, so otherwise it stays open.
            PerformanceReportLogger.Start(PerformanceReportLogger.StartNewFlightPlanGuid, PerformanceActionType.NewFlight, "New flight via NewFlightPlan button", "???");
            return new FlightPlanningModule(this, user);
        }

        public override IEnumerable<IApplicationEventRegistration> ApplicationEventRegistrations
        {
            get
            {
                // Each registration routes its identifier to a handler. The handler checks the
                // identifier again and ignores events whose Data is not an EFlightSpecification.
                return new List<IApplicationEventRegistration>
                {
                    new ApplicationEventRegistration { Handler = HandleEditFlight, Identifier = "EditFlight" },
                    new ApplicationEventRegistration { Handler = HandleCloneFlight, Identifier = "CloneFlight" }
                };
            }
        }

        private void HandleEditFlight(object sender, IApplicationEvent ev)
        {
            if (ev.EventIdentifier == "EditFlight" && ev.Data is EFlightSpecification)
            {
                var flight = ev.Data as EFlightSpecification;
                PerformanceReportLogger.Start(flight.Gufi, PerformanceActionType.EditFlight, "Start edit flight from Flightlist", flight.PerformanceReportFlightSpecDetails);
                // The crew briefing timing is keyed by the flight's Gufi and is not stopped here.
                PerformanceReportLogger.Start(flight.Gufi, PerformanceActionType.UploadToCrewBriefing, "Edit flight from Flightlist until meessage due 'Uploaded to CrewBriefing'", "");
                var module = new FlightPlanningModule(this, flight);
                RaiseRequestApplicationAction(new OpenModuleApplicationAction { Module = module });
                // The edit timing covers only building the module and raising the open request.
                PerformanceReportLogger.Stop(flight.Gufi, PerformanceActionType.EditFlight, null);
            }
        }

        private void HandleCloneFlight(object sender, IApplicationEvent ev)
        {
            if (ev.EventIdentifier == "CloneFlight" && ev.Data is EFlightSpecification)
            {
                var flight = ev.Data as EFlightSpecification;
                PerformanceReportLogger.Start(flight.Gufi, PerformanceActionType.CloneFlight, "Start create a copy of flight from Flightlist", flight.PerformanceReportFlightSpecDetails);
                PerformanceReportLogger.Start(flight.Gufi, PerformanceActionType.UploadToCrewBriefing, "Create a copy of flight from Flightlist until meessage due 'Uploaded to CrewBriefing'", "");
                // The module is built from the event's flight exactly as in HandleEditFlight, and
                // only the timing labels differ.
                var module = new FlightPlanningModule(this, flight);
                RaiseRequestApplicationAction(new OpenModuleApplicationAction { Module = module });
                PerformanceReportLogger.Stop(flight.Gufi, PerformanceActionType.CloneFlight, null);
            }
        }
    }
}
