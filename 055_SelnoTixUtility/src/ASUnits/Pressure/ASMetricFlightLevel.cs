/*
 * Represents a metric flight level, counted in tens of meters, on top of ASFlightLevel. The
 * constructor converts the metric level into a feet count for the stored value. MetricLevel
 * converts back and snaps the result to the nearest entry of a fixed table of standard metric
 * levels. The same table, keyed by metric level, gives the feet flight level that
 * ASFeetFlightLevel.TryParse uses for "M" and "S" prefixes. Altitudes are returned in meters as 10
 * times MetricLevel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    //http://de.wikipedia.org/wiki/Standard-H%C3%B6henstufe

    [Serializable()]
    public class ASMetricFlightLevel : ASFlightLevel
    {
        /// <summary>
        /// Meters per metric level step, used by both altitude methods.
        /// </summary>
        static readonly Double sc_MeterConversionFactor = 10.0;
        static readonly Double sc_Precision = 1;

        // http://www.icao.int/Meetings/anconf12/Document%20Archive/9905_cons/9905_cu.pdf
        static Dictionary<Int32, Int32> s_StandardLevelsToMetric = new Dictionary<Int32, Int32>()
        {
            {20, 60},  
            {30, 90},  
            {39, 120}, 
            {49, 150}, 
            {59, 180}, 
            {69, 210}, 
            {79, 240}, 
            {89, 270}, 
            {98, 300},
            {108, 330}, 
            {118, 360}, 
            {128, 390}, 
            {138, 420}, 
            {148, 450}, 
            {157, 480}, 
            {167, 510}, 
            {177, 540}, 
            {187, 570}, 
            {197, 600},
            {207, 630}, 
            {217, 660}, 
            {226, 690}, 
            {236, 720}, 
            {246, 750}, 
            {256, 780}, 
            {266, 810}, 
            {276, 840}, 
            {291, 890},
            {301, 920}, 
            {311, 950}, 
            {321, 980}, 
            {331, 1010}, 
            {341, 1040}, 
            {351, 1070}, 
            {361, 1100}, 
            {371, 1130}, 
            {381, 1160}, 
            {391, 1190},
            {401, 1220}, 
            {411, 1250}, 
            {430, 1310}, 
            {449, 1370}, 
            {469, 1430}, 
            {489, 1490}, 
            {509, 1550}
        };

        /// <summary>
        /// Keyed by metric level in ascending order, with the feet flight level as value.
        /// s_StandardLevelsToMetric holds the same 45 pairs with key and value swapped, so a change
        /// to one table needs the matching change to the other.
        /// </summary>
        static Dictionary<Int32, Int32> s_StandardMetricToLevels = new Dictionary<Int32, Int32>()
        {
            {60, 20}, 
            {90, 30}, 
            {120, 39}, 
            {150, 49}, 
            {180, 59}, 
            {210, 69}, 
            {240, 79}, 
            {270, 89}, 
            {300, 98}, 
            {330, 108}, 
            {360, 118}, 
            {390, 128}, 
            {420, 138}, 
            {450, 148}, 
            {480, 157}, 
            {510, 167}, 
            {540, 177}, 
            {570, 187}, 
            {600, 197}, 
            {630, 207}, 
            {660, 217}, 
            {690, 226}, 
            {720, 236}, 
            {750, 246}, 
            {780, 256}, 
            {810, 266}, 
            {840, 276}, 
            {890, 291}, 
            {920, 301}, 
            {950, 311}, 
            {980, 321}, 
            {1010, 331}, 
            {1040, 341}, 
            {1070, 351}, 
            {1100, 361}, 
            {1130, 371}, 
            {1160, 381}, 
            {1190, 391}, 
            {1220, 401}, 
            {1250, 411}, 
            {1310, 430}, 
            {1370, 449}, 
            {1430, 469}, 
            {1490, 489}, 
            {1550, 509}
        };

        #region construction, destruction
        /// <summary>
        /// Stores 0, and MetricLevel reads it back as 0.
        /// </summary>
        public ASMetricFlightLevel()
            : base(0)
        { }

        /// <summary>
        /// The metric level is turned into a feet count and stored as the measurement's value. For
        /// 1010: 1010 × 10 × 3.2808399 = 33136.48, so Level is 331.
        /// </summary>
        public ASMetricFlightLevel(Int32 flightLevel)
            : base(0)
        {
            this.m_Value = flightLevel * 10 * 3.2808399;
        }
        #endregion

        #region ASFlightLevel members (overriden)
        public override Double Precision
        {
            get
            {
                return sc_Precision;
            }
        }

        override public String ToString()
        {
            StringBuilder sb = new StringBuilder();
            // Prints "S" followed by the snapped MetricLevel, for example S1010.
            sb.AppendFormat("S{0,0000}", this.MetricLevel);
            return sb.ToString();
        }
        #endregion

        #region MetricFlightLevel members (special access)
        /// <summary>
        /// This reverses the constructor's conversion and snaps the result to a standard level.
        /// </summary>
        public Int32 MetricLevel
        {
            get
            {
                // Truncation can land just below a table key; a raw 1009 is still snapped to 1010
                // by the search below.
                return this.GetNearestMetricLevel((int)((this.m_Value / 3.2808399 / 10)));
            }
        }

        Int32 GetNearestMetricLevel(Int32 metricLevel)
        {
            // The searches rely on the dictionary enumerating in the order its entries are listed,
            // which is ascending. min is the largest key below the input and max the smallest key
            // at or above it. When no such key exists the default key 0 is used.
            Int32 min = s_StandardMetricToLevels.LastOrDefault(l => l.Key < metricLevel).Key;
            Int32 max = s_StandardMetricToLevels.FirstOrDefault(l => l.Key >= metricLevel).Key;

            if (metricLevel == max)
                return metricLevel;
            // Above the last key, 1550, max falls back to 0 and the input is returned unchanged.
            if (min > max)
                return metricLevel;
            if (metricLevel > max)
                return metricLevel;
            
            // Between two keys the nearer one wins, and a tie goes to the upper key: 1009 lies
            // between 980 and 1010 and gives 1010, and 1280 gives 1310. Below the first key min is
            // 0, so 40 gives 60 but 20 gives 0.
            Double pdif = metricLevel - min;
            Double ndif = max - metricLevel;

            if (pdif < ndif)
            {
                return min;
            }
            return max;
        }

        public static Int32 ConvertMetricLevelToFeetLevel(Int32 metricLevel)
        {
            // A metric level that is not in the table makes the indexer throw
            // KeyNotFoundException; 1010 gives 331.
            return s_StandardMetricToLevels[metricLevel];
        }
        #endregion

        #region ASFlightLevel members (implemented)
        /// <summary>
        /// The result is 10 m times the metric level.
        /// </summary>
        public override ASLength CalculateStandardAltitude()
        {
            return ASLength.Create<Meter>(sc_MeterConversionFactor * this.MetricLevel);
        }

        public override ASLength CalculateAltitude(Double pressure, Double temperature)
        {
            // MetricLevel 1010 yields 10100 m.
            return ASLength.Create<Meter>(sc_MeterConversionFactor * this.MetricLevel);
        }
        #endregion
    }

}
