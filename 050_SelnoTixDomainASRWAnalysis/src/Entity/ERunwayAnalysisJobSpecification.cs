/*
 * Describes a single runway analysis job: aircraft, airport, phase, one flap setting, a runway
 * filter, weather, contamination options and actual weights. SetMeterologicalConditions copies
 * weather from an ERunwayAnalysisRequest and drops out-of-range values, so they stay null. The
 * weight getters fall back to the aircraft type's maximum masses when no positive weight was set.
 * IncludesRunway reads an empty runway set as including every runway.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisJobSpecification : IERunwayAnalysisJobSpecification
    {

        private IERunwayAnalysisFlapSetting m_FlapSetting;

        private HashSet<string> m_Runways;

        private double? m_TemperatureInCelcius;

        private ASPressure m_Pressure;

        private ASAngle? m_WindDirection;

        private double? m_WindSpeedInKnots;

        private int[] m_ContaminationOptions;

        //Actual Weight
        private ASMass m_TakeoffActualWeight = ASMass.Create<Pound>(0);
        /// <summary>
        /// Both weights start at 0 lb, which the getters treat as unset.
        /// </summary>
        private ASMass m_LandingActualWeight = ASMass.Create<Pound>(0);


        public ERunwayAnalysisJobSpecification()
        {
            m_FlapSetting = null;
            m_Runways = new HashSet<string>();
            // Contamination defaults to a single index of 1 until SetContaminationOptions replaces
            // the array.
            m_ContaminationOptions = new int[] { 1 };
        }


        public void SetMeterologicalConditions(ERunwayAnalysisRequest requestSource)
        {
            // The range is -100 to 100 inclusive; the request's default of -999 fails it, so the
            // temperature stays null.
            if (requestSource.TemperatureInCelcius >= -100
                && requestSource.TemperatureInCelcius <= 100)
            {
                TemperatureInCelcius = requestSource.TemperatureInCelcius;
            }

            // A null pressure is replaced by ASPressure.StandardPressure, so after this call
            // Pressure is never null.
            if (requestSource.Pressure != null)
            {
                Pressure = requestSource.Pressure;
            }
            else
            {
                Pressure = ASPressure.StandardPressure;
            }

            // Wind direction is copied without a range check; the request holds a non-nullable
            // angle, so even its default value arrives here as a non-null direction.
            WindDirection = requestSource.WindDirection;

            // Accepts 0 up to but not including 100 knots; 100 or the request default of -999
            // leaves the speed null.
            if (requestSource.WindSpeedInKnots >= 0
                && requestSource.WindSpeedInKnots < 100)
            {
                WindSpeedInKnots = requestSource.WindSpeedInKnots;
            }
        }

        public void SetContaminationOptions(int[] contaminationIndexes)
        {
            // The array reference is stored as given, so a null argument replaces the default {1}
            // with null.
            m_ContaminationOptions = contaminationIndexes;
        }

        public string Tail
        {
            get
            {
                // Reads through Aircraft, so it throws a NullReferenceException if Aircraft has
                // not been set.
                return Aircraft.TailNumber;
            }
        }

        public IEAircraft Aircraft { get; set; }

        public IAirport Airport { get; set; }

        public RunwayAnalysisFlightPhase FlightPhase { get; set; }

        public ASMass TakeoffActualWeight
        {
            get
            {
                // Example: with nothing set the stored weight is 0 lb, so an assigned aircraft
                // yields its type's MaxTakeOffMass; with no aircraft the 0 lb value is returned.
                if (m_TakeoffActualWeight.In<Pound>() <= 0 && Aircraft != null)
                    return Aircraft.Type.MaxTakeOffMass;
                return m_TakeoffActualWeight;
            }
            set => this.m_TakeoffActualWeight = value;
        }

        public ASMass LandingActualWeight
        {
            get
            {
                // Same fallback as takeoff, using the aircraft type's MaxLandingMass.
                if (m_LandingActualWeight.In<Pound>() <= 0 && Aircraft != null)
                    return Aircraft.Type.MaxLandingMass;
                return m_LandingActualWeight;
            }
            set => this.m_LandingActualWeight = value;
        }

        public IERunwayAnalysisFlapSetting FlapSetting
        {
            get
            {
                return m_FlapSetting;
            }
            set
            {
                if (m_FlapSetting != value)
                {
                    m_FlapSetting = value;
                }
            }
        }

        public ISet<string> IncludedRunways
        {
            get
            {
                return m_Runways;
            }
            set
            {
                if (m_Runways != value)
                {
                    // The assigned set is copied into a new HashSet, so later changes to the
                    // caller's set do not reach the job; assigning null throws from the HashSet
                    // constructor.
                    m_Runways = new HashSet<string>(value);
                }
            }
        }

        public double? TemperatureInCelcius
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

        public ASAngle? WindDirection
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

        public double? WindSpeedInKnots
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

        public int[] ContaminationOptions
        {
            get
            {
                return m_ContaminationOptions;
            }
        }

        public void IncludeRunway(string runwayName)
        {
            m_Runways.Add(runwayName);
        }
        public bool IncludesRunway(string rwName)
        {
            // An empty filter means no runway was restricted, so every name matches.
            if (m_Runways.Count == 0)
            {
                return true;
            }
            else if (m_Runways.Contains(rwName))
            {
                return true;
            }
            else
            {
                // Falls back to substring matching: a stored "09L" contains "09", so
                // IncludesRunway("09") returns true.
                return m_Runways.Any(r => r.Contains(rwName));
            }
        }
    }
}
