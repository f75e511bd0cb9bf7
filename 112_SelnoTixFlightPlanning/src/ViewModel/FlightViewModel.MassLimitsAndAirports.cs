/*
 * Mass limits, aircraft masses, departure date and time, and airport choices are exposed to the
 * flight view here, read from and written to FlightDataController and its FlightSpec. Most limit
 * getters return a zero mass in DefaultUnit when the controller, spec or value is null. The
 * optional limits also set a visibility flag while being read, and that flag raises its own change
 * notification, so the view learns whether to show a row as a side effect of binding the value.
 * Setters write to FlightSpec or the controller, then notify dependent properties. Airport setters
 * also clear routes that depend on that airport and rebuild the next-leg list.
 */
using LoadTypeEnum = SelnoTix.Domain.ASInterfaces.EntityInterfaces.ELoadTypes;
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Linq;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.FlightPlanning.View;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using CommonServiceLocator;
using SelnoTix.Domain.Flight;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Domain.Users;
using SelnoTix.Domain.Airport;
using SelnoTix.UIUtilities.RunwaySelector;
using SelnoTix.Domain.ASFlight.Entity.CostIndex;
using Telerik.Windows.Controls;
using SelnoTix.Utility.ASGeometry;
using System.ComponentModel;
using Telerik.Windows.Data;
using System.IO;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {

        //Aircraft
        private bool m_TakeOffMassLimitRunwayAnalysisVisible;
        /// <summary>
        /// Written only by the TakeOffMassLimitRunwayAnalysis getter. The setter raises a
        /// notification even when the value is unchanged, so every read of that getter also
        /// notifies this flag.
        /// </summary>
        public bool IsTakeOffMassLimitRunwayAnalysisVisible
        {
            get { return m_TakeOffMassLimitRunwayAnalysisVisible; }
            set
            {
                m_TakeOffMassLimitRunwayAnalysisVisible = value;
                RaisePropertyChanged(() => IsTakeOffMassLimitRunwayAnalysisVisible);
            }
        }
        /// <summary>
        /// A non-null runway analysis limit in FlightSpec turns the flag on and is returned.
        /// Otherwise the flag goes off and a zero mass is returned, so the view always gets a value
        /// to format. The flag is only correct after this getter has been read at least once.
        /// </summary>
        public ASMass TakeOffMassLimitRunwayAnalysis
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis != null)
                {
                    IsTakeOffMassLimitRunwayAnalysisVisible = true;
                }
                else
                {
                    IsTakeOffMassLimitRunwayAnalysisVisible = false;
                    // A zero placeholder in DefaultUnit, returned instead of null; the view tells
                    // "no limit" apart from a real zero through the flag, not through this value.
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.TakeOffMassLimitRunwayAnalysis;
            }
        }
        private bool m_TakeOffMassLimitACConfigVisible;
        /// <summary>
        /// Same pattern as the runway analysis flag; set only by the TakeOffMassLimitACConfig
        /// getter.
        /// </summary>
        public bool IsTakeOffMassLimitACConfigVisible
        {
            get { return m_TakeOffMassLimitACConfigVisible; }
            set
            {
                m_TakeOffMassLimitACConfigVisible = value;
                RaisePropertyChanged(() => IsTakeOffMassLimitACConfigVisible);
            }
        }
        /// <summary>
        /// Same rule as TakeOffMassLimitRunwayAnalysis: a missing controller, spec or value gives
        /// flag false and zero mass.
        /// </summary>
        public ASMass TakeOffMassLimitACConfig
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimitACConfig != null)
                {
                    IsTakeOffMassLimitACConfigVisible = true;
                }
                else
                {
                    IsTakeOffMassLimitACConfigVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.TakeOffMassLimitACConfig;
            }
        }
        private bool m_TakeOffMassLimitMelVisible;
        /// <summary>
        /// Set only by the TakeOffMassLimitMel getter, each time it is read.
        /// </summary>
        public bool IsTakeOffMassLimitMelVisible
        {
            get { return m_TakeOffMassLimitMelVisible; }
            set
            {
                m_TakeOffMassLimitMelVisible = value;
                RaisePropertyChanged(() => IsTakeOffMassLimitMelVisible);
            }
        }
        /// <summary>
        /// Follows the same null-to-zero and visibility rule as the other optional take-off limits.
        /// </summary>
        public ASMass TakeOffMassLimitMel
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimitMel != null)
                {
                    IsTakeOffMassLimitMelVisible = true;
                }
                else
                {
                    IsTakeOffMassLimitMelVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.TakeOffMassLimitMel;
            }
        }
        private bool m_TakeOffMassLimitCBUploadedVisible;
        /// <summary>
        /// Set only by the TakeOffMassLimitCBUploaded getter, each time it is read.
        /// </summary>
        public bool IsTakeOffMassLimitCBUploadedVisible
        {
            get { return m_TakeOffMassLimitCBUploadedVisible; }
            set
            {
                m_TakeOffMassLimitCBUploadedVisible = value;
                RaisePropertyChanged(() => IsTakeOffMassLimitCBUploadedVisible);
            }
        }
        /// <summary>
        /// Follows the same null-to-zero and visibility rule as the other optional take-off limits.
        /// </summary>
        public ASMass TakeOffMassLimitCBUploaded
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimitCBUploaded != null)
                {
                    IsTakeOffMassLimitCBUploadedVisible = true;
                }
                else
                {
                    IsTakeOffMassLimitCBUploadedVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.TakeOffMassLimitCBUploaded;
            }
        }
        /// <summary>
        /// The getter falls back to zero like the others, but no visibility flag is kept, because
        /// the user value row is not hidden by this code.
        /// </summary>
        public ASMass TakeOffMassLimitUserSpecified
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimitUserSpecified != null)
                {
                    return FlightDataController.FlightSpec.TakeOffMassLimitUserSpecified;
                }
                return ASMass.Create(0, DefaultUnit);
            }
            set
            {
                // Written straight into FlightSpec. TakeOffMassLimit is notified as well, so the
                // view re-reads the effective limit, whose value FlightSpec decides.
                FlightDataController.FlightSpec.TakeOffMassLimitUserSpecified = value;
                RaisePropertyChanged(() => TakeOffMassLimitUserSpecified);
                RaisePropertyChanged(() => TakeOffMassLimit);
            }
        }
        /// <summary>
        /// A read-only effective limit with no visibility flag; it returns zero in DefaultUnit when
        /// the controller, spec or limit is absent.
        /// </summary>
        public ASMass TakeOffMassLimit
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.TakeOffMassLimit != null)
                {
                    return FlightDataController.FlightSpec.TakeOffMassLimit;
                }
                return ASMass.Create(0, DefaultUnit);
            }
        }
        /// <summary>
        /// A pass-through to the controller with no null guard, unlike the limit getters above.
        /// </summary>
        public ASMass AircraftDryOperatingMass
        {
            get{ return FlightDataController.AircraftDryOperatingMass; }
        }
        public ASMass DryOperatingMass
        {
            get { return FlightDataController.DryOperatingMass; }
        }

        public bool IsDryOperatingMassUserSpecifiedVisible
        {
            get { return FlightDataController.IsDryOperatingMassUserSpecifiedVisible; }
        }

        public bool IsDryOperationMassEditable
        {
            get { return FlightDataController.IsDryOperationMassEditable; }
        }

        /// <summary>
        /// The getter returns the stored user dry operating mass, or zero in DefaultUnit when any
        /// link in the chain is null.
        /// </summary>
        public ASMass DryOperatingMassUserSpecified
        {
            get
            {
                if (FlightDataController != null &&
                    FlightDataController.FlightSpec != null &&
                    FlightDataController.FlightSpec.DryOperatingMassUserSpecified != null)
                {
                    return FlightDataController.FlightSpec.DryOperatingMassUserSpecified;
                }
                return ASMass.Create(0, DefaultUnit);
            }
            set
            {
                //Ensure that the DOM u.s does not go above zfmlimit or zfm limit
                if (value > AircraftZeroFuelMassLimit)
                {
                    // First clamp: the user dry operating mass may not exceed the aircraft zero
                    // fuel mass limit.
                    value = AircraftZeroFuelMassLimit;
                }
                // Second clamp, only for the NOZFW load type, where AircraftZeroFuelMass is the
                // selected zero fuel mass. Example: a limit of 60,000, a selected ZFM of 55,000
                // and an input of 62,000 gives 60,000 after the first clamp and 55,000 after this
                // one.
                if (SelectedLoadType!=null && SelectedLoadType.TypeId == (int)LoadTypeEnum.NOZFW && value > AircraftZeroFuelMass)
                {
                    value = AircraftZeroFuelMass;
                }

                // Stored before the payload step, because that step reads the value back from
                // FlightSpec. The payload is then set so that dry operating mass plus payload
                // equals the zero fuel mass, compared in pounds. Example: ZFM 55,000 lb, DOM
                // 40,000 lb and payload 12,000 lb sum to 52,000, which differs, so payload becomes
                // 15,000 lb.
                FlightDataController.FlightSpec.DryOperatingMassUserSpecified = value;

                //Update Payload
                if (Math.Abs(FlightDataController.FlightSpec.DryOperatingMassUserSpecified.In(new Pound()) + FlightDataController.FlightSpec.PayLoad.In(new Pound()) - AircraftZeroFuelMass.In(new Pound())) > double.Epsilon)
                    FlightDataController.FlightSpec.PayLoad = AircraftZeroFuelMass - FlightDataController.FlightSpec.DryOperatingMassUserSpecified;

                RaisePropertyChanged(() => DryOperatingMassUserSpecified);
                // Called after the payload update, so any notifications it raises reflect the new
                // payload as well as the new dry operating mass.
                RaiseMassPropertyChanges();
            }
        }

        /// <summary>
        /// Stored on the controller; only this property is notified, so no mass values are
        /// refreshed here.
        /// </summary>
        public double AircraftSpeedDeviationValue
        {
            get { return FlightDataController.AircraftSpeedDeviation; }
            set
            {
                FlightDataController.AircraftSpeedDeviation = value;
                RaisePropertyChanged(() => AircraftSpeedDeviationValue);
            }
        }

        /// <summary>
        /// Same as the speed deviation: written to the controller, and only this property is
        /// notified.
        /// </summary>
        public double AircraftFuelBurnDeviationValue
        {
            get
            {
                return FlightDataController.AircraftFuelBurnDeviation;
            }
            set
            {
                FlightDataController.AircraftFuelBurnDeviation = value;
                RaisePropertyChanged(() => AircraftFuelBurnDeviationValue);
            }
        }

        /// <summary>
        /// A pass-through with no null guard; the controller supplies the value.
        /// </summary>
        public ASMass AircraftRampMass
        {
            get { return FlightDataController.AircraftRampMass; }
        }

        public ASMass AircraftLandingMass
        {
            get{ return FlightDataController.AircraftLandingMass; }
        }

        /// <summary>
        /// A structural landing limit with zero as its fallback. Unlike the other landing limits,
        /// it has no visibility flag, so its row is not hidden by this code.
        /// </summary>
        public ASMass LandingMassLimitStructural
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitStructural != null)
                {
                    return FlightDataController.FlightSpec.LandingMassLimitStructural;
                }
                return ASMass.Create(0, DefaultUnit);
            }
        }

        private bool m_LandingMassLimitRunwayAnalysisVisible;
        /// <summary>
        /// Written only by the LandingMassLimitRunwayAnalysis getter; notifies on every read of
        /// that getter.
        /// </summary>
        public bool IsLandingMassLimitRunwayAnalysisVisible
        {
            get { return m_LandingMassLimitRunwayAnalysisVisible; }
            set
            {
                m_LandingMassLimitRunwayAnalysisVisible = value;
                RaisePropertyChanged(() => IsLandingMassLimitRunwayAnalysisVisible);
            }
        }
        /// <summary>
        /// Mirrors the take-off runway analysis limit: a missing value gives flag false and zero in
        /// DefaultUnit.
        /// </summary>
        public ASMass LandingMassLimitRunwayAnalysis
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis != null)
                {
                    IsLandingMassLimitRunwayAnalysisVisible = true;
                }
                else
                {
                    IsLandingMassLimitRunwayAnalysisVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.LandingMassLimitRunwayAnalysis;
            }
        }

        private bool m_LandingMassLimitACConfigVisible;
        /// <summary>
        /// Set only by the LandingMassLimitACConfig getter, each time it is read.
        /// </summary>
        public bool IsLandingMassLimitACConfigVisible
        {
            get { return m_LandingMassLimitACConfigVisible; }
            set
            {
                m_LandingMassLimitACConfigVisible = value;
                RaisePropertyChanged(() => IsLandingMassLimitACConfigVisible);
            }
        }
        /// <summary>
        /// Same null-to-zero and visibility rule as the other optional limits.
        /// </summary>
        public ASMass LandingMassLimitACConfig
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitACConfig != null)
                {
                    IsLandingMassLimitACConfigVisible = true;
                }
                else
                {
                    IsLandingMassLimitACConfigVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.LandingMassLimitACConfig;
            }
        }
        private bool m_LandingMassLimitMelVisible;
        /// <summary>
        /// Set only by the LandingMassLimitMel getter, each time it is read.
        /// </summary>
        public bool IsLandingMassLimitMelVisible
        {
            get { return m_LandingMassLimitMelVisible; }
            set
            {
                m_LandingMassLimitMelVisible = value;
                RaisePropertyChanged(() => IsLandingMassLimitMelVisible);
            }
        }
        /// <summary>
        /// Same null-to-zero and visibility rule as the other optional limits.
        /// </summary>
        public ASMass LandingMassLimitMel
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitMel != null)
                {
                    IsLandingMassLimitMelVisible = true;
                }
                else
                {
                    IsLandingMassLimitMelVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }
                return FlightDataController.FlightSpec.LandingMassLimitMel;
            }
        }
        private bool m_LandingMassLimitCBUploadedVisible;
        /// <summary>
        /// Set only by the LandingMassLimitCBUploaded getter, each time it is read.
        /// </summary>
        public bool IsLandingMassLimitCBUploadedVisible
        {
            get { return m_LandingMassLimitCBUploadedVisible; }
            set
            {
                m_LandingMassLimitCBUploadedVisible = value;
                RaisePropertyChanged(() => IsLandingMassLimitCBUploadedVisible);
            }
        }
        /// <summary>
        /// Same null-to-zero and visibility rule as the other optional limits.
        /// </summary>
        public ASMass LandingMassLimitCBUploaded
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitCBUploaded != null)
                {
                    IsLandingMassLimitCBUploadedVisible = true;
                }
                else
                {
                    IsLandingMassLimitCBUploadedVisible = false;
                    return ASMass.Create(0, DefaultUnit);
                }

                return FlightDataController.FlightSpec.LandingMassLimitCBUploaded;
            }
        }
        public ASMass LandingMassLimitUserSpecified
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimitUserSpecified != null)
                {
                    return FlightDataController.FlightSpec.LandingMassLimitUserSpecified;
                }
                return ASMass.Create(0, DefaultUnit);
            }
            set
            {
                // Mirrors the take-off user limit. LandingMassLimit is also notified so the view
                // re-reads the effective landing limit from FlightSpec.
                FlightDataController.FlightSpec.LandingMassLimitUserSpecified = value;
                RaisePropertyChanged(() => LandingMassLimitUserSpecified);
                RaisePropertyChanged(() => LandingMassLimit);
            }
        }
        /// <summary>
        /// A read-only effective landing limit, with zero in DefaultUnit when absent.
        /// </summary>
        public ASMass LandingMassLimit
        {
            get
            {
                if (FlightDataController != null && FlightDataController.FlightSpec != null && FlightDataController.FlightSpec.LandingMassLimit != null)
                {
                    return FlightDataController.FlightSpec.LandingMassLimit;
                }
                return ASMass.Create(0, DefaultUnit);
            }
        }

        //Flight
        public ASMass AircraftZeroFuelMass
        {
            // With the NOZFW load type, the zero fuel mass is the one selected on the controller,
            // not the aircraft's computed value. The DryOperatingMassUserSpecified setter relies
            // on this for its second clamp and its payload arithmetic. This getter reads
            // FlightSpec.SelectedLoadType with no null checks.
            get
            {
                if (FlightDataController.FlightSpec.SelectedLoadType.TypeId == (int)LoadTypeEnum.NOZFW)
                {
                    return FlightDataController.SelectedZeroFuelMass;
                }

                return FlightDataController.AircraftZeroFuelMass;
            }
        }

        public ASMass AircraftTrafficLoad
        {
            get { return FlightDataController.AircraftTrafficLoad; }
        }

        public ASMass AircraftTrafficLoadLimit
        {
            get { return FlightDataController.AircraftTrafficLoadLimit;}
        }

        public ASMass AircraftRampMassLimit
        {
            get { return FlightDataController.AircraftRampMassLimit; }
        }

        /// <summary>
        /// The upper bound for the first clamp on the user dry operating mass.
        /// </summary>
        public ASMass AircraftZeroFuelMassLimit
        {
            get { return FlightDataController.AircraftZeroFuelMassLimit; }
        }

        /// <summary>
        /// Always true; the enabled state of this control does not depend on any flight state.
        /// </summary>
        public bool ShouldDryOperatingMassLimitControlBeEnabled
        {
            get { return true; }
        }

        /// <summary>
        /// Always true, like the dry operating mass control flag.
        /// </summary>
        public bool ShouldTakeOffLimitControlBeEnabled
        {
            get { return true; }
        }

        public bool IsFuelAndSpeedBiasEditable
        {
            get { return FlightDataController.IsFuelAndSpeedBiasEditable; }
        }

        public bool IsFuelAndSpeedBiasVisible
        {
            get { return FlightDataController.IsFuelAndSpeedBiasVisible; }
        }
        /// <summary>
        /// Returns false when no aircraft type is set. Otherwise it returns true only if at least
        /// one cruise profile that is not marked IsExtops is an EAircraftCostIndexedCruiseProfile.
        /// Example: profiles [EXTOPS cost-indexed, non-EXTOPS plain] give false.
        /// </summary>
        public bool IsUsingCostIndex
        {
            get
            {
                if (FlightDataController.AircraftType == null) return false;
                return FlightDataController.AircraftType.CruiseProfileList.Where(c => !c.IsExtops).ToList().Where(c => c is EAircraftCostIndexedCruiseProfile).Count()>0;
            }
        }
        
        public EAircraftState AircraftState
        {
            // The as cast yields null when the spec's aircraft state is not an EAircraftState.
            get { return FlightDataController.FlightSpec.AircraftState as EAircraftState; }
        }       
        
        /// <summary>
        /// The getter returns the full departure DateTime. The setter uses only the date part of
        /// the incoming value.
        /// </summary>
        public DateTime DepartureDate
        {
            get { return FlightDataController.DepartureTime; }
            set
            {
                if (FlightDataController.DepartureTime != value)
                {
                    // Day, month and year come from the new value; hour, minute and second come
                    // from the old departure time. Milliseconds are dropped. No DateTimeKind is
                    // passed, so the result has Kind Unspecified. Example: old time 14:30:15, new
                    // value at 00:00 on another day gives that day at 14:30:15.
                    var day = value.Day;
                    var month = value.Month;
                    var year = value.Year;
                    var oldDepartureTime = FlightDataController.DepartureTime;
                    var newDepartureTime = new DateTime(year, month, day, oldDepartureTime.Hour, oldDepartureTime.Minute, oldDepartureTime.Second);
                    FlightDataController.DepartureTime = newDepartureTime;
                    RaisePropertyChanged(() => DepartureDate);
                    SetTitle();
                    CheckWindOptions();
                    // The outer check compares whole values, times included. A value with the same
                    // date but another time passes that check but rebuilds the same DateTime, so
                    // this second check skips the next-leg rebuild.
                    if(!oldDepartureTime.Equals(newDepartureTime))
                        FlightDataController.BuildFLTNextLegList();
                }
            }
        }
        
        /// <summary>
        /// The getter drops seconds. The setter keeps the old date, takes hours and minutes from
        /// the value, sets seconds to zero and marks the result UTC. There is no guard before the
        /// write, so title and wind checks run on every set.
        /// </summary>
        public TimeSpan TimeOfDeparture
        {
            get
            {
                var timeofday = FlightDataController.DepartureTime;
                return new TimeSpan(timeofday.Hour, timeofday.Minute, 0);
            }
            set
            {
                var hours = value.Hours;
                var minutes = value.Minutes;
                var oldDepartureTime = FlightDataController.DepartureTime;
                var newDepartureTime = new DateTime(oldDepartureTime.Year, oldDepartureTime.Month, oldDepartureTime.Day, hours, minutes, 0, DateTimeKind.Utc);
                FlightDataController.DepartureTime = newDepartureTime;
                SetTitle();
                RaisePropertyChanged(() => TimeOfDeparture);
                CheckWindOptions();
                // The rebuild runs whenever the result differs from the old value. Example: old
                // 09:15:42, new value 09:15 gives 09:15:00, which differs in seconds, so the
                // rebuild runs.
                if (!oldDepartureTime.Equals(newDepartureTime))
                    FlightDataController.BuildFLTNextLegList();
            }
        }
        
        /// <summary>
        /// The getter builds a new display item on every read from the controller's airport and
        /// aircraft and the user field.
        /// </summary>
        public NewAirportDisplayItem DestinationAirport
        {
            get
            {
                return ConvertSingleAirportToAirportDisplayItem(user, FlightDataController.DestinationAirport, FlightDataController.Aircraft);
            }
            set
            {
                if (DestinationAirport != value)
                {
                    // Starts a performance timing that is stopped at the end of this block, so
                    // both calls must stay paired around the change.
                    PerformanceReportLogger.Start(FlightDataController.FlightSpec.Gufi, PerformanceActionType.SelectStatusChangeDestinationAirportFlightData, "Perform change of destination airport from Flight Data view until airport info shown");

                    // Destination, ALT1 and ALT2 routes are cleared before the airport changes.
                    ClearRoutesConcerningDestinationAirport();

                    // A null value clears the destination. Otherwise the display item's Airport is
                    // cast to EAirport.
                    FlightDataController.DestinationAirport = value != null ? (EAirport)value.Airport : null;

                    ResetRunwayAnalysis();
                    // Flight rules, ALT1 candidate airports, reclearance properties and the title
                    // are only refreshed for a non-null airport. The notifications below are
                    // raised in both cases.
                    if (value != null)
                    {
                        UpdateSelectedFlightRules();
                        RaisePropertyChanged(() => ALT1Airports);
                        UpdateReclearanceInFlightProperties();
                        SetTitle();
                    }

                    RaisePropertyChanged(() => IsDestinationSelected);
                    RaisePropertyChanged(() => SelectedOptFL);
                    RaisePropertyChanged(() => IsDESTRunwaySelectionEnabled);
                    RaisePropertyChanged(() => DESTRunways);
                    RaisePropertyChanged(() => LazyDESTRunways);

                    // The next-leg list is rebuilt after any change, including a cleared
                    // destination.
                    FlightDataController.BuildFLTNextLegList();
                    PerformanceReportLogger.Stop(FlightDataController.FlightSpec.Gufi, PerformanceActionType.SelectStatusChangeDestinationAirportFlightData);
                }
            }
        }  
        /// <summary>
        /// A departure change clears the destination and departure alternate route models only; the
        /// ALT1 and ALT2 models are left as they are.
        /// </summary>
        private void ClearRoutesConcerningDepartureAirport()
        {
            RouteViewModel.DestinationModel.ClearSelectedAndAvailableRoutes();
            RouteViewModel.DepartureAlternateModel.ClearSelectedAndAvailableRoutes();
        }

        private void ClearRoutesConcerningAlternate1Airport()
        {
            RouteViewModel.Alternate1Model.ClearSelectedAndAvailableRoutes();
        }

        private void ClearRoutesConcerningAlternate2Airport()
        {
            RouteViewModel.Alternate2Model.ClearSelectedAndAvailableRoutes();
        }

        private void ClearRoutesConcerningDepartureAlternateAirport()
        {
            RouteViewModel.DepartureAlternateModel.ClearSelectedAndAvailableRoutes();
        }

        /// <summary>
        /// A destination change clears the routes to the destination and to both alternates.
        /// </summary>
        private void ClearRoutesConcerningDestinationAirport()
        {
            RouteViewModel.DestinationModel.ClearSelectedAndAvailableRoutes();
            RouteViewModel.Alternate1Model.ClearSelectedAndAvailableRoutes();
            RouteViewModel.Alternate2Model.ClearSelectedAndAvailableRoutes();
        }

        /// <summary>
        /// Mirrors DestinationAirport, except that the DESTAirports candidate list is notified
        /// instead of ALT1Airports, and no performance timing is recorded.
        /// </summary>
        public NewAirportDisplayItem DepartureAirport
        {
            get
            {
                return ConvertSingleAirportToAirportDisplayItem(user, FlightDataController.DepartureAirport,FlightDataController.Aircraft);
            }
            set
            {
                if (DepartureAirport != value)
                {
                    ClearRoutesConcerningDepartureAirport();

                    FlightDataController.DepartureAirport = value != null ? (EAirport)value.Airport : null;

                    ResetRunwayAnalysis();
                    if (value != null)
                    {
                        UpdateSelectedFlightRules();
                        RaisePropertyChanged(() => DESTAirports);
                        SetTitle();
                    }
                    // Reset on every departure change, including a cleared one, so the taxi fuel
                    // override flag does not carry over to a new airport.
                    FlightDataController.HasUserOverridenDefaultTaxiFuel = false;
                    RaisePropertyChanged(() => IsDepartureSelected);
                    RaisePropertyChanged(() => IsADEPRunwaySelectionEnabled);
                    RaisePropertyChanged(() => ADEPRunways);
                    RaisePropertyChanged(() => LazyADEPRunways);
                    FlightDataController.BuildFLTNextLegList();
                }
            }
        }

        /// <summary>
        /// Unlike the ALT2 and main airport setters, this setter does not call ResetRunwayAnalysis.
        /// </summary>
        public NewAirportDisplayItem ALT1
        {
            get
            {
                return ConvertSingleAirportToAirportDisplayItem(user, FlightDataController.ALT1,FlightDataController.Aircraft);
            }
            set
            {
                if (ALT1 != value)
                {
                    ClearRoutesConcerningAlternate1Airport();

                    FlightDataController.ALT1 = value != null ? (EAirport)value.Airport : null;

                    RaiseAllAlternate1PropertyChangedEvents();
                }
            }
        }

        /// <summary>
        /// Also notifies ALT1 itself, so the view re-reads the display item after
        /// FlightDataController.ALT1 has changed.
        /// </summary>
        private void RaiseAllAlternate1PropertyChangedEvents()
        {
            RaisePropertyChanged(()=>ALT1);
            RaisePropertyChanged(() => FlightlevelAlt1);
            RaisePropertyChanged(() => IsAlternate1Selected);
            RaisePropertyChanged(() => EnableRouteSelectorRouteToAlternate1);
            RaisePropertyChanged(() => IsALT1RunwaySelectionEnabled);
            RaisePropertyChanged(() => ALT1Runways);
            RaisePropertyChanged(() => LazyALT1Runways);
        }

        /// <summary>
        /// It clears ALT2 routes, stores the airport, resets runway analysis and then raises the
        /// ALT2 notifications, in that order.
        /// </summary>
        public NewAirportDisplayItem ALT2
        {
            get
            {
                return ConvertSingleAirportToAirportDisplayItem(user, FlightDataController.ALT2,FlightDataController.Aircraft);
            }
            set
            {
                if (ALT2 != value)
                {
                    ClearRoutesConcerningAlternate2Airport();

                    FlightDataController.ALT2 = value != null ? (EAirport)value.Airport : null;

                    ResetRunwayAnalysis();

                    RaiseAllAlternate2PropertyChangedEvents();
                }
            }
        }
    }
}
