/*
 * Looks up climb and descent performance for one aircraft from the first climb or descent profile
 * of its type, read at the type's maximum take-off mass or, in one climb overload, a given mass,
 * and at an ISA point picked by flight level. Plain lookups use the nearest zero-deviation ISA
 * point at or above the requested level, and interpolated lookups also take the nearest one at or
 * below and blend the two entries linearly. The calculation methods catch any exception, log it as
 * a critical error and return null. The descent and climb regions mirror each other method for
 * method.
 */
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class AircraftDataUtilities
    {
        /// <summary>
        /// Set once by the constructor and may be null; every profile and mass getter then returns
        /// null rather than throwing.
        /// </summary>
        public IEAircraft Aircraft { get; }

        public AircraftDataUtilities(IEAircraft aircraft)
        {
            this.Aircraft = aircraft;
        }

        #region Descend Rate
        
        /// <summary>
        /// Resolves the profile, then the ISA level and the performance entry at that same level;
        /// GetDescentPerformance repeats the GetISAPointAbove call with the same inputs, so both
        /// agree. A missing profile or entry makes a later dereference throw, which the catch turns
        /// into a logged null result.
        /// </summary>
        public AircraftDescentRate CalculateDescentRate(int flightlevel)
        {
            try
            {
                var descentProfile = GetDescentProfile();

                var isaPoint = GetISAPointAbove(descentProfile, flightlevel);

                var performance = GetDescentPerformance(descentProfile, flightlevel);

                // The rate uses the table's ISA level, not the requested one: with zero-deviation
                // points at 250 and 200, a request for 230 reports level 250.
                return new AircraftDescentRate(new ASFeetFlightLevel(isaPoint.FlightLevel.Level), performance.DescendTime, performance.DistanceCovered);
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of descent rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// A null profile returns null before any lookup. The entry is read at the maximum take-off
        /// mass and at the nearest zero-deviation ISA point at or above the level, with no
        /// interpolation.
        /// </summary>
        public IEDescendPerformance GetDescentPerformance(EAircraftDescendProfile descentProfile, int flightlevel)
        {
            if (descentProfile == null)
            {
                return null;
            }

            try
            {
                var isaPoint = GetISAPointAbove(descentProfile, flightlevel);
                
                var performanceData = descentProfile.GetPerformanceData(GetMaxTakeOffMass(), isaPoint);
                
                return performanceData;
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of descent rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// Brackets the requested level with the ISA points above and below it and blends their two
        /// entries linearly; both are read at the maximum take-off mass.
        /// </summary>
        public IEDescendPerformance GetInterpolatedDescentPerformance(EAircraftDescendProfile descentProfile, int flightlevel)
        {
            if (descentProfile == null)
            {
                return null;
            }

            try
            {
                var isaPointAbove = GetISAPointAbove(descentProfile, flightlevel);
                
                var isaPointBelow = GetISAPointBelow(descentProfile, flightlevel);

                var performanceDataAbove = descentProfile.GetPerformanceData(GetMaxTakeOffMass(), isaPointAbove);

                var performanceDataBelow = descentProfile.GetPerformanceData(GetMaxTakeOffMass(), isaPointBelow);

                // Identical non-null entries need no blending, so the Below one is returned as it
                // is.
                if (AreEqual(performanceDataAbove, performanceDataBelow))
                {
                    return performanceDataBelow;
                }
                // Fraction of the way from the lower level to the upper one: below 200, above 250
                // and a request of 230 give 30 / 50 = 0.6. The double cast keeps this from being
                // integer division, and when both brackets sit on the same level the factor is 0
                // instead of a division by zero.
                var interpolationFactor = isaPointAbove.FlightLevel.Level == isaPointBelow.FlightLevel.Level ? 0 : (double) (flightlevel - isaPointBelow.FlightLevel.Level) / (isaPointAbove.FlightLevel.Level - isaPointBelow.FlightLevel.Level);

                return GetInterpolatedDescentPerformance(interpolationFactor, performanceDataBelow, performanceDataAbove);
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of descent rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// With one entry missing the other is returned unchanged, and with both missing the result
        /// is null.
        /// </summary>
        private IEDescendPerformance GetInterpolatedDescentPerformance
            (double factor, IEDescendPerformance performanceDataBelow, IEDescendPerformance performanceDataAbove)
        {
            if (performanceDataBelow == null && performanceDataAbove == null)
            {
                return null;
            }
            if (performanceDataBelow == null)
            {
                return performanceDataAbove;
            }
            if (performanceDataAbove == null)
            {
                return performanceDataBelow;
            }

            // Start and end are chosen by DistanceCovered, not by level: the entry with the
            // smaller distance is the start, and the factor is applied from it.
            IEDescendPerformance lowerValue = GetLowerValue(performanceDataBelow, performanceDataAbove);
            IEDescendPerformance upperValue = GetUpperValue(performanceDataBelow, performanceDataAbove);
            
            var fuelDifference = upperValue.DescendFuel - lowerValue.DescendFuel;
                
            var timeDifference = upperValue.DescendTime - lowerValue.DescendTime;
                
            var distanceDiffeence = upperValue.DistanceCovered - lowerValue.DistanceCovered;

            // Each field is start + (end - start) * factor; e.g. fuel of 300 at the start and 500
            // at the end with factor 0.6 gives 300 + 200 * 0.6 = 420.
            return new EDescendPerformance
            {
                DescendFuel = lowerValue.DescendFuel + (fuelDifference * factor),
                DescendTime = lowerValue.DescendTime + (timeDifference * factor),
                DistanceCovered = lowerValue.DistanceCovered + (distanceDiffeence * factor)
            };
        }

        /// <summary>
        /// The comparison is strict, so equal distances make the Above entry the start, and
        /// GetUpperValue then returns Below, so the two calls still pick different entries.
        /// </summary>
        private IEDescendPerformance GetLowerValue(IEDescendPerformance performanceDataBelow, IEDescendPerformance performanceDataAbove)
        {
            if (performanceDataAbove.DistanceCovered > performanceDataBelow.DistanceCovered)
            {
                return performanceDataBelow;
            }
            else
            {
                return performanceDataAbove;
            }
        }

        private IEDescendPerformance GetUpperValue(IEDescendPerformance performanceDataBelow, IEDescendPerformance performanceDataAbove)
        {
            if (performanceDataAbove.DistanceCovered > performanceDataBelow.DistanceCovered)
            {
                return performanceDataAbove;
            }
            else
            {
                return performanceDataBelow;
            }
        }

        /// <summary>
        /// A null on either side counts as unequal, so the caller goes on to the blend, which
        /// returns whichever entry exists.
        /// </summary>
        private bool AreEqual(IEDescendPerformance performanceDataAbove, IEDescendPerformance performanceDataBelow)
        {
            if(performanceDataBelow == null || performanceDataAbove == null)
            {
                return false;
            }
            return performanceDataBelow.DescendFuel == performanceDataAbove.DescendFuel && 
                   performanceDataBelow.DescendTime == performanceDataAbove.DescendTime && 
                   performanceDataBelow.DistanceCovered == performanceDataAbove.DistanceCovered;
        }
        
        /// <summary>
        /// Sorting descending and taking the last zero-deviation point at or above the level yields
        /// the nearest one at or above it: with 250, 200 and 150, a request of 230 gives 250. With
        /// none qualifying it falls back to the highest point of any deviation. A profile with no
        /// ISA points makes First throw, and a null profile throws too.
        /// </summary>
        public ASISAPoint GetISAPointAbove(EAircraftDescendProfile descentProfile, int flightlevel)
        {
            var isaPoints = descentProfile.GetISAPoints().OrderByDescending(i => i.FlightLevel).ToList();
            return isaPoints.LastOrDefault(i => i.TemperatureDeriviation == 0 && i.FlightLevel >= new ASFeetFlightLevel(flightlevel)) ?? isaPoints.First();
        }

        /// <summary>
        /// In descending order the first zero-deviation point at or below the level is the nearest
        /// one below it: 250, 200 and 150 with a request of 230 give 200. Otherwise it falls back
        /// to the lowest point, and an empty list makes Last throw.
        /// </summary>
        public ASISAPoint GetISAPointBelow(EAircraftDescendProfile descentProfile, int flightlevel)
        {
            var isaPoints = descentProfile.GetISAPoints().OrderByDescending(i => i.FlightLevel).ToList();
            return isaPoints.FirstOrDefault(i => i.TemperatureDeriviation == 0 && i.FlightLevel <= new ASFeetFlightLevel(flightlevel)) ?? isaPoints.Last();
        }
        
        /// <summary>
        /// Only the first profile in the type's list is used. The result is null when the type
        /// isn't an EAircraftType, when the list is null or empty, or when the first entry isn't an
        /// EAircraftDescendProfile.
        /// </summary>
        public EAircraftDescendProfile GetDescentProfile()
        {
            if (Aircraft == null || Aircraft.Type == null)
            {
                return null;
            }

            var aircraftType = Aircraft.Type as EAircraftType;

            if (aircraftType == null || aircraftType.DescendProfileList == null || !aircraftType.DescendProfileList.Any())
            {
                return null;
            }


            return aircraftType.DescendProfileList.First() as EAircraftDescendProfile;
        }

        #endregion
        #region ClimbRate
        /// <summary>
        /// Climb counterpart of CalculateDescentRate: the same level and performance lookup, and
        /// the same logged null result on any failure.
        /// </summary>
        public AircraftClimbRate CalculateClimbRate(int flightlevel)
        {
            try
            {
                var climbProfile = GetClimbProfile();

                var isaPoint = GetISAPointAbove(climbProfile, flightlevel);

                var performance = GetClimbPerformance(climbProfile, flightlevel);

                return new AircraftClimbRate(new ASFeetFlightLevel(isaPoint.FlightLevel.Level), performance.ClimbTime, performance.DistanceCovered);
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of descent rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// Climb counterpart of GetDescentPerformance, also read at the maximum take-off mass at
        /// the ISA point at or above the level.
        /// </summary>
        public IEAircaftClimbPerformance GetClimbPerformance(EAircraftClimbProfile climbProfile, int flightlevel)
        {
            if (climbProfile == null)
            {
                return null;
            }

            try
            {
                var isaPoint = GetISAPointAbove(climbProfile, flightlevel);
                
                var performanceData = climbProfile.GetPerformanceData(GetMaxTakeOffMass(), isaPoint);
                
                return performanceData;
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of descent rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// Uses the type's maximum take-off mass as the weight; if that mass is null, it is passed
        /// on as null.
        /// </summary>
        public IEAircaftClimbPerformance GetInterpolatedClimbPerformance(EAircraftClimbProfile climbProfile, int flightlevel)
        {
            return GetInterpolatedClimbPerformance(climbProfile, flightlevel, GetMaxTakeOffMass());
        }
        
        /// <summary>
        /// Same bracketing and blending as the descent version, but the table is read at the given
        /// weight, so a caller can use a mass other than the maximum.
        /// </summary>
        public IEAircaftClimbPerformance GetInterpolatedClimbPerformance(EAircraftClimbProfile climbProfile, int flightlevel, ASMass weight)
        {
            if (climbProfile == null)
            {
                return null;
            }

            try
            {
                var isaPointAbove = GetISAPointAbove(climbProfile, flightlevel);
                
                var isaPointBelow = GetISAPointBelow(climbProfile, flightlevel);

                var performanceDataAbove = climbProfile.GetPerformanceData(weight, isaPointAbove);

                var performanceDataBelow = climbProfile.GetPerformanceData(weight, isaPointBelow);

                if (AreEqual(performanceDataAbove, performanceDataBelow))
                {
                    return performanceDataBelow;
                }
                // Same factor as for descent: below 200, above 250 and a request of 230 give 0.6,
                // and it is 0 when both brackets share a level.
                var interpolationFactor = isaPointAbove.FlightLevel.Level == isaPointBelow.FlightLevel.Level ? 0 : (double) (flightlevel - isaPointBelow.FlightLevel.Level) / (isaPointAbove.FlightLevel.Level - isaPointBelow.FlightLevel.Level);

                return GetInterpolatedClimbPerformance(interpolationFactor, performanceDataBelow, performanceDataAbove);
            }
            catch (System.Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(AircraftDataUtilities)).CriticalError("An error occurred during calculation of climb rate for flight: {0}", exception);
            }
            return null;
        }

        /// <summary>
        /// Mirrors the descent blend for fuel, time and distance, with the same null handling and
        /// the same choice of start by smaller DistanceCovered.
        /// </summary>
        private IEAircaftClimbPerformance GetInterpolatedClimbPerformance
            (double factor, IEAircaftClimbPerformance performanceDataBelow, IEAircaftClimbPerformance performanceDataAbove)
        {
            if (performanceDataBelow == null && performanceDataAbove == null)
            {
                return null;
            }
            if (performanceDataBelow == null)
            {
                return performanceDataAbove;
            }
            if (performanceDataAbove == null)
            {
                return performanceDataBelow;
            }

            IEAircaftClimbPerformance lowerValue = GetLowerValue(performanceDataBelow, performanceDataAbove);
            IEAircaftClimbPerformance upperValue = GetUpperValue(performanceDataBelow, performanceDataAbove);
            
            var fuelDifference = upperValue.ClimbFuel - lowerValue.ClimbFuel;
                
            var timeDifference = upperValue.ClimbTime - lowerValue.ClimbTime;
                
            var distanceDiffeence = upperValue.DistanceCovered - lowerValue.DistanceCovered;

            return new EAircaftClimbPerformance
            {
                ClimbFuel = lowerValue.ClimbFuel + (fuelDifference * factor),
                ClimbTime = lowerValue.ClimbTime + (timeDifference * factor),
                DistanceCovered = lowerValue.DistanceCovered + (distanceDiffeence * factor)
            };
        }

        /// <summary>
        /// Equal distances return Above here and Below from GetUpperValue, as in the descent pair.
        /// </summary>
        private IEAircaftClimbPerformance GetLowerValue(IEAircaftClimbPerformance performanceDataBelow, IEAircaftClimbPerformance performanceDataAbove)
        {
            if (performanceDataAbove.DistanceCovered > performanceDataBelow.DistanceCovered)
            {
                return performanceDataBelow;
            }
            else
            {
                return performanceDataAbove;
            }
        }

        private IEAircaftClimbPerformance GetUpperValue(IEAircaftClimbPerformance performanceDataBelow, IEAircaftClimbPerformance performanceDataAbove)
        {
            if (performanceDataAbove.DistanceCovered > performanceDataBelow.DistanceCovered)
            {
                return performanceDataAbove;
            }
            else
            {
                return performanceDataBelow;
            }
        }

        /// <summary>
        /// A null on either side means unequal, which lets the blend return the non-null entry.
        /// </summary>
        private bool AreEqual(IEAircaftClimbPerformance performanceDataAbove, IEAircaftClimbPerformance performanceDataBelow)
        {
            if(performanceDataBelow == null || performanceDataAbove == null)
            {
                return false;
            }
            return performanceDataBelow.ClimbFuel == performanceDataAbove.ClimbFuel && 
                   performanceDataBelow.ClimbTime == performanceDataAbove.ClimbTime && 
                   performanceDataBelow.DistanceCovered == performanceDataAbove.DistanceCovered;
        }
        
        /// <summary>
        /// Same selection rule as the descent overload: the nearest zero-deviation point at or
        /// above the level, falling back to the highest point.
        /// </summary>
        public ASISAPoint GetISAPointAbove(EAircraftClimbProfile climbProfile, int flightlevel)
        {
            var isaPoints = climbProfile.GetISAPoints().OrderByDescending(i => i.FlightLevel).ToList();
            return isaPoints.LastOrDefault(i => i.TemperatureDeriviation == 0 && i.FlightLevel >= new ASFeetFlightLevel(flightlevel)) ?? isaPoints.First();
        }

        /// <summary>
        /// Nearest zero-deviation point at or below the level, falling back to the lowest point; an
        /// empty ISA list throws, as in the descent overload.
        /// </summary>
        public ASISAPoint GetISAPointBelow(EAircraftClimbProfile climbProfile, int flightlevel)
        {
            var isaPoints = climbProfile.GetISAPoints().OrderByDescending(i => i.FlightLevel).ToList();
            return isaPoints.FirstOrDefault(i => i.TemperatureDeriviation == 0 && i.FlightLevel <= new ASFeetFlightLevel(flightlevel)) ?? isaPoints.Last();
        }
        
        /// <summary>
        /// Uses only the first climb profile, and returns null under the same conditions as
        /// GetDescentProfile.
        /// </summary>
        public EAircraftClimbProfile GetClimbProfile()
        {
            if (Aircraft == null || Aircraft.Type == null)
            {
                return null;
            }

            var aircraftType = Aircraft.Type as EAircraftType;

            if (aircraftType == null || aircraftType.ClimbProfileList == null || !aircraftType.ClimbProfileList.Any())
            {
                return null;
            }


            return aircraftType.ClimbProfileList.First() as EAircraftClimbProfile;
        }

        /// <summary>
        /// Returns null when there is no aircraft or type, or when the type isn't an EAircraftType;
        /// the performance lookups pass that null straight on to GetPerformanceData.
        /// </summary>
        public ASMass GetMaxTakeOffMass()
        {
            if (Aircraft == null || Aircraft.Type == null)
            {
                return null;
            }

            var aircraftType = Aircraft.Type as EAircraftType;

            if(aircraftType == null)
            {
                return null;
            }


            return aircraftType.MaxTakeOffMass;
        }

        /// <summary>
        /// Same guards as GetMaxTakeOffMass, returning the type's landing limit instead.
        /// </summary>
        public ASMass GetMaxLandingMass()
        {
            if (Aircraft == null || Aircraft.Type == null)
            {
                return null;
            }

            var aircraftType = Aircraft.Type as EAircraftType;

            if (aircraftType == null)
            {
                return null;
            }


            return aircraftType.MaxLandingMass;
        }
        
        #endregion
    }
}
