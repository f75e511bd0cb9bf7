/*
 * A runway analysis request for one airport, aircraft and flight phase, built on
 * ERunwayAnalysisBase. It collects the flap configurations chosen for each runway, together with
 * weather, contamination options and masses. AddAnalysisSpecification fills a runway-to-flaps map.
 * AnalysisJobs and AnalysisPhaseJobs invert that map to group runways by flap setting and turn
 * each group into an ERunwayAnalysisJobSpecification. Each job pulls its weather from this request
 * through SetMeterologicalConditions, which filters out the -999 defaults.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisRequest : ERunwayAnalysisBase, IEquatable<ERunwayAnalysisRequest>, Identifiable<string>, IERunwayAnalysisRequest
    {
        /// <summary>
        /// Keyed by runway; each value is a set, so adding the same flap configuration twice for
        /// one runway has no effect.
        /// </summary>
        private Dictionary<IELandingPort, HashSet<IEAircraftFlapsConfiguration>> m_AnalysisSpecifications;

        private double m_TemperatureInCelcius;
        private ASPressure m_Pressure;
        private ASAngle m_WindDirection;
        private double m_WindSpeedInKnots;
        private int[] m_AircraftOptions;
        private ASMass m_TakeOffMass;
        private ASMass m_LandingMass;

        /// <summary>
        /// The -999 defaults for temperature and wind speed fall outside the ranges
        /// SetMeterologicalConditions accepts, and a null pressure becomes standard pressure there,
        /// so omitted weather reaches the jobs as null or standard values.
        /// </summary>
        public ERunwayAnalysisRequest(IAirport airport, IEAircraft aircraft, RunwayAnalysisFlightPhase flightPhase,
            double temperatureInCelcius = -999,
            ASPressure pressureInInHg = null,
            ASAngle windDirection = default,
            double windSpeedInKnots = -999,
            int[] aircraftOptions = null)
            : base(airport, aircraft, flightPhase)
        {
            m_AnalysisSpecifications = new Dictionary<IELandingPort, HashSet<IEAircraftFlapsConfiguration>>();

            m_TemperatureInCelcius = temperatureInCelcius;
            m_Pressure = pressureInInHg;
            m_WindDirection = windDirection;
            m_WindSpeedInKnots = windSpeedInKnots;
            // Left null when not supplied; AnalysisJobs passes it on unchanged, which replaces a
            // job's default contamination array with null.
            m_AircraftOptions = aircraftOptions;
        }

        public double TemperatureInCelcius
        {
            get
            {
                return m_TemperatureInCelcius;
            }
            set
            {
                if (m_TemperatureInCelcius != value)
                {
                    m_TemperatureInCelcius = value;
                }
            }
        }
        public ASPressure Pressure
        {
            get
            {
                return m_Pressure;
            }
            set
            {
                if (m_Pressure != value)
                {
                    m_Pressure = value;
                }
            }
        }
        public ASAngle WindDirection
        {
            get
            {
                return m_WindDirection;
            }
            set
            {
                if (m_WindDirection != value)
                {
                    m_WindDirection = value;
                }
            }
        }
        public double WindSpeedInKnots
        {
            get
            {
                return m_WindSpeedInKnots;
            }
            set
            {
                if (m_WindSpeedInKnots != value)
                {
                    m_WindSpeedInKnots = value;
                }
            }
        }

        public int[] AircraftContaminationOptions
        {
            get
            {
                return m_AircraftOptions;
            }
        }

        /// <summary>
        /// No default is assigned, so both masses are null until set, and the job builders check
        /// for null before using them.
        /// </summary>
        public ASMass TakeOffMass
        {
            get => m_TakeOffMass;
            set => m_TakeOffMass = value;
        }

        public ASMass LandingMass
        {
            get => m_LandingMass;
            set => m_LandingMass = value;
        }

        #region Business Logic
        /// <summary>
        /// Compares the base data and the runway keys in both directions. The final comparison is
        /// that each runway holds the same set of flap configurations in both requests.
        /// </summary>
        public bool Equals(ERunwayAnalysisRequest other)
        {
            // Airport and Aircraft go through the static object.Equals, so two null values count
            // as equal; the indexer in the last clause cannot miss a key because the two key
            // checks before it must already have passed.
            return other != null && Equals(Airport, other.Airport) && Equals(Aircraft, other.Aircraft) && FlightPhases == other.FlightPhases
                && m_AnalysisSpecifications.Keys.All(k => other.m_AnalysisSpecifications.ContainsKey(k))
                && other.m_AnalysisSpecifications.Keys.All(k => m_AnalysisSpecifications.ContainsKey(k))
                && m_AnalysisSpecifications.All(kvp => kvp.Value.SetEquals(other.m_AnalysisSpecifications[kvp.Key]));
        }

        public string GetIdentifier()
        {
            // The identifier is only the airport's, so requests for different aircraft or phases
            // at the same airport share it.
            return this.Airport.Identifier;
        }

        public IEnumerable<IERunwayAnalysisJobSpecification> AnalysisJobs
        {
            get
            {
                List<IERunwayAnalysisJobSpecification> jobList = new List<IERunwayAnalysisJobSpecification>();


                // Inverts the runway-to-flaps map into flaps-to-runways. Example: 09 with {A, B}
                // and 27 with {A} gives A to {09, 27} and B to {09}, so two jobs are built. The
                // foreach casts each configuration to IERunwayAnalysisFlapSetting, so each one
                // must implement that interface.
                Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>> groupedJobs = new Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>>();

                foreach (var kvp in m_AnalysisSpecifications)
                {
                    foreach (IERunwayAnalysisFlapSetting af in kvp.Value)
                    {
                        if (!groupedJobs.ContainsKey(af))
                        {
                            groupedJobs.Add(af, new HashSet<IELandingPort>());
                        }

                        groupedJobs[af].Add(kvp.Key);
                    }
                }



                foreach (IERunwayAnalysisFlapSetting af in groupedJobs.Keys)
                {
                    var job = new ERunwayAnalysisJobSpecification()
                    {
                        Airport = this.Airport,
                        Aircraft = this.Aircraft,
                        FlightPhase = RunwayAnalysisFlightPhase.TakeoffLanding,
                        IncludedRunways = new HashSet<string>(groupedJobs[af].Select(rw => rw.LandingportName)),
                        FlapSetting = af
                    };

                    job.SetMeterologicalConditions(this);

                    job.SetContaminationOptions(AircraftContaminationOptions);

                    // Masses are copied only when both are positive and takeoff is at least
                    // landing. Example: takeoff 150,000 lb with landing 160,000 lb copies neither,
                    // so the job falls back to the aircraft's maximum masses.
                    if (TakeOffMass != null && TakeOffMass.In<Pound>() > 0 &&
                        LandingMass != null && LandingMass.In<Pound>() > 0 && TakeOffMass >= LandingMass)
                    {
                        job.TakeoffActualWeight = TakeOffMass;
                        job.LandingActualWeight = LandingMass;
                    }

                    jobList.Add(job);
                }

                return jobList;
            }
        }


        public IEnumerable<IERunwayAnalysisJobSpecification> AnalysisPhaseJobs
        {
            get
            {
                List<IERunwayAnalysisJobSpecification> jobList = new List<IERunwayAnalysisJobSpecification>();

                Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>> groupedLandingJobs = new Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>>();

                // Up to three groupings are built here, where AnalysisJobs builds one, so a single
                // flap setting can produce separate takeoff, landing and combined jobs.
                Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>> groupedTakeoffJobs = new Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>>();

                Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>> groupedCombinedJobs = new Dictionary<IERunwayAnalysisFlapSetting, HashSet<IELandingPort>>();

                foreach (var kvp in m_AnalysisSpecifications)
                {
                    foreach (IERunwayAnalysisFlapSetting af in kvp.Value)
                    {
                        bool bTakeoff = false;
                        bool bLanding = false;
                        bool bCombined = false;

                        // The flags depend only on the request's phase, so they are the same for
                        // every entry. TakeoffLanding sets combined only, Takeoff sets takeoff and
                        // combined, and any other phase sets landing and combined. Combined is
                        // therefore always set.
                        if (this.FlightPhases == RunwayAnalysisFlightPhase.TakeoffLanding)
                        {
                            bCombined = true;
                        }
                        else if (this.FlightPhases == RunwayAnalysisFlightPhase.Takeoff)
                        {
                            bTakeoff = true;
                            bCombined = true;
                        }
                        else
                        {
                            bLanding = true;
                            bCombined = true;
                        }

                        if (bTakeoff)
                        {
                            if (!groupedTakeoffJobs.ContainsKey(af))
                            {
                                groupedTakeoffJobs.Add(af, new HashSet<IELandingPort>());
                            }

                            groupedTakeoffJobs[af].Add(kvp.Key);

                        }

                        if (bLanding)
                        {
                            if (!groupedLandingJobs.ContainsKey(af))
                            {
                                groupedLandingJobs.Add(af, new HashSet<IELandingPort>());
                            }

                            groupedLandingJobs[af].Add(kvp.Key);
                        }

                        if (bCombined)
                        {
                            if (!groupedCombinedJobs.ContainsKey(af))
                            {
                                groupedCombinedJobs.Add(af, new HashSet<IELandingPort>());
                            }

                            groupedCombinedJobs[af].Add(kvp.Key);
                        }
                    }
                }

                // Takeoff jobs come first in the result, then landing, then combined. Example:
                // phase Takeoff with flap A on 09 yields a Takeoff job and a TakeoffLanding job,
                // both for A on {09}.
                foreach (var kvp in groupedTakeoffJobs)
                {
                    var job = new ERunwayAnalysisJobSpecification()
                    {
                        Airport = this.Airport,
                        Aircraft = this.Aircraft,
                        FlightPhase = RunwayAnalysisFlightPhase.Takeoff,
                        IncludedRunways = new HashSet<string>(kvp.Value.Select(rw => rw.LandingportName)),
                        FlapSetting = kvp.Key
                    };

                    // Phase-specific jobs get no contamination options or masses, so they keep the
                    // default {1} and fall back to the aircraft's maximum masses.
                    job.SetMeterologicalConditions(this);
                    jobList.Add(job);
                }

                foreach (var kvp in groupedLandingJobs)
                {
                    var job = new ERunwayAnalysisJobSpecification()
                    {
                        Airport = this.Airport,
                        Aircraft = this.Aircraft,
                        FlightPhase = RunwayAnalysisFlightPhase.Landing,
                        IncludedRunways = new HashSet<string>(kvp.Value.Select(rw => rw.LandingportName)),
                        FlapSetting = kvp.Key
                    };

                    // Same as the takeoff jobs: only weather is copied, and contamination and
                    // weights stay at their defaults.
                    job.SetMeterologicalConditions(this);
                    jobList.Add(job);
                }

                foreach (var kvp in groupedCombinedJobs)
                {
                    var job = new ERunwayAnalysisJobSpecification()
                    {
                        Airport = this.Airport,
                        Aircraft = this.Aircraft,
                        FlightPhase = RunwayAnalysisFlightPhase.TakeoffLanding,
                        IncludedRunways = new HashSet<string>(kvp.Value.Select(rw => rw.LandingportName)),
                        FlapSetting = kvp.Key
                    };

                    // Unlike AnalysisJobs, any non-null mass is copied with no positivity or
                    // ordering check; a zero or negative mass still falls back to the aircraft
                    // maximum through the job's getter.
                    if (TakeOffMass != null)
                    {
                        job.TakeoffActualWeight = TakeOffMass;
                    }

                    if (LandingMass != null)
                    {
                        job.LandingActualWeight = LandingMass;
                    }

                    job.SetMeterologicalConditions(this);
                    jobList.Add(job);
                }

                return jobList;
            }
        }
        #endregion

        public void AddAnalysisSpecification(IELandingPort runway, IEAircraftFlapsConfiguration flapsConfiguration)
        {
            // Adds the runway with an empty set on first use, then adds the configuration;
            // repeated pairs are ignored by the set.
            if (!m_AnalysisSpecifications.ContainsKey(runway))
            {
                m_AnalysisSpecifications.Add(runway, new HashSet<IEAircraftFlapsConfiguration>());
            }
            m_AnalysisSpecifications[runway].Add(flapsConfiguration);
        }

        /// <summary>
        /// Nested pair of a flap setting label and a selection flag.
        /// </summary>
        public class FlapsViewItems
        {
            public string FlapSetting { get; set; }
            public bool IsSelected { get; set; }
        }


    }
}
