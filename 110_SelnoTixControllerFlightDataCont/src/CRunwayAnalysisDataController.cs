using System;
using System.Collections.Generic;
using System.Linq;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// The data of one runway analysis session of a flight (departure, destination, an alternate):
    /// its airport, runways and weather, the weights to analyse within the aircraft's limits, the
    /// results and report, and whether the provider takes the flight's aircraft and the airport.
    /// The provider is reached through the user's runway analysis manager.
    /// </summary>
    public class CRunwayAnalysisDataController : IDisposable
    {
        private readonly CFlightDataController r_FlightDataController;
        private readonly RunwayAnalysisFlightPhase r_FlightPhase;
        private bool m_AirportIsSupported;
        private bool m_AircraftIsSupported;
        private bool m_IsCalculating;
        private ASMass m_LandingWeight;

        /// <param name="flightDataController">the flight whose aircraft and user the session uses</param>
        /// <param name="phase">the phase analysed; the contamination options of the other phase stay empty</param>
        /// <param name="flightAirfieldCode">the session's name, such as "Departure" or "Alternate 1"</param>
        public CRunwayAnalysisDataController(CFlightDataController flightDataController, RunwayAnalysisFlightPhase phase, string flightAirfieldCode)
        {
            r_FlightDataController = flightDataController;
            r_FlightPhase = phase;
            FlightAirfieldCode = flightAirfieldCode;
        }

        public event EventHandler AircraftSupportedChanged;
        public event EventHandler AirportSupportedChanged;
        public event EventHandler IsCalculatingChanged;

        public IUser User
        {
            get { return r_FlightDataController.User; }
        }

        public string FlightAirfieldCode { get; private set; }

        public IAirport Airport { get; set; }

        public bool AirportIsSupported
        {
            get { return m_AirportIsSupported; }
            set
            {
                if (m_AirportIsSupported == value) return;
                m_AirportIsSupported = value;
                AirportSupportedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Whether the provider has the flight's aircraft registered; set by PreloadAircraftData.
        /// </summary>
        public bool AircraftIsSupported
        {
            get { return m_AircraftIsSupported; }
            private set
            {
                if (m_AircraftIsSupported == value) return;
                m_AircraftIsSupported = value;
                AircraftSupportedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public bool IsCalculating
        {
            get { return m_IsCalculating; }
            set
            {
                if (m_IsCalculating == value) return;
                m_IsCalculating = value;
                IsCalculatingChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public IList<IEAnalysisEnabledRunway> Runways { get; set; }

        public double Temperature { get; set; }

        public ASPressure Pressure { get; set; }

        public string WindString { get; set; }

        /// <summary>The aircraft type's empty wet mass; null without an aircraft.</summary>
        public ASMass MinimumTakeoffWeight
        {
            get { return r_FlightDataController.Aircraft?.Type?.EmptyWetMass; }
        }

        /// <summary>The aircraft type's maximum takeoff mass; null without an aircraft.</summary>
        public ASMass MaximumTakeoffWeight
        {
            get { return r_FlightDataController.Aircraft?.Type?.MaxTakeOffMass; }
        }

        public ASMass MinimumLandingWeight
        {
            get { return r_FlightDataController.Aircraft?.Type?.EmptyWetMass; }
        }

        /// <summary>The aircraft type's maximum landing mass; null without an aircraft.</summary>
        public ASMass MaximumLandingWeight
        {
            get { return r_FlightDataController.Aircraft?.Type?.MaxLandingMass; }
        }

        public ASMass TakeoffWeight { get; set; }

        /// <summary>
        /// With UseMaxLandingWeight this is the maximum landing weight, whatever was set.
        /// </summary>
        public ASMass LandingWeight
        {
            get { return UseMaxLandingWeight ? MaximumLandingWeight : m_LandingWeight; }
            set { m_LandingWeight = value; }
        }

        public bool UseMaxLandingWeight { get; set; }

        public ASMass AnalysedTakeoffWeight { get; set; }

        public ASMass AnalysedLandingWeight { get; set; }

        public List<IERunwayAnalysisResult> RunwayAnalysisResult { get; set; }

        public byte[] PdfOutput { get; set; }

        /// <summary>The flight's aircraft and the provider's takeoff contamination options for it, by ID.</summary>
        public Tuple<IEAircraft, Dictionary<int, EAircraftContaminationOption>> TakeoffAircraftContaminationOptions { get; private set; }

        public Tuple<IEAircraft, Dictionary<int, EAircraftContaminationOption>> LandingAircraftContaminationOptions { get; private set; }

        /// <summary>
        /// Asks the provider whether it has the flight's aircraft registered, and loads the aircraft's
        /// contamination options per phase. False when there is no aircraft or the provider has no
        /// options for it.
        /// </summary>
        public bool PreloadAircraftData()
        {
            IEAircraft aircraft = r_FlightDataController.Aircraft;
            if (aircraft == null)
            {
                AircraftIsSupported = false;
                return false;
            }
            IMRWAnalysisManager manager = EApplication.UserInstance(User).ResolveManager(typeof(IMRWAnalysisManager)) as IMRWAnalysisManager;
            AircraftIsSupported = manager != null && manager.TryGetIsRegistered(aircraft, out bool registered) && registered;

            if (!aircraft.TryGetContaminationOptions(User, out Dictionary<int, EAircraftContaminationOption> options))
            {
                return false;
            }
            TakeoffAircraftContaminationOptions = Tuple.Create(aircraft, OptionsOf(options, RunwayAnalysisFlightPhase.Takeoff));
            LandingAircraftContaminationOptions = Tuple.Create(aircraft, OptionsOf(options, RunwayAnalysisFlightPhase.Landing));
            return true;
        }

        private Dictionary<int, EAircraftContaminationOption> OptionsOf(Dictionary<int, EAircraftContaminationOption> options, RunwayAnalysisFlightPhase phase)
        {
            if (r_FlightPhase != phase && r_FlightPhase != RunwayAnalysisFlightPhase.TakeoffLanding)
            {
                return new Dictionary<int, EAircraftContaminationOption>();
            }
            return options.Values.Where(o => o.Phase == phase).ToDictionary(o => o.ID);
        }

        /// <summary>The provider's stored report of the flight for one airport.</summary>
        public byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            IMRWAnalysisManager manager = (IMRWAnalysisManager)EApplication.UserInstance(user).ResolveManager(typeof(IMRWAnalysisManager));
            return manager.FetchReport(user, gufi, reportType);
        }

        /// <summary>
        /// Drops the session's handlers, results and report.
        /// </summary>
        public void Dispose()
        {
            AircraftSupportedChanged = null;
            AirportSupportedChanged = null;
            IsCalculatingChanged = null;
            RunwayAnalysisResult = null;
            PdfOutput = null;
        }
    }
}
