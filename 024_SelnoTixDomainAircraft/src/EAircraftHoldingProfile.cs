using System.Collections.Generic;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>Performance data while in holding flight phase.</summary>
    /// 
    /// <date>2017/09/12</date>
    /// <version>v0.2</version>
    public class EAircraftHoldingProfile : EAircraftPerformanceProfile<EHoldingPerformanceData>
    {
        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/12</date>
        /// <version>v0.2</version>
        public EAircraftHoldingProfile() : base()
        {
        }

        /// <summary> Constructor.</summary>
        /// 
        /// <date>2017/09/12</date>
        /// <version>v0.2</version>
        /// 
        /// <param name="data">   The data.</param>
        public EAircraftHoldingProfile(Dictionary<ASMass, Dictionary<ASISAPoint, EHoldingPerformanceData>> data) : base(data)
        {
        }

        /// <summary>
        /// Interpolates the fuel flow between two flight levels of one weight.
        /// </summary>
        protected override EHoldingPerformanceData PerformInterpolation(KeyValuePair<ASISAPoint, EHoldingPerformanceData> lowValue, KeyValuePair<ASISAPoint, EHoldingPerformanceData> highValue, ASISAPoint wishedPoint)
        {
            return new EHoldingPerformanceData()
            {
                FuelFlow = ASMass.Create<Pound>(LinearInterpolation(wishedPoint.FlightLevel.Level, lowValue.Key.FlightLevel.Level, highValue.Key.FlightLevel.Level,
                    lowValue.Value.FuelFlow.In<Pound>(), highValue.Value.FuelFlow.In<Pound>()))
            };
        }

        /// <summary>
        /// Interpolates the fuel flow between two weights at one point, working in pounds.
        /// </summary>
        protected override EHoldingPerformanceData PerformInterpolation(KeyValuePair<ASISAPoint, EHoldingPerformanceData> lowValue, ASMass lowWeight, KeyValuePair<ASISAPoint, EHoldingPerformanceData> highValue, ASMass highWeight, ASMass wishedWeight)
        {
            return new EHoldingPerformanceData()
            {
                FuelFlow = ASMass.Create<Pound>(LinearInterpolation(wishedWeight.In<Pound>(), lowWeight.In<Pound>(), highWeight.In<Pound>(),
                    lowValue.Value.FuelFlow.In<Pound>(), highValue.Value.FuelFlow.In<Pound>()))
            };
        }
    }

    /// <summary>Represents data for specific holding flight performance.</summary>
    /// 
    /// <date>2017/09/12</date>
    /// <version>v0.2</version>
    public class EHoldingPerformanceData
    {
        /// <summary>
        /// The holding profile keys these entries by aircraft mass, then by ASISAPoint. Fuel flow
        /// is the only value stored per point.
        /// </summary>
        public ASMass FuelFlow { get; set; }
    }
}
