/*
 * Creates ICAOFplLiteModule instances and tells the host how to launch them: a ribbon button
 * definition, environment checks run for a user, and a handler for the "EditFlightManually"
 * application event. CreateModule builds a module for a user with no flight log loaded. The event
 * handler unpacks an object array from the event data, builds a module preloaded with a flight log
 * (and optionally AFTN addresses), then asks the host to open it through
 * RaiseRequestApplicationAction. CanExecute is always true.
 */
using System.Collections.Generic;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using Infrastructure.BaseClasses;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;


using CommonEnviromenteChecks = Infrastructure.EnviromenteCheck;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;




namespace SelnoTix.Applications.ICAOFlightPlanningLite
{
    public class ICAOFplLiteModuleSpecification : UserDependentModuleSpecificationBase
    {
        /// <summary>
        /// Overrides the abstract CreateModule method, to generate the Module
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        public override IModule CreateModule(ASInterfaces.UserInterfaces.IUser user)
        {
            // Uses the (spec, user) constructor, so the module's view model starts without a
            // loaded flight log.
            return new ICAOFplLiteModule(this, user);
        }


        /// <summary>
        /// As own ICAO module, the spec must be active
        /// </summary>
        public override bool CanExecute
        {
            get { return true; }
        }


        /// <summary>
        /// To check for corporate data, the navigation connection and a closed account
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        public override IEnumerable<Infrastructure.Interfaces.IEnviromenteCheck> GenerateEnviromenteChecks(ASInterfaces.UserInterfaces.IUser user)
        {
            // The list is rebuilt on every call, and two of the checks read user.CurrentAccount,
            // so user must not be null.
            var checkList = new List<Infrastructure.Interfaces.IEnviromenteCheck>()
            {
                new CommonEnviromenteChecks.CoroporateDataIsAvailableCheck(user.CurrentAccount, true, true, true),
                new CommonEnviromenteChecks.NavConnectionCheck(),
                new CommonEnviromenteChecks.AccountClosedCheck(user.CurrentAccount)
            };
            return checkList;
        }


        // Definition of the Launch Definition for the Ribbon
        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition is built on every read of the property, so the image is loaded
                // through BitmapLoader.Instance on each read as well.
                RibbonLaunchDefinition launchDef = new RibbonLaunchDefinition()
                {
                    ButtonTitle = "New Editable ICAO FPL",
                    GroupName = PelveTec.StringRessources.RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup,
                    PageName = PelveTec.StringRessources.RibbonStringResources.Ribbon_HomePage,
                    UserChildTemplate = PelveTec.StringRessources.RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem_User,
                    OrderPriority = 4,
                    Image = BitmapLoader.Instance.Load("New-Flight-Plan-ICAO.png", SelnoTix.FlightPlanningViewBaseClasses.Utility.ImageCategory.Logo24x24)
                };
                return launchDef;
            }
        }



        public override IEnumerable<IApplicationEventRegistration> ApplicationEventRegistrations
        {
            get
            {
                // Only one registration is returned, so the host routes just the
                // "EditFlightManually" event to HandleEditFlightManually.
                var eventRegistrations = new List<IApplicationEventRegistration>()
                {                    
                    new ApplicationEventRegistration
                    {
                        // If the button is clicked, this method is called
                        Handler = HandleEditFlightManually,
                        Identifier = "EditFlightManually"
                    }
                };
                return eventRegistrations;
            }
        }


        private void HandleEditFlightManually(object sender, IApplicationEvent ev)
        {
            // The identifier is checked again here, so events with any other identifier that reach
            // this handler are ignored.
            if (ev.EventIdentifier == "EditFlightManually")
            {
                // The array length picks the constructor: three elements must be [EDTOFlightLog,
                // IAFTNAddressesCollection, IUser], and two must be [EDTOFlightLog, IUser]. Any
                // other length, or data that is not an object array, does nothing and raises no
                // error.
                if (ev.Data is object[] && (ev.Data as object[]).Length == 3)
                {
                    object[] newArray = ev.Data as object[];
                    // Types are checked by position, and a null element fails its `is` test. For
                    // example, [log, user, addresses] fails this check, so no module opens.
                    if (newArray[0] is EDTOFlightLog && newArray[1] is IAFTNAddressesCollection && newArray[2] is ASInterfaces.UserInterfaces.IUser)
                    {
                        EDTOFlightLog fl = newArray[0] as EDTOFlightLog;
                        IAFTNAddressesCollection aftnAddresses = newArray[1] as IAFTNAddressesCollection;
                        ASInterfaces.UserInterfaces.IUser user = newArray[2] as ASInterfaces.UserInterfaces.IUser;

                        // The new module is handed to the host in an OpenModuleApplicationAction,
                        // and this specification keeps no reference to it.
                        var mod = new ICAOFplLiteModule(this, fl, aftnAddresses, user);
                        RaiseRequestApplicationAction(new SelnoTix.UIInfrastructure.Interfaces.OpenModuleApplicationAction { Module = mod });


                    }
                }
                else if (ev.Data is object[] && (ev.Data as object[]).Length == 2)
                {
                    object[] newArray = ev.Data as object[];

                    if (newArray[0] is EDTOFlightLog  && newArray[1] is ASInterfaces.UserInterfaces.IUser)
                    {
                        EDTOFlightLog fl = newArray[0] as EDTOFlightLog;
                        ASInterfaces.UserInterfaces.IUser user = newArray[1] as ASInterfaces.UserInterfaces.IUser;

                        // Loads the flight log without additional AFTN addresses.
                        var mod = new ICAOFplLiteModule(this, fl, user);
                        RaiseRequestApplicationAction(new SelnoTix.UIInfrastructure.Interfaces.OpenModuleApplicationAction { Module = mod });
                    }
                }
            }
        }
    }
}
