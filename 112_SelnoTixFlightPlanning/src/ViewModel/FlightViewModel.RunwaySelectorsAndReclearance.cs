/*
 * Adds the landing-runway pickers, the in-flight reclearance decision-point handling, the aircraft
 * configuration and compartment flags, and the alternate flight-level setters to the flight view
 * model. The destination and the three alternates (ALT1, ALT2, DALT) each follow one pattern: a
 * search string refreshes a Lazy wrapper, which rebuilds the filtered runway list through
 * ToRunwayDisplayItems, and setting a runway writes it into FlightDataController and rebuilds that
 * landing route. For reclearance, choosing a decision point stores it on the Flight and rebuilds
 * the flight route so it starts at that point. Choosing the placeholder entry opens the waypoint
 * dialog, and its OK command appends a new point and selects it through the same setter.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.UIUtilities.ASNAVSelector;
using SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.Aircraft;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Map;
using SelnoTix.UIUtilities.RunwaySelector;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Security.Cryptography.X509Certificates;
using SelnoTix.Domain.ASRoute;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Command;
using SelnoTix.UIUtilities.Route;
using System.Collections.ObjectModel;
using SelnoTix.Domain.ASRoute.RouteEntities;
using SelnoTix.Utility.ASGeometry.Primitives;
using GalaSoft.MvvmLight.CommandWpf;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using RelayCommand = GalaSoft.MvvmLight.Command.RelayCommand;
using Meziantou.Framework.WPF.Collections;
using SelnoTix.Domain.ASMediator;
using System.ServiceModel;
using SelnoTix.Domain.ASFlight.Exceptions;
using System.Windows;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.Crew;
using SelnoTix.FlightPlanning;
using System.Linq;
using GalaSoft.MvvmLight.Threading;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IGuideEnabledViewModel, IObserver
    {
        #region DESTRunwaySelector        
        /// <summary>
        /// Each read returns a new Lazy, so the runway query runs only when a binding asks for
        /// Value. Raising a change for this property hands the binding a fresh Lazy, and the list
        /// is rebuilt.
        /// </summary>
        public Lazy<ObservableCollection<RunwayDisplayItem>> LazyDESTRunways
        {
            get
            {
                return new Lazy<ObservableCollection<RunwayDisplayItem>>(() =>
                {
                    return DESTRunways;
                });
            }
        }

        /// <summary>
        /// Builds a new collection on every read: the runways of the destination airport, filtered
        /// by the search string and a minimum length, each wrapped as a display item offering
        /// STARs.
        /// </summary>
        public ObservableCollection<RunwayDisplayItem> DESTRunways
        {
            get
            {
                // With no destination selected the picker gets an empty list rather than the
                // previous airport's runways.
                if (!IsDestinationSelected)
                {
                    // Runways may not be selected if destination is not selected. Cleanup the runwaylist. 
                    return new ObservableCollection<RunwayDisplayItem>();
                }

                // The minimum length depends on the aircraft type; when no aircraft is set, a null
                // type is passed.
                ASLength minrunwaylength = GetMinimumRunwayLength(Aircraft?.Type);

                IEnumerable<IRunway> destinationRunways = AirportManagerInstance.GetRunways(DestinationAirport.Airport, DESTRunwaySearchString, minrunwaylength);
                // The last argument true marks this as a landing airport, so each item's procedure
                // list is filled with STARs.
                return FlightViewModel.ToRunwayDisplayItems(user, FlightDataController.DepartureTime, destinationRunways, true);
            }
        }

        public bool IsDESTRunwaySelectionEnabled
        {
            get
            {
                return IsDestinationSelected;
            }
        }
        
        /// <summary>
        /// Reads the user's license on every get. It returns true only when a license exists, its
        /// module set exists and the RunwayToRunway module is granted.
        /// </summary>
        public bool IsRunwaySelectionVisible
        {
            get
            {
                // The second argument to GetUserLicense is passed as true.
                var useraccess = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(user, true);
                if (useraccess != null && useraccess.LicensedModules != null && useraccess.LicensedModules.RunwayToRunway)
                    return true;

                return false;
            }
        }

        /// <summary>
        /// The departure runway picker also needs the license, and it is hidden on reclearance
        /// flights, whose route starts at an in-flight decision point.
        /// </summary>
        public bool IsRunwaySelectionVisibleForAdep
        {
            get
            {
                return IsRunwaySelectionVisible && !Flight.IsReclearenceFlight;
            }
        }
        #endregion

        #region ALT1RunwaySelector
        /// <summary>
        /// The getter wraps the controller's ALT1 runway in a new display item on each read, or
        /// returns null when none is set.
        /// </summary>
        public RunwayDisplayItem ALT1Runway
        {
            get { return FlightViewModel.singleRunwayToDisplayItem(user, FlightDataController.DepartureTime, FlightDataController.ALT1Runway, true); }
            set
            {
                if (this.ALT1Runway != value)
                {
                    // Null clears the alternate runway; otherwise only the wrapped IRunway is kept
                    // in the controller, not the display item.
                    if (value == null)
                        this.FlightDataController.ALT1Runway = null;
                    else
                        this.FlightDataController.ALT1Runway = value.Runway;

                    // After the runway changes, the ALT1 landing route is recomputed so that it
                    // ends at the new runway.
                    this.UpdateRoutesFromDestinationRunway(SpecificRouteType.Alt1LandingRoute);
                }
            }
        }

        /// <summary>
        /// Backing text for filtering the ALT1 runway list.
        /// </summary>
        public string ALT1RunwaySearchString
        {
            get
            {
                return m_ALT1RunwaySearchString;
            }
            set
            {
                if (value != m_ALT1RunwaySearchString)
                {
                    m_ALT1RunwaySearchString = value;
                    RaisePropertyChanged(() => this.ALT1RunwaySearchString);
                    // The list is refreshed only once the text has two or more characters: typing
                    // "E" updates only the text, while "EG" also reloads LazyALT1Runways.
                    if (value.Length > 1)
                    {
                        RaisePropertyChanged(() => this.LazyALT1Runways);
                    }
                }
            }
        }

        /// <summary>
        /// Same deferred-list pattern as the destination: a new Lazy per read, evaluated on the
        /// first Value access.
        /// </summary>
        public Lazy<ObservableCollection<RunwayDisplayItem>> LazyALT1Runways
        {
            get
            {
                return new Lazy<ObservableCollection<RunwayDisplayItem>>(() =>
                {
                    return ALT1Runways;
                });
            }
        }

        /// <summary>
        /// Empty when no first alternate is selected; otherwise ALT1's runways, filtered like the
        /// destination's and offering STARs.
        /// </summary>
        public ObservableCollection<RunwayDisplayItem> ALT1Runways
        {
            get
            {
                if (!IsAlternate1Selected)
                {
                    // Runways may not be selected if alternate is not selected. Cleanup the runwaylist. 
                    return new ObservableCollection<RunwayDisplayItem>();
                }

                ASLength minrunwaylength = GetMinimumRunwayLength(Aircraft?.Type);

                IEnumerable<IRunway> destinationRunways = AirportManagerInstance.GetRunways(ALT1.Airport, ALT1RunwaySearchString, minrunwaylength);
                return FlightViewModel.ToRunwayDisplayItems(user, FlightDataController.DepartureTime, destinationRunways, true);
            }
        }

        public bool IsALT1RunwaySelectionEnabled
        {
            get
            {
                return IsAlternate1Selected;
            }
        }
        #endregion

        #region ALT2RunwaySelector
        /// <summary>
        /// Mirrors ALT1 for the second alternate, reading and writing the controller's ALT2 runway.
        /// </summary>
        public RunwayDisplayItem ALT2Runway
        {
            get { return FlightViewModel.singleRunwayToDisplayItem(user, FlightDataController.DepartureTime, FlightDataController.ALT2Runway, true); }
            set
            {
                if (this.ALT2Runway != value)
                {
                    if (value == null)
                        this.FlightDataController.ALT2Runway = null;
                    else
                        this.FlightDataController.ALT2Runway = value.Runway;

                    // Rebuilds the ALT2 landing route for the new runway.
                    this.UpdateRoutesFromDestinationRunway(SpecificRouteType.Alt2LandingRoute);
                }
            }
        }

        /// <summary>
        /// The same two-character threshold as ALT1 applies before LazyALT2Runways is refreshed.
        /// </summary>
        public string ALT2RunwaySearchString
        {
            get
            {
                return m_ALT2RunwaySearchString;
            }
            set
            {
                if (value != m_ALT2RunwaySearchString)
                {
                    m_ALT2RunwaySearchString = value;
                    RaisePropertyChanged(() => this.ALT2RunwaySearchString);
                    if (value.Length > 1)
                    {
                        RaisePropertyChanged(() => this.LazyALT2Runways);
                    }
                }
            }
        }

        public Lazy<ObservableCollection<RunwayDisplayItem>> LazyALT2Runways
        {
            get
            {
                return new Lazy<ObservableCollection<RunwayDisplayItem>>(() =>
                {
                    return ALT2Runways;
                });
            }
        }

        public ObservableCollection<RunwayDisplayItem> ALT2Runways
        {
            get
            {
                if (!IsAlternate2Selected)
                {
                    // Runways may not be selected if alternate is not selected. Cleanup the runwaylist. 
                    return new ObservableCollection<RunwayDisplayItem>();
                }

                ASLength minrunwaylength = GetMinimumRunwayLength(Aircraft?.Type);

                IEnumerable<IRunway> destinationRunways = AirportManagerInstance.GetRunways(ALT2.Airport, ALT2RunwaySearchString, minrunwaylength);
                return FlightViewModel.ToRunwayDisplayItems(user, FlightDataController.DepartureTime, destinationRunways, true);
            }
        }

        public bool IsALT2RunwaySelectionEnabled
        {
            get
            {
                return IsAlternate2Selected;
            }
        }
        #endregion

        #region DALTRunwaySelector
        /// <summary>
        /// Departure-alternate runway, stored in the controller's DALTRunway field.
        /// </summary>
        public RunwayDisplayItem DALTRunway
        {
            get { return FlightViewModel.singleRunwayToDisplayItem(user, FlightDataController.DepartureTime, FlightDataController.DALTRunway, true); }
            set
            {
                if (this.DALTRunway != value)
                {
                    if (value == null)
                        this.FlightDataController.DALTRunway = null;
                    else
                        this.FlightDataController.DALTRunway = value.Runway;

                    // The DALT landing route is rebuilt after the runway changes.
                    this.UpdateRoutesFromDestinationRunway(SpecificRouteType.DaltLandingRoute);
                }
            }
        }

        /// <summary>
        /// The DALT runway list is refreshed only for texts of two or more characters.
        /// </summary>
        public string DALTRunwaySearchString
        {
            get
            {
                return m_DALTRunwaySearchString;
            }
            set
            {
                if (value != m_DALTRunwaySearchString)
                {
                    m_DALTRunwaySearchString = value;
                    RaisePropertyChanged(() => this.DALTRunwaySearchString);
                    if (value.Length > 1)
                    {
                        RaisePropertyChanged(() => this.LazyDALTRunways);
                    }
                }
            }
        }

        public Lazy<ObservableCollection<RunwayDisplayItem>> LazyDALTRunways
        {
            get
            {
                return new Lazy<ObservableCollection<RunwayDisplayItem>>(() =>
                {
                    return DALTRunways;
                });
            }
        }

        /// <summary>
        /// Empty until a departure alternate is selected; otherwise the DALT airport's runways,
        /// filtered by search text and minimum length.
        /// </summary>
        public ObservableCollection<RunwayDisplayItem> DALTRunways
        {
            get
            {
                if (!IsDepartureAlternateSelected)
                {
                    // Runways may not be selected if departure alternate is not selected. Cleanup the runwaylist. 
                    return new ObservableCollection<RunwayDisplayItem>();
                }

                ASLength minrunwaylength = GetMinimumRunwayLength(Aircraft?.Type);

                IEnumerable<IRunway> destinationRunways = AirportManagerInstance.GetRunways(DALT.Airport, DALTRunwaySearchString, minrunwaylength);
                // The departure alternate is treated as a landing airport, so its items also offer
                // STARs rather than SIDs.
                return FlightViewModel.ToRunwayDisplayItems(user, FlightDataController.DepartureTime, destinationRunways, true);
            }
        }

        public bool IsDALTRunwaySelectionEnabled
        {
            get
            {
                return IsDepartureAlternateSelected;
            }
        }
        #endregion

        /// <summary>
        /// Converts one runway through the list converter so that a single item gets the same
        /// procedure delegates; a null runway yields null instead of an item.
        /// </summary>
        public static RunwayDisplayItem singleRunwayToDisplayItem(ASInterfaces.UserInterfaces.IUser user, DateTime departureTime, IRunway runway, bool isLandingAirport)
        {
            if (runway == null)
                return null;

            // A one-element list gives a one-element result, and FirstOrDefault takes that item.
            List<IRunway> runways = new List<IRunway>() { runway };
            return FlightViewModel.ToRunwayDisplayItems(user, departureTime, runways, isLandingAirport).FirstOrDefault();
        }


        /// <summary>
        /// Returns one display item per input runway, in input order. Procedure lists are not
        /// loaded here; delegates are attached that query them later when the item asks.
        /// </summary>
        public static ObservableCollection<RunwayDisplayItem> ToRunwayDisplayItems(ASInterfaces.UserInterfaces.IUser user, DateTime departureDateTime, IEnumerable<IRunway> runways, bool isLandingAirport)
        {
            var retval = new ObservableCollection<RunwayDisplayItem>();


            // The locals declared inside the loop give every lambda its own airport and manager,
            // so each item queries procedures for its own runway.
            foreach (var runway in runways)
            {
                AirportManager airportManagerInstance;
                IAirport airport;

                var displayItem = new RunwayDisplayItem();
                displayItem.Runway = runway;
                // A null runway or one without an airport still gets an item, but with no
                // procedure delegates.
                if (runway != null && runway.Airport != null)
                {
                    airport = runway.Airport;
                    // The airport manager is fetched per runway for the given departure time and
                    // user; the delegates query procedures through that instance.
                    airportManagerInstance = AirportManager.GetInstance(departureDateTime, user);
                    // Landing airports get STAR lists plus the user's no-use STARs; otherwise SID
                    // lists plus no-use SIDs.
                    if (isLandingAirport)
                    {
                        displayItem.SetProcedureListDelegate(() => airportManagerInstance.GetSTARListForAirport(airport, runway));                       
                        displayItem.SetGetNoUseProceduresDelegate(() => airport.GetNoUseSTARListForAirport(user));
                    }
                    else
                    {
                        displayItem.SetProcedureListDelegate(() => airportManagerInstance.GetSIDListForAirport(airport, runway));
                        displayItem.SetGetNoUseProceduresDelegate(() => airport.GetNoUseSIDListForAirport(user));
                    }
                }
                // Items are added whether or not delegates were set, so two runways in always give
                // two items out.
                retval.Add(displayItem);
            }
            return retval;
        }

        /// <summary>
        /// - setup the original route in a readable format
        /// </summary>
        public ObservableCollection<RoutePointViewItem> ReclearanceInFlightOriginalFlightRoutePoints
        {
            // Builds a new collection on each read, wrapping every original route point of the
            // flight in a view item.
            get
            {
                var retval = new ObservableCollection<RoutePointViewItem>();

                // With no flight or no stored points, the empty collection is returned.
                if (this.Flight == null || this.Flight.ReclearanceInFlightOriginalFlightRoutePoints == null || !this.Flight.ReclearanceInFlightOriginalFlightRoutePoints.Any())
                    return retval;

                this.Flight.ReclearanceInFlightOriginalFlightRoutePoints.ForEach(p => retval.Add(new RoutePointViewItem(p)));
                return retval;
            }
        }


        /// <summary>
        /// - get all user defined decision points which could be selected 
        /// </summary>
        public ObservableCollection<IRoutePointViewItem> ReclearanceInFlightUserDefinedRoutePoints
        {
            get
            {
                // Created on first read with a single placeholder entry; selecting that entry
                // opens the user-defined waypoint dialog. Created points are appended after it.
                if (this.m_ReclearanceInFlightUserDefinedRoutePoints == null)
                    this.m_ReclearanceInFlightUserDefinedRoutePoints = new ObservableCollection<IRoutePointViewItem>
                    {
                        new DummyRoutePointViewItem("Click here to create a user defined route point...")
                    };

                return this.m_ReclearanceInFlightUserDefinedRoutePoints;
            }
            set
            {
                // Replacing the collection drops the placeholder unless the new collection
                // contains one.
                this.m_ReclearanceInFlightUserDefinedRoutePoints = value;
                RaisePropertyChanged(() => this.ReclearanceInFlightUserDefinedRoutePoints);
            }
        }

        /// <summary>
        /// - the actual selected decision point has been changed, 
        /// - now check what has to be done
        /// </summary>
        public IRoutePointViewItem ReclearanceInFlightSelectedDecisionPoint
        {
            get { return this.m_ReclearanceInFlightSelectedDecisionPoint; }
            // Without a flight the setter does nothing, and no change notification is raised.
            set
            {
                if (this.Flight == null)
                    return;

                // Null clears both the flight's decision point and the selection; the code below
                // still runs with a null point.
                if (value == null)
                {
                    this.Flight.ReclearanceInFlightSelectedDecisionPoint = null;
                    this.m_ReclearanceInFlightSelectedDecisionPoint = null;
                }

                // A real route point is written to the flight first, because
                // UpdateReclearanceInFlightProperties reads it from there to rebuild the route.
                if (value is RoutePointViewItem selectedRoutePointViewItem)
                {
                    this.Flight.ReclearanceInFlightSelectedDecisionPoint = selectedRoutePointViewItem.RoutePoint;
                    this.m_ReclearanceInFlightSelectedDecisionPoint = selectedRoutePointViewItem;
                    this.UpdateReclearanceInFlightProperties();
                }


                // For the placeholder only the selection changes; the flight keeps its previous
                // decision point while the dialog opens.
                if (value is DummyRoutePointViewItem dummyRoutePointViewItem)
                {
                    this.m_ReclearanceInFlightSelectedDecisionPoint = dummyRoutePointViewItem;
                    this.StartSelectUserDefinedReclearanceWaypoint();
                }

                //select new route point
                FlightDataController.AddTemporaryItem(this.Flight.ReclearanceInFlightSelectedDecisionPoint, false);

                // The temporary item added just above is the flight's current decision point,
                // which may be null or the point kept from an earlier selection.
                RaisePropertyChanged(() => this.ReclearanceInFlightSelectedDecisionPoint);
            }
        }

        /// <summary>
        /// Rebuilds the reclearance flight route so that it starts at the selected decision point
        /// and runs to the destination. It returns without change unless the flight is a
        /// reclearance flight with a destination and a decision point.
        /// </summary>
        private void UpdateReclearanceInFlightProperties()
        {
            if (this.Flight == null || !this.Flight.IsReclearenceFlight || this.Flight.DestinationAirport == null || this.Flight.ReclearanceInFlightSelectedDecisionPoint == null)
                return;

            //the decision point may be user defined, then we have to insert a position instead of an itentifier
            var str = string.Empty;
            // A point carrying the user-defined waypoint id has no database identifier, so its
            // position is written out as text instead.
            if (this.Flight.ReclearanceInFlightSelectedDecisionPoint.PointId == ReclearanceInFlightUDWPPointId)
            {
                var sphereCoord2D = this.Flight.ReclearanceInFlightSelectedDecisionPoint.Position.SpherePos2D;
                // Latitude and longitude are formatted in decimal form and every space is removed,
                // giving one token to use as the route start.
                str = new SelnoTix.Legacy.Navigation.clsPosition(sphereCoord2D.Latitude, sphereCoord2D.Longitude).ToString(SelnoTix.Legacy.Navigation.clsPosition.PositionFormats.Format_Decimal).Replace(" ", "");
            }
            else
            {
                str = this.Flight.ReclearanceInFlightSelectedDecisionPoint.PointId;
            }

            //now be able to create a new flight route from the new start point
            var isEndOfRun = true;
            // The route is built from the start text, the flight's rules and an end-of-run flag of
            // true. It then goes through CreateCustomFlightRoute with the same text, and its SID
            // is removed before the reclearance flight level is set.
            var createdFlightRoute = this.Flight.DestinationFlightRouteController.CreateFlightRoute(this.Flight.FlightRules, str, isEndOfRun);
            createdFlightRoute.FlightRules = this.Flight.FlightRules;
            // The rules are copied onto the created route before it is turned into the custom
            // route assigned to the flight.
            this.Flight.FlightRoute = this.Flight.DestinationFlightRouteController.CreateCustomFlightRoute(createdFlightRoute, str, isEndOfRun);

            //remove the SID
            this.Flight.FlightRoute.RemoveSid();

            //also set the actual flightlevel
            this.Flight.FlightRoute.FlightLevel = this.Flight.ReclearanceInFlightFlightlevel;
        }

        /// <summary>
        /// Assigns a fresh OK command each time the dialog opens, so OK always calls
        /// CreateUserDefinedReclearanceWaypoint.
        /// </summary>
        private void StartSelectUserDefinedReclearanceWaypoint()
        {
            this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.OkCommand = new RelayCommand(this.CreateUserDefinedReclearanceWaypoint, this.CreateUserDefinedReclearanceWaypoint_CanExecute);
            this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.Show = true;
        }

        /// <summary>
        /// OK stays disabled until the dialog reports its inputs valid.
        /// </summary>
        private bool CreateUserDefinedReclearanceWaypoint_CanExecute()
        {
            return this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.AreInputsValid();
        }

        /// <summary>
        /// Builds a route point from the dialog's choice, either a map-picked coordinate or a
        /// database waypoint. The point is added to the list and selected, and the dialog is then
        /// hidden.
        /// </summary>
        private void CreateUserDefinedReclearanceWaypoint()
        {
            //get the selected values
            if (this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.SelectedWaypointSelection == WaypointSelection.PickedOnMap)
            {
                // A null coordinate adds nothing, but the dialog is still hidden below.
                var coordinate = this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.GetCoordinate();
                if (coordinate != null)
                {
                    // Map points get the fixed user-defined name and id, so
                    // UpdateReclearanceInFlightProperties later formats their position instead of
                    // using an identifier.
                    IRoutePointViewItem routePointViewItem = new RoutePointViewItem(this.CreateUserDefinedRoutePoint(coordinate));                    
                    this.ReclearanceInFlightUserDefinedRoutePoints.Add(routePointViewItem);
                    // Selecting through the property runs the full setter, so the flight's
                    // decision point is set and its route rebuilt.
                    this.ReclearanceInFlightSelectedDecisionPoint = routePointViewItem;
                }
            }
            else
            {
                //from database
                var navDisplayItem = this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.SelectedWaypoint;
                // With no waypoint chosen, nothing is added and the selection stays unchanged.
                if (navDisplayItem != null)
                {
                    // Database points keep their navaid identifier as PointId, so the route is
                    // started from that identifier.
                    IRoutePointViewItem routePointViewItem = new RoutePointViewItem(this.CreateUserDefinedRoutePoint(navDisplayItem));                    
                    this.ReclearanceInFlightUserDefinedRoutePoints.Add(routePointViewItem);
                    this.ReclearanceInFlightSelectedDecisionPoint = routePointViewItem;
                }
            }

            // Both properties are raised even when nothing was added.
            RaisePropertyChanged(() => this.ReclearanceInFlightUserDefinedRoutePoints);
            RaisePropertyChanged(() => this.ReclearanceInFlightSelectedDecisionPoint);
            // The dialog is hidden whichever branch ran.
            this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel.Show = false;
        }

        /// <summary>
        /// Every map-picked point shares the same name and PointId; only the position tells them
        /// apart.
        /// </summary>
        private ERoutePoint CreateUserDefinedRoutePoint(ICoordinate coordinate)
        {
            return new ERoutePoint
            {                
                Name = ReclearanceInFlightUDWPName,
                PointId = ReclearanceInFlightUDWPPointId,
                Position = new ASPoint(coordinate)
            };
        }

        /// <summary>
        /// Copies the navaid's name, identifier and coordinate into a new route point.
        /// </summary>
        private ERoutePoint CreateUserDefinedRoutePoint(NAVDisplayItem displayItem)
        {
            return new ERoutePoint
            {                
                Name = displayItem.Name,
                PointId = displayItem.Identifier,
                Position = new ASPoint(displayItem.Coordinate)
            };
        }

        /// <summary>
        /// Null when no aircraft is set or its type has no configuration list; otherwise the
        /// existing aircraftConfigurationList field is returned.
        /// </summary>
        public ObservableCollection<EAircraftStructureProfile> AircraftConfigurationList
        {
            get
            {
                if (FlightDataController?.Aircraft == null)
                    return null;

                if (FlightDataController?.AircraftType?.ConfigurationList == null)
                    return null;

                return aircraftConfigurationList;
            }
        }

        /// <summary>
        /// Reads from and writes to the controller's selected aircraft configuration.
        /// </summary>
        public EAircraftStructureProfile SelectedConfiguration
        {
            get
            {
                return FlightDataController.SelectedAircraftConfiguration;
            }
            set
            {
                // Null or an unchanged value is ignored, but the change notification below is
                // raised in every case.
                if (value != null && value != this.SelectedConfiguration)
                {
                    // The mass-and-balance dirty flag is cleared before the new configuration is
                    // applied.
                    this.MassBalanceViewModel.IsDirty = false;
                    FlightDataController.SelectedAircraftConfiguration = value;
                }


                RaisePropertyChanged(() => SelectedConfiguration);
            }
        }

        /// <summary>
        /// False when any link from the flight spec to the passenger compartment list is null;
        /// otherwise true when the list has at least one entry.
        /// </summary>
        public bool HasPaxCompartments
        {
            get
            {
                if (FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.AircraftState == null || FlightDataController.FlightSpec.AircraftState.Structure == null || FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList == null)
                    return false;

                return (FlightDataController.FlightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).Count() > 0;
            }
        }

        /// <summary>
        /// Same null chain as for passengers, but also false while the flight is set to carry
        /// maximum cargo.
        /// </summary>
        public bool HasCargoCompartments
        {
            get
            {
                if (FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.AircraftState == null || FlightDataController.FlightSpec.AircraftState.Structure == null || FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList == null)
                    return false;

                if (FlightDataController.FlightSpec.ShouldCarryMaxCargo)
                    return false;

                return (FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList).Count() > 0;
            }
        }

        /// <summary>
        /// Same null chain and count as HasCargoCompartments, but without the max-cargo condition.
        /// </summary>
        public bool HasLoadCompartments
        {
            get
            {
                if (FlightDataController.FlightSpec == null || FlightDataController.FlightSpec.AircraftState == null || FlightDataController.FlightSpec.AircraftState.Structure == null || FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList == null)
                    return false;

                return (FlightDataController.FlightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList).Count() > 0;
            }
        }
        /// <summary>
        /// Reads and writes the max-cargo flag on the flight spec.
        /// </summary>
        public bool UseCargoLoadType
        {
            get { return FlightDataController.FlightSpec.ShouldCarryMaxCargo; }
            set
            {
                this.FlightDataController.FlightSpec.ShouldCarryMaxCargo = value;

                // HasCargoCompartments depends on this flag, so it is re-raised together with
                // UseMaxCargo.
                RaisePropertyChanged(() => this.UseMaxCargo);

                RaisePropertyChanged(() => this.HasCargoCompartments);
            }
        }

        /// <summary>
        /// Read-only: the cruise flight level from the flight spec.
        /// </summary>
        public int Flightlevel
        {
            get { return FlightDataController.FlightSpec.Flightlevel; }
        }

        /// <summary>
        /// Flight level for the leg from the destination to the first alternate.
        /// </summary>
        public int FlightlevelAlt1
        {
            get
            {
                return FlightDataController.FlightSpec.FlightlevelAlt1;
            }
            set
            {
                // Entering the current value changes nothing.
                if (FlightDataController.FlightSpec.FlightlevelAlt1 != value)
                {
                    // A level rejected by the MEL check is dropped silently, and no change
                    // notification is raised.
                    if (!FlightDataController.ValidateMelFlightLevel(value))
                        return;

                    // The entered level is adjusted to a legal even/odd level for the
                    // destination-to-ALT1 direction. The last argument is true when the new value
                    // is below the current one: entering 240 over 250 passes true.
                    var flightLevel = MFlightLevelCalculator.GetLegalFlightLevelInAccordanceWithEvenOdd(value, FlightDataController.Aircraft, FlightDataController.DestinationAirport, FlightDataController.ALT1, FlightDataController.FlightSpec.FlightlevelAlt1 > value);
                    // The adjusted level, not necessarily the typed one, is stored with
                    // FlightPlanning as its source.
                    this.FlightDataController.FlightSpec.SetFlightLevelAlt1(flightLevel, EFlightLevelSource.FlightPlanning);
                    // After a manual entry, the flag for changing this level on route changes is
                    // cleared.
                    FlightDataController.FlightSpec.ShouldFlightlevelAlt1ChangeDueToRouteChange = false;
                    RaisePropertyChanged(() => FlightlevelAlt1);
                }
            }
        }

        /// <summary>
        /// Flight level for the leg to the second alternate, handled like ALT1.
        /// </summary>
        public int FlightlevelAlt2
        {
            get
            {
                return FlightDataController.FlightSpec.FlightlevelAlt2;
            }
            set
            {
                if (FlightDataController.FlightSpec.FlightlevelAlt2 != value)
                {
                    if (!FlightDataController.ValidateMelFlightLevel(value))
                        return;

                    // Unlike ALT1, the leg starts at the airport returned by
                    // GetAlt2RouteDepartureAirport rather than at the destination.
                    var flightLevel = MFlightLevelCalculator.GetLegalFlightLevelInAccordanceWithEvenOdd(value, FlightDataController.Aircraft, FlightDataController.FlightSpec.GetAlt2RouteDepartureAirport(), FlightDataController.ALT2, FlightDataController.FlightSpec.FlightlevelAlt2 > value);
                    this.FlightDataController.FlightSpec.SetFlightLevelAlt2(flightLevel, EFlightLevelSource.FlightPlanning);
                    FlightDataController.FlightSpec.ShouldFlightlevelAlt2ChangeDueToRouteChange = false;
                    RaisePropertyChanged(() => FlightlevelAlt2);
                }
            }
        }

    }
}
