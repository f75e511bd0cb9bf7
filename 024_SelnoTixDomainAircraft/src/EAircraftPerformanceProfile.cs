/*
 * Stores performance values per aircraft weight, each in a table keyed by ISA point, and answers
 * lookups with either a stored entry or an interpolated one. Initialize must run before
 * AddPerformanceData, because adding only overwrites entries that Initialize seeded with a fresh
 * T. GetPerformanceData first looks for the exact weight: it returns a stored point or
 * interpolates across flight levels within that weight. For an unknown weight, only climb-type
 * values are interpolated between the neighboring stored weights. Any other type throws an error
 * that lists the known weights. Subclasses supply both PerformInterpolation overloads and can
 * build them on LinearInterpolation.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Domain.Aircraft.Ressources;

namespace SelnoTix.Domain.Aircraft
{
    public abstract class EAircraftPerformanceProfile<T> : EAircraftProfile where T : new()
    {
        private ISAPointSet pointSet;
        /// <summary>
        /// The outer key is aircraft weight and the inner key is the ISA point; every lookup, level
        /// search and interpolation reads this map.
        /// </summary>
        private Dictionary<ASMass, Dictionary<ASISAPoint, T>> performanceData;
        
        #region Constructors

        /// <summary>
        /// Uses the given map as the store itself without copying it, so the caller and this
        /// profile share one dictionary.
        /// </summary>
        public EAircraftPerformanceProfile(Dictionary<ASMass, Dictionary<ASISAPoint, T>> data)
        {
            this.performanceData = data;
        }

        public EAircraftPerformanceProfile()
        {
            this.performanceData = new Dictionary<ASMass, Dictionary<ASISAPoint, T>>();
        }

        #endregion
        #region Methods
        /// <summary>
        /// Seeds one inner table per weight with a new T for every point the point set produces, so
        /// AddPerformanceData can later overwrite them. Dictionary.Add throws if a weight is
        /// already present or the point list repeats a point.
        /// </summary>
        public virtual void Initialize(ISet<ASMass> weights, ISAPointSet pointSet)
        {

            foreach (ASMass weight in weights)
            {
                Dictionary<ASISAPoint, T> singlePerformanceDataSetting = new Dictionary<ASISAPoint, T>();
                foreach (ASISAPoint point in pointSet.CreateISAPointList())
                {
                    singlePerformanceDataSetting.Add(point, new T());
                }
                performanceData.Add(weight, singlePerformanceDataSetting);
            }
            this.pointSet = pointSet;
        }

        public virtual void AddPerformanceData(ASMass weight, ASISAPoint point, T data)
        {
            if (weight == null || point == null || data == null)
            {
                throw new ASAircraftException(new ArgumentNullException(), SeverityLevel.Critical);
            }
            // Only an existing weight/point pair can be replaced, so an unknown weight or point
            // raises a critical error instead of adding a new entry.
            if (performanceData.ContainsKey(weight) && performanceData[weight].ContainsKey(point))
            {
                // Removing before adding replaces the stored key instance with the given point as
                // well as the value; an indexer assignment would keep the old key object.
                performanceData[weight].Remove(point);
                performanceData[weight].Add(point, data);
            }
            else
            {
                string message = String.Format(StringRessource.ERR_INVALID_ADD_TO_CRUISE_PROFILE, point, weight);
                KeyNotFoundException ex = new KeyNotFoundException();
                throw new ASAircraftException(SeverityLevel.Critical, message, ex, this);
            }
        }

        public virtual List<ASFlightLevel> GetDefinedFlightLevels()
        {
            // Collects the distinct flight levels across all weights and sorts them by Level in
            // ascending order; for example, points at levels 100, 50 and 100 yield [50, 100].
            return this.GetISAPoints().GroupBy(i => i.FlightLevel).Select(f => f.Key).OrderBy(f => f.Level).ToList<ASFlightLevel>();
        }

        public virtual ISet<ASISAPoint> GetISAPoints()
        {
            // Builds the union of points over all weights; duplicates collapse according to
            // ASISAPoint equality.
            ISet<ASISAPoint> retVal = new HashSet<ASISAPoint>();
            foreach (ASMass weight in this.performanceData.Keys)
            {
                foreach (ASISAPoint point in this.performanceData[weight].Keys)
                {
                    retVal.Add(point);
                }
            }
            return retVal;
        }

        public virtual T GetPerformanceData(ASISAPoint point)
        {
            // Looks the point up at the heaviest stored weight, so the tables for lighter weights
            // play no part in this overload.
            return (T)GetPerformanceData(FindMaxWeight(), point);
        }
        /// <summary>
        /// Returns the highest weight stored in this performance profile
        /// </summary>
        public virtual ASMass FindMaxWeight()
        {
            // Starts from the smallest key, and the loop then raises it to the largest, using
            // ASMass comparison; with keys of 50000 and 60000 lb, the result is 60000 lb.
            ASMass retVal = this.performanceData.Keys.Min((x)=>(x));
            foreach (ASMass weight in performanceData.Keys)
            {
                if(weight > retVal)
                {
                    retVal = weight;
                }
            }
            return retVal;
        }


        public virtual T GetPerformanceData(ASMass weight, ASISAPoint point)
        {
            if (performanceData.ContainsKey(weight))
            {
                if (performanceData[weight].ContainsKey(point))
                {
                    return performanceData[weight][point];
                }
                // The weight is known but the point is not, so the value is interpolated by flight
                // level within this weight's table, which throws outside its min and max levels.
                return GetInterpolatedPerformanceData(weight, point);
            }
            // For an unknown weight, only climb performance types are interpolated between
            // neighboring weights; any other T falls through to the exception below.
            if(typeof(EAircaftClimbPerformance).IsAssignableFrom(typeof(T)))
            {
                return GetClimbPerformanceData(weight, point);
            }
            String str = "Requested performance data for aircraft with the weight {0}. " +
                "Performance data is only registered for the following weights: {1}";
            // Formats the known weights as "<a ; b ; >" for the error message.
            String weightError = "<";
            foreach (ASMass massWeight in GetWeights())
            {
                weightError += massWeight.ToString()+" ; ";
            }
            weightError += ">";
            str = String.Format(str, weight, weightError);
            throw new ASAircraftConstraintException(SeverityLevel.Critical, str, null, this);
        }

        /// <summary>
        /// Finds the stored weights that bracket the request and takes each one's value at the
        /// point, either stored or interpolated by level. It then interpolates between those two
        /// values by weight. A request below the lightest or above the heaviest stored weight gives
        /// the same edge weight on both sides.
        /// </summary>
        private T GetClimbPerformanceData(ASMass weight, ASISAPoint point)
        {
            ASMass weight1 = GetNearestLowerWeight(weight);
            T value1 = default(T);
            if (performanceData[weight1].ContainsKey(point))
            {
                value1 = performanceData[weight1][point];
            } else
            {
                value1 = GetInterpolatedPerformanceData(weight1, point);
            }

            ASMass weight2 = GetNearestHigherWeight(weight);
            T value2 = default(T);
            if (performanceData[weight2].ContainsKey(point))
            {
                value2 = performanceData[weight2][point];
            } else
            {
                value2 = GetInterpolatedPerformanceData(weight2, point);
            }

            // Equal brackets occur only when the request lies outside the stored weight range, so
            // the edge table's value is returned without weight interpolation.
            if (weight1 == weight2)
            {
                return value1;
            }

            // Searches for stored levels strictly below the point in the lighter table and at or
            // above it in the heavier table.
            var value1Weight1 = GetNearestLowerValue(weight1, point); ;
            var value1Weight2 = GetNearestHigherValue(weight2, point);

            // If either weight has no stored level on the needed side of the point, and the lower
            // weight does not hold the point itself, default(T) is returned.
            if((value1Weight1.Key == null && !performanceData[weight1].ContainsKey(point)) || value1Weight2.Key == null)
            {
                return default(T);
            }

            // Both pairs carry the requested point as key, so the weight overload of
            // PerformInterpolation sees only the weights differ.
            KeyValuePair<ASISAPoint, T> low = new KeyValuePair<ASISAPoint, T>(point, value1);
            KeyValuePair<ASISAPoint, T> high = new KeyValuePair<ASISAPoint, T>(point, value2);
            return PerformInterpolation(low, weight1, high, weight2, weight);
        }

        /// <summary>
        /// Returns the largest stored weight not above the request, or the smallest stored weight
        /// when the request lies below all of them.
        /// </summary>
        private ASMass GetNearestLowerWeight(ASMass weight)
        {
            ASMass retVal = ASMass.Create<Pound>(0);
            retVal = performanceData.Keys.Where((x) => x <= weight).OrderByDescending((x) => x).FirstOrDefault<ASMass>();
            
            if (retVal == null)
            {
                retVal = this.performanceData.Keys.Min((x)=>(x));
            }
            return retVal;
        }

        /// <summary>
        /// Returns the smallest stored weight not below the request, or the largest stored weight
        /// when the request exceeds all of them.
        /// </summary>
        private ASMass GetNearestHigherWeight(ASMass weight)
        {
            ASMass retVal = ASMass.Create<Pound>(0);
            retVal = performanceData.Keys.Where((x)=>x>=weight).OrderBy((x)=>(x)).FirstOrDefault<ASMass>();
            if(retVal == null)
            {
                retVal = this.performanceData.Keys.Max((x)=>(x));
            }
            return retVal;
        }

        /// <summary>
        /// Returns null when the weight is not stored or its table is empty.
        /// </summary>
        public virtual ASFlightLevel GetMaxDefinedFlightLevel(ASMass weight)
        {
            ASFlightLevel flightLevel = null;
            if (performanceData.ContainsKey(weight))
            {
                foreach (ASISAPoint iSAPoint in performanceData[weight].Keys)
                {
                    if (flightLevel == null || flightLevel < iSAPoint.FlightLevel)
                    {
                        flightLevel = iSAPoint.FlightLevel;
                    }
                }
            }
            return flightLevel;
        }

        /// <summary>
        /// Unlike the max variant, an unknown weight makes the indexer throw KeyNotFoundException;
        /// an empty table yields null.
        /// </summary>
        public virtual ASFlightLevel GetMinimumDefinedFlightLevel(ASMass weight)
        {
            ASFlightLevel flightLevel = null;
            foreach(ASISAPoint iSAPoint in performanceData[weight].Keys)
            {
                if(flightLevel == null || flightLevel > iSAPoint.FlightLevel)
                {
                    flightLevel = iSAPoint.FlightLevel;
                }
            }
            return flightLevel;
        }

        public virtual ISet<ASMass> GetWeights()
        {
            // Returns a new set, so callers can change it without touching the profile's keys.
            ISet<ASMass> retVal = new HashSet<ASMass>();
            foreach(ASMass weight in performanceData.Keys)
            {
                retVal.Add(weight);
            }
            return retVal;
        }
        #endregion
        #region InterPolation
        /// <summary>
        /// Interpolates along flight level within one weight's table. The point's level must lie
        /// between that table's stored minimum and maximum, or a constraint exception is thrown.
        /// For example, with entries at levels 100 and 200, a request at 150 takes 100 as the lower
        /// neighbor and 200 as the higher one.
        /// </summary>
        private T GetInterpolatedPerformanceData(ASMass weight, ASISAPoint point)
        {
            if (point.FlightLevel <= this.GetMaxDefinedFlightLevel(weight) && point.FlightLevel >= this.GetMinimumDefinedFlightLevel(weight))
            {
                var lowerValue = this.GetNearestLowerValue(weight, point);
                var higherValue = this.GetNearestHigherValue(weight, point);
                // A missing neighbor on either side yields default(T) instead of an interpolated
                // value.
                if(higherValue.Key == null || lowerValue.Key == null)
                {
                    return default(T);
                }
                return this.PerformInterpolation(lowerValue, higherValue, point);
            }
            else
            {
                String message = String.Format(
                    "Requested performance data it not within aircraft capatabilities. " +
                    "Max defined FL is: {0}, " +
                    "min defined FL is {1}", this.GetMaxDefinedFlightLevel(weight), this.GetMinimumDefinedFlightLevel(weight));
                throw new ASAircraftConstraintException(SeverityLevel.Critical, message, null, this);
            }
        }

        /// <summary>
        /// A subclass combines two neighboring entries of the same weight into a value at
        /// wishedPoint.
        /// </summary>
        protected abstract T PerformInterpolation(KeyValuePair<ASISAPoint, T> lowValue, 
            KeyValuePair<ASISAPoint, T> highValue, ASISAPoint wishedPoint);

        /// <summary>
        /// A subclass combines values taken from two weights at the same point into a value for
        /// wishedWeight.
        /// </summary>
        protected abstract T PerformInterpolation(KeyValuePair<ASISAPoint, T> lowValue, ASMass lowWeight,
            KeyValuePair<ASISAPoint, T> highValue, ASMass highWeight, ASMass wishedWeight);

        /// <summary>
        /// Applies the straight-line formula through (x_1, y_1) and (x_2, y_2); for example, x=150,
        /// x_1=100, x_2=200, y_1=10 and y_2=20 give 15. When x_1 equals x_2, the division produces
        /// infinity or NaN rather than throwing.
        /// </summary>
        protected double LinearInterpolation(double x, double x_1, double x_2, double y_1, double y_2)
        {
            return y_1 + (((y_2 - y_1) / (x_2 - x_1))*(x - x_1));
        }

        /// <summary>
        /// Scans this weight's table for the entry with the smallest level at or above the point's
        /// level. On a tie, the entry found first in enumeration order stays, since only a strictly
        /// smaller distance replaces it. If nothing qualifies, it returns the default pair, whose
        /// Key is null.
        /// </summary>
        private KeyValuePair<ASISAPoint, T> GetNearestHigherValue(ASMass weight, ASISAPoint point)
        {
            // The flag stays true until the first qualifying entry is taken as the initial
            // candidate.
            bool stop = true;
            KeyValuePair<ASISAPoint, T> closestValue = new KeyValuePair<ASISAPoint, T>();
            foreach (KeyValuePair<ASISAPoint, T> valuePair in performanceData[weight]) {
                if (valuePair.Key.FlightLevel.Level >= point.FlightLevel.Level)
                {
                    if (stop)
                    {
                        closestValue = valuePair;
                        stop = false;
                    }
                    else
                    {
                        int distOld = closestValue.Key.FlightLevel.Level - point.FlightLevel.Level;
                        int dist = valuePair.Key.FlightLevel.Level - point.FlightLevel.Level;
                        if (dist < distOld)
                        {
                            closestValue = valuePair;
                        }
                    }
                }
            }
            return closestValue;

        }
        /// <summary>
        /// Mirrors the higher search but accepts only levels strictly below the point; for example,
        /// levels 50, 100 and 200 with a point at 150 give 100.
        /// </summary>
        private KeyValuePair<ASISAPoint, T> GetNearestLowerValue(ASMass weight, ASISAPoint point)
        {
            bool stop = true;
            KeyValuePair<ASISAPoint, T> closestValue = new KeyValuePair<ASISAPoint, T>();
            foreach (KeyValuePair<ASISAPoint, T> valuePair in performanceData[weight])
            {
                if (valuePair.Key.FlightLevel.Level < point.FlightLevel.Level)
                {
                    if (stop)
                    {
                        closestValue = valuePair;
                        stop = false;
                    }
                    else
                    {
                        int distOld = point.FlightLevel.Level - closestValue.Key.FlightLevel.Level;
                        int dist = point.FlightLevel.Level - valuePair.Key.FlightLevel.Level;
                        if (dist < distOld)
                        {
                            closestValue = valuePair;
                        }
                    }
                }
            }
            return closestValue;
        }
        #endregion
        #region Logging

        private static ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(EAircraftCruiseProfile));
        #endregion
    }
}
