using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.ObjectModel;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// The aircraft state of the flight and the masses, fuels and limits read from it, the flight
    /// specification and the last flight log; and the dispatch and forced calculations.
    /// </summary>
    public partial class CFlightDataController
    {
        public EAircraftState AircraftState
        {
            get { return FlightSpec?.AircraftState as EAircraftState; }
            set { FlightSpec.AircraftState = value; }
        }

        public EAircraftType AircraftType => Aircraft?.Type as EAircraftType;

        /// <summary>The aircraft of the user's account, loaded with the controller's data.</summary>
        public ObservableCollection<EAircraft> AircraftList => m_AircraftList.Instance;

        private EAircraftState createAircraftState(EAircraft aircraft)
        {
            return aircraft.CreateStateObject() as EAircraftState;
        }

        /// <summary>
        /// Runs once the state of a newly set aircraft exists: warns when its type differs from the
        /// previous aircraft's and tells the observers.
        /// </summary>
        protected virtual void OnAircraftSet(IEAircraft aircraft)
        {
            SetTypeOfAircraftChangedWarning(aircraft as EAircraft);
            NotifyObservers(m_AircraftChangedEvent, EventArgs.Empty);
        }

        public IMassUnit getACMassUnit()
        {
            return Aircraft != null && Aircraft.Type != null && Aircraft.Type.WeightUnit != null ? Aircraft.Type.WeightUnit : new Pound();
        }

        private ASMass Zero => ASMass.Create(0, getACMassUnit());

        private ASMass OrZero(ASMass mass) => mass ?? Zero;

        private EFuelPackage FuelPackage => FlightLog?.TripPackage?.FuelPackage;

        public ASMass TakeOffMassLimit => OrZero(FlightSpec?.TakeOffMassLimit);

        public ASMass LandingMassLimit => OrZero(FlightSpec?.LandingMassLimit);

        public ASMass AircraftTakeOffMass => FlightLog != null ? FlightLog.AircraftTakeoffMass : Zero;

        public ASMass AircraftLandingMass => FlightLog != null ? FlightLog.AircraftLandingMass : Zero;

        public ASMass AircraftRampMass => FlightLog != null ? FlightLog.AircraftRampMass : Zero;

        public ASMass AircraftRampMassLimit => OrZero(AircraftType?.MaxRampMass);

        public ASMass AircraftZeroFuelMass => OrZero(AircraftState?.GetZeroFuelMass());

        public ASMass AircraftZeroFuelMassLimit => OrZero(AircraftType?.MaxZeroFuelMass);

        public ASMass AircraftDryOperatingMass => OrZero(FlightSpec?.DryOperatingMass);

        /// <summary>FlightPlanning's name of AircraftDryOperatingMass: the user's, when given, else the aircraft's.</summary>
        public ASMass DryOperatingMass => AircraftDryOperatingMass;

        /// <summary>The payload: zero fuel mass less the dry operating mass.</summary>
        public ASMass AircraftTrafficLoad => AircraftZeroFuelMass - AircraftDryOperatingMass;

        public ASMass AircraftTrafficLoadLimit => AircraftZeroFuelMassLimit - AircraftDryOperatingMass;

        public ASMass AircraftActualFuel
        {
            get { return OrZero(FlightSpec?.ActualFuel); }
            set { FlightSpec.ActualFuel = value; }
        }

        public ASMass AircraftActualFuelLimit => OrZero((AircraftState?.Structure as EStructure)?.StructureSpec?.MaximumFuelCapacity());

        public ASMass AircraftAlternate1Fuel => OrZero(FuelPackage?.Alt1Fuel);

        public ASMass AircraftAlternate2Fuel => OrZero(FuelPackage?.Alt2Fuel);

        public ASMass AircraftTripFuel => OrZero(FuelPackage?.TripFuel);

        public ASMass AircraftTaxiFuel => OrZero(FuelPackage?.TaxiFuel);

        public ASMass AircraftContingencyFuel => OrZero(FuelPackage?.ContingencyFuel);

        public ASMass AircraftAdditionalFuel => OrZero(FuelPackage?.AdditionalFuel);

        public ASMass AircraftDepartureAlternateFuel => OrZero(FuelPackage?.DAltFuel);

        public ASMass AircraftHoldingFuel => OrZero(FuelPackage?.HoldingFuel);

        public ASMass AircraftFinalReserveFuel => OrZero(FuelPackage?.FinalReserve);

        public ASMass AircraftExtraFuel => OrZero(FuelPackage?.ExtraFuel);

        public ASMass AircraftMinimumRequiredFuel => OrZero(FuelPackage?.MinimumRequiredFuel);

        public ASMass AircraftTotalFuel => OrZero(FuelPackage?.TotalFuel);

        /// <summary>The ballast fuel in the aircraft's tanks.</summary>
        public ASMass AircraftTotalBallastFuel => OrZero(FlightSpec?.BallastFuel);

        /// <summary>True when the aircraft has a tank specified as a ballast tank.</summary>
        public bool AircraftUseBallastTank => AircraftState?.Structure?.FuelTankList?.UseBallastTank() == true;

        /// <summary>The fuel left on landing at the destination, from the flight log.</summary>
        public ASMass AircraftDestFuel
        {
            get
            {
                ELandingFuelState landing = null;
                return FlightLog != null && FlightLog.GetLandingFuelState(ref landing) ? OrZero(landing.LandingFuelMass) : Zero;
            }
        }

        /// <summary>Whether the flight is re-planned in the air (a reclearance in flight).</summary>
        public bool IsMidAirPlanning => FlightSpec?.IsReclearenceFlight == true;



        /// <summary>
        /// Calculates the flight for dispatch; false when there is no calculator, the flight is
        /// not valid or no flight log comes back.
        /// </summary>
        public virtual bool PerformDispatchCalculation()
        {
            if (FlightCalculator == null || !IsFlightValid())
            {
                return false;
            }
            FlightLog = m_FlightCalculator.Instance.CalculateFlightLog(FlightSpec, FlightSpec.FlightRoute, EFlightCalculationType.DispatchCalculation) as EFlightLog;
            return FlightLog != null;
        }

        /// <summary>Calculates the flight whatever the current state.</summary>
        public virtual void PerformForceCalculation()
        {
            if (FlightCalculator != null && IsFlightValid())
            {
                FlightLog = m_FlightCalculator.Instance.CalculateFlightLog(FlightSpec, FlightSpec.FlightRoute, EFlightCalculationType.ForceCalculation) as EFlightLog;
            }
        }
    }
}
