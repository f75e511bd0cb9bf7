using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using System;

namespace SelnoTix.Domain.Aircraft.Entity
{
    /// <summary>
    /// A class specifying weight limitations when dealing with FBO aircrafts. Since no limitations
    /// are needed all values are set constant and does not depend on the given ISA Point. 
    /// </summary>
    public class EFBOWeightLimits : IEWeightLimitationList
    {
        /// <summary>
        /// Fixed level, independent of any input.
        /// </summary>
        public ASFlightLevel GetTheoreticalMaxFlightLevel()
        {
            return new ASFeetFlightLevel(999);
        }

        public ASMass GetWeightLimit(ASISAPoint point)
        {
            // Positive infinity, so any weight compared against this limit stays within it.
            return ASMass.Create<Kilogram>(double.PositiveInfinity);
        }

        public bool HasData(ASISAPoint p)
        {
            // since no limitations are needed all values are defined.
            return true;
        }
        
        /// <summary>
        /// Weight and ISA deviation are ignored; the same level as GetTheoreticalMaxFlightLevel is
        /// always returned.
        /// </summary>
        public ASFlightLevel MaxFlightLevel(ASMass weight, int isaDerriviation = 0)
        {
            return new ASFeetFlightLevel(999);
        }
    }

    /// <summary>
    /// Single virtual cruise profile. Its performance depends on no ISA point and no mass.
    /// </summary>
    public class EFBOCruiseProfile : IEAircraftCruiseProfile
    {
        public EFBOCruiseProfile()
        {
            WeightLimits = new EFBOWeightLimits();
        }

        /// <summary>
        /// Stays 0 until set, normally through EFBOAircraft.TrueAirSpeed.
        /// </summary>
        public double FixedSpeed { get; set; }
        public bool IsExtops
        {
            get
            {
                return false;
            }
        }

        public ASFlightLevel GetMaxDefinedFlightLevel(ASMass mass)
        {
            return new ASFeetFlightLevel(999);
        }
        public IECruisePerformance GetPerformanceData(ASISAPoint isapoint)
        {
            return CreatePerformanceData();
        }

        /// <summary>
        /// A new object is built on each call, so a caller changing the result does not affect
        /// later calls. Speed carries FixedSpeed as a nautical-mile length: 250 becomes 250 NM.
        /// </summary>
        private IECruisePerformance CreatePerformanceData()
        {
            return new ACCruisePerformance()
            {
                FuelBurnPrHour = ASMass.Create(),
                Speed = ASLength.Create<NauticalMile>(FixedSpeed)
            };
        }

        public IECruisePerformance GetPerformanceData(ASMass mass, ASISAPoint isapoint)
        {
            return CreatePerformanceData();
        }

        public IEWeightLimitationList WeightLimits { get; set; }
        public int Index { get; set; }

        /// <summary>
        /// Since only one profile is allowed for FBOs the Id and Name property is hardcoded.
        /// </summary>
        public int Id {
            get
            {
                return 1;
                
            }

        }

        public string Name
        {
            get
            {
                return "Virtual cruise profile";
            }
        }
        public bool IsDefault
        {
            get
            {
                return true;
            }
        }
    }
}
