/*
 * Tells bound views which FlightViewModel properties to re-read after flight data changes, grouped
 * by area: aircraft and mass, route, meta and time. The two-flag methods take bFlightSpecChanged
 * and bFlightLogChanged and raise only the notifications for the part that changed, plus a set
 * that is always raised. The overloads taking (IEvent, EventArgs, string) ignore their arguments
 * and forward with the spec flag set and the log flag clear, or simply return true.
 * raiseAircraftPropertyChanges also recomputes the cached m_LoadValue from FlightDataController
 * before raising LoadValue, so the binding reads the new figure.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.ComponentModel;
using System.Windows;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.RunwaySelector;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Speed;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using static SelnoTix.Utility.ASUnits.ASMass.ASMass;
using static System.Diagnostics.Debug;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Holds all data management related to the Flight View.
    /// </summary>
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        #region Private Methods

        /// <summary>
        /// Refreshes only the driftdown, MEL and runway-analysis take-off limits, then the combined
        /// TakeOffMassLimit; the CB-uploaded, structural, AC-config and user-specified limits are
        /// raised only by raiseAircraftPropertyChanges.
        /// </summary>
        protected void raiseTakeOffMassLimitPropertyChanges()
        {
            this.RaisePropertyChanged( () => TakeOffMassLimitDriftdown );
            this.RaisePropertyChanged( () => TakeOffMassLimitMel );
            this.RaisePropertyChanged( () => TakeOffMassLimitRunwayAnalysis );
            this.RaisePropertyChanged( () => TakeOffMassLimit );
        }

        /// <summary>
        /// Counterpart for landing mass: the MEL and runway-analysis limits, then LandingMassLimit,
        /// with the combined value raised last as in the take-off method.
        /// </summary>
        protected void raiseLandingMassLimitPropertyChanges()
        {
            this.RaisePropertyChanged(() => LandingMassLimitMel);
            this.RaisePropertyChanged(() => LandingMassLimitRunwayAnalysis);
            this.RaisePropertyChanged(() => LandingMassLimit);
        }
        /// <summary>
        /// Raises aircraft, load, fuel and mass-limit notifications; the spec block covers
        /// identity, configuration, mass and airport-list bindings, the log block covers load and
        /// fuel figures, and the block after both runs on every call, even with both flags false.
        /// Always returns true.
        /// </summary>
        protected bool raiseAircraftPropertyChanges( bool bFlightSpecChanged, bool bFlightLogChanged  )
        {
            if( bFlightSpecChanged )
            {
                // The null checks follow the equality test, so two null airports, which compare
                // equal, are excluded; only a real round trip enables the flight level selector
                // and resets SelectedOptFL from the current Flightlevel.
                if (Flight.DepartureAirport == Flight.DestinationAirport && Flight.DepartureAirport != null && Flight.DestinationAirport != null)
                {
                    FLSelectorIsEnabled = true;
                    SelectedOptFL = new OptFlightlevel(Flightlevel);
                }

                // The backing field m_LoadValue is written directly instead of through the
                // LoadValue setter, and the notification at the end of this block publishes it.
                // For a zero-fuel-mass load type the dry operating mass is added back; for example
                // a TotalLoad of 12 t with a DryOperatingMass of 40 t gives 52 t.
                if (FlightDataController.FlightSpec.SelectedLoadType.TypeId == (int)ELoadTypes.ZeroFuelMass)
                {
                    m_LoadValue = FlightDataController.TotalLoad + DryOperatingMass;
                }
                else
                {
                    m_LoadValue = FlightDataController.TotalLoad;

                    // With the cargo load type and UseMaxCargo set, the current load is also kept
                    // in m_LastMaxCargo as the last maximum cargo figure.
                    if (FlightDataController.FlightSpec.SelectedLoadType.TypeId == (int)ELoadTypes.Cargo && UseMaxCargo)
                    {
                        m_LastMaxCargo = m_LoadValue;
                    }
                }

                // Spec-dependent aircraft identity, flight number, callsign, cost index use and
                // deviation values.
                this.RaisePropertyChanged(() => Aircraft);
                this.RaisePropertyChanged(() => AircraftMinRWYL);
                this.RaisePropertyChanged(() => FLTNumber);
                this.RaisePropertyChanged(() => ATCCallsign);
                this.RaisePropertyChanged(() => FLTNumberAndATCCallsign);
                this.RaisePropertyChanged(() => IsUsingCostIndex);

                this.RaisePropertyChanged(() => AircraftSpeedDeviationValue);
                this.RaisePropertyChanged(() => AircraftFuelBurnDeviationValue);
                
                this.RaisePropertyChanged(() => DefaultUnit);

                // Configuration and its mass limits are raised before the masses that follow,
                // grouped with pax and cargo compartment flags.
                this.RaisePropertyChanged(() => AircraftConfigurationList);
                this.RaisePropertyChanged(() => SelectedConfiguration);
                this.RaisePropertyChanged(() => AircraftRampMassLimit);
                this.RaisePropertyChanged(() => AircraftZeroFuelMassLimit);

                this.RaisePropertyChanged(() => TotalPax);
                this.RaisePropertyChanged(() => AircraftDryOperatingMass);
                this.RaisePropertyChanged(() => DryOperatingMassUserSpecified);
                this.RaisePropertyChanged(() => DryOperatingMass);
                this.RaisePropertyChanged(() => AircraftRampMass);
                this.RaisePropertyChanged(() => AircraftTakeOffMass);
                this.RaisePropertyChanged(() => AircraftTrafficLoad);
                this.RaisePropertyChanged(() => HasPaxCompartments);
                this.RaisePropertyChanged(() => HasCargoCompartments);
                this.RaisePropertyChanged( () => HasLoadCompartments );
                this.RaisePropertyChanged( () => UseCargoLoadType );

                // Airport candidate lists for departure and destination, then the load value set
                // above and its load type.
                this.RaisePropertyChanged(() => LazyADEPAirports);
                this.RaisePropertyChanged(() => LazyDESTAirports);
                this.RaisePropertyChanged(() => TotalPax);
                this.RaisePropertyChanged(() => LoadValue);
                this.RaisePropertyChanged(() => SelectedLoadType);
 
            }

            // Repeats the load recomputation so that a log-only change still refreshes LoadValue,
            // then raises the fuel breakdown and landing mass.
            if( bFlightLogChanged )
            {
                if (FlightDataController.FlightSpec.SelectedLoadType.TypeId == (int)ELoadTypes.ZeroFuelMass)
                {
                    m_LoadValue = FlightDataController.TotalLoad + DryOperatingMass;
                }
                else
                {
                    m_LoadValue = FlightDataController.TotalLoad;
                    if (FlightDataController.FlightSpec.SelectedLoadType.TypeId == (int)ELoadTypes.Cargo && UseMaxCargo)
                    {
                        m_LastMaxCargo = m_LoadValue;
                    }
                }

                this.RaisePropertyChanged(() => LoadValue);
                this.RaisePropertyChanged(() => SelectedLoadType);

                this.RaisePropertyChanged(() => AircraftTrafficLoad);

                this.RaisePropertyChanged( () => AircraftTotalFuel );
                this.RaisePropertyChanged( () => AircraftActualFuel );
                this.RaisePropertyChanged( () => AircraftBallastFuel );
                this.RaisePropertyChanged(() => AircraftAdditionalFuel);
                this.RaisePropertyChanged( () => AircraftAlternate1Fuel );
                this.RaisePropertyChanged( () => AircraftAlternate2Fuel );
                this.RaisePropertyChanged( () => AircraftContingencyFuel );
                this.RaisePropertyChanged( () => AircraftDestFuel );
                this.RaisePropertyChanged( () => AircraftExtraFuel );
                this.RaisePropertyChanged( () => AircraftFinalReserveFuel );
                this.RaisePropertyChanged( () => AircraftHoldingFuel );
                this.RaisePropertyChanged( () => AircraftMinimumRequiredFuel );
                this.RaisePropertyChanged( () => AircraftTaxiFuel );
                this.RaisePropertyChanged( () => AircraftTripFuel );
                this.RaisePropertyChanged(() => AircraftSpeedDeviationValue);
                this.RaisePropertyChanged(() => AircraftFuelBurnDeviationValue);
                
                this.RaisePropertyChanged( () => AircraftLandingMass );
            }

           // Raised regardless of the flags: actual fuel limit, aircraft state, dry operating mass
           // and every take-off and landing mass limit component followed by its combined total.
           this.RaisePropertyChanged(() => AircraftActualFuelLimit);

           this.RaisePropertyChanged(() => AircraftState);

           this.RaisePropertyChanged(()=> AircraftDryOperatingMass);
           this.RaisePropertyChanged(()=> DryOperatingMassUserSpecified);
           this.RaisePropertyChanged(()=> DryOperatingMass);

           this.RaisePropertyChanged(()=> TakeOffMassLimitCBUploaded);
           this.RaisePropertyChanged(()=> TakeOffMassLimitStructural);
           this.RaisePropertyChanged(()=> TakeOffMassLimitACConfig);
           this.RaisePropertyChanged(()=> TakeOffMassLimitUserSpecified);
           this.RaisePropertyChanged( () => TakeOffMassLimitMel );
           this.RaisePropertyChanged( () => TakeOffMassLimitRunwayAnalysis );
           this.RaisePropertyChanged( () => TakeOffMassLimitDriftdown );
           this.RaisePropertyChanged(()=> TakeOffMassLimit);

           this.RaisePropertyChanged(()=> LandingMassLimitCBUploaded);
           this.RaisePropertyChanged(()=> LandingMassLimitStructural);
           this.RaisePropertyChanged(()=> LandingMassLimitACConfig);
           this.RaisePropertyChanged(()=> LandingMassLimitUserSpecified);
           this.RaisePropertyChanged(()=> LandingMassLimitMel);
           this.RaisePropertyChanged( () => LandingMassLimitRunwayAnalysis );
           this.RaisePropertyChanged( () => LandingMassLimit );

           // Traffic load limit and the display flags for special conditions, ballast tank,
           // company fuel and holding fuel close the unconditional set.
           this.RaisePropertyChanged(()=> AircraftTrafficLoadLimit);

           this.RaisePropertyChanged(()=> SpecialConditionsText);
           this.RaisePropertyChanged(()=> AircraftUseBallastTank);
           this.RaisePropertyChanged(()=> AircraftCompanyFuelVisible);
           this.RaisePropertyChanged( () => AircraftHoldingFuelVisible );

            return true;
        }

        /// <summary>
        /// Observer-style signature; eventType, eventArgs and propertyName are not used, and every
        /// route event is treated as a spec change with no log change.
        /// </summary>
        protected bool raiseRoutePropertyChanges( IEvent eventType, EventArgs eventArgs, string propertyName )
        {
            return raiseRoutePropertyChanges( true, false );
        }

        /// <summary>
        /// Raises route notifications per flag: the spec block covers airports, runways, ATC route,
        /// flight level and great-circle distance for the main leg and the three alternates, and
        /// the log block covers planned distance and time. Always returns true.
        /// </summary>
        protected bool raiseRoutePropertyChanges( bool bFlightSpecChanged, bool bFlightLogChanged )
        {
            if( bFlightSpecChanged )
            {
                this.RaisePropertyChanged(() => DepartureAirport);
                this.RaisePropertyChanged(() => DepartureRunway);
                this.RaisePropertyChanged(() => DestinationAirport);
                this.RaisePropertyChanged(() => DestinationRunway);

                this.RaisePropertyChanged(() => ATCRoute);
                
                this.RaisePropertyChanged(() => Flightlevel);
                this.RaisePropertyChanged(() => GreatcircleDistance);
                
                // Beyond notification, this pushes the current Aircraft into the route view model;
                // the null-conditional call skips it when RouteViewModel is null.
                RouteViewModel?.ChangeAircraft( Aircraft );
               
                // First alternate: airport, runway, ATC route, candidate list, flight level,
                // distance and selection flag; the same seven notifications follow for ALT2 and
                // DALT.
                this.RaisePropertyChanged(() => ALT1);
                this.RaisePropertyChanged(() => ALT1Runway);
                this.RaisePropertyChanged(() => ALT1ATCRoute);

                this.RaisePropertyChanged(() => LazyALT1Airports);
                
                this.RaisePropertyChanged(() => FlightlevelAlt1);
                this.RaisePropertyChanged(() => ALT1GreatcircleDistance);
                this.RaisePropertyChanged(() => IsAlternate1Selected);

                this.RaisePropertyChanged(() => ALT2);
                this.RaisePropertyChanged(() => ALT2Runway);
                this.RaisePropertyChanged(() => ALT2ATCRoute);

                this.RaisePropertyChanged(() => LazyALT2Airports);

                this.RaisePropertyChanged(() => FlightlevelAlt2);
                this.RaisePropertyChanged(() => ALT2GreatcircleDistance);
                this.RaisePropertyChanged(() => IsAlternate2Selected);

                // DALT, the departure alternate, has its selection flag named
                // IsDepartureAlternateSelected rather than following the ALT1 and ALT2 naming.
                this.RaisePropertyChanged(() => DALT);
                this.RaisePropertyChanged(() => DALTRunway);
                this.RaisePropertyChanged(() => DALTATCRoute);

                this.RaisePropertyChanged(() => LazyDALTAirports);

                this.RaisePropertyChanged(() => FlightlevelDAlt);
                this.RaisePropertyChanged(() => DALTGreatcircleDistance);
                this.RaisePropertyChanged(() => IsDepartureAlternateSelected);

            }

            // Distance and time of the main route and of ALT1, ALT2 and DALT, raised only when the
            // flight log changed.
            if( bFlightLogChanged )
            {
               this.RaisePropertyChanged(() => RouteDistance);
               this.RaisePropertyChanged(() => RouteTime);

               this.RaisePropertyChanged(() => ALT1RouteDistance);
               this.RaisePropertyChanged(() => ALT1RouteTime);

               this.RaisePropertyChanged(() => ALT2RouteDistance);
               this.RaisePropertyChanged(() => ALT2RouteTime);

               this.RaisePropertyChanged(() => DALTRouteDistance);
               this.RaisePropertyChanged(() => DALTRouteTime);
            }

            return true;
        }

        /// <summary>
        /// Meta events raise no notification; the handler only reports true.
        /// </summary>
        protected bool raiseMetaPropertyChanges( IEvent eventType, EventArgs eventArgs, string propertyName )
        {
            return true;
        }

        /// <summary>
        /// Time events are forwarded to the two-flag time overload as a spec change with no log
        /// change, matching the route handler.
        /// </summary>
        protected bool raiseTimePropertyChanges( IEvent eventType, EventArgs eventArgs, string propertyName )
        {
            return raiseTimePropertyChanges( true, false );
        }

        #endregion
    }
}
