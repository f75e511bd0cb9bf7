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
