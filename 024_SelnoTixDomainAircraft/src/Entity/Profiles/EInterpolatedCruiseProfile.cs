/*
 * Builds a cruise profile at an index that lies between two existing profiles, by linear
 * interpolation of their speed and fuel burn. The constructor sorts the two profiles into lower
 * and higher. Each performance query asks both profiles for data at the same ISA point and
 * interpolates at Index. Weight limits and maximum flight level come from the lower profile, and
 * subclasses supply only Name.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using System;

namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{
    public  abstract class EInterpolatedCruiseProfile : IEAircraftCruiseProfile
    {
        private IEAircraftCruiseProfile m_lowerProfile;
        private IEAircraftCruiseProfile m_higherProfile;

        #region Constructors

        public EInterpolatedCruiseProfile(IEAircraftCruiseProfile profile1, IEAircraftCruiseProfile profile2, int index)
        {
            // Throws ArgumentException when both indices lie strictly on the same side of index; a
            // profile sitting exactly at index is allowed.
            ValidateArguments(profile1, profile2, index);

            // Lower and higher are decided by profile1 alone, so a profile1 whose index equals
            // index becomes the higher profile.
            if (profile1.Index < index)
            {
                m_lowerProfile = profile1;
                m_higherProfile = profile2;
            }
            else
            {
                m_lowerProfile = profile2;
                m_higherProfile = profile1;
            }

            Index = index;
        }

        private static void ValidateArguments(IEAircraftCruiseProfile profile1, IEAircraftCruiseProfile profile2, int machIndex)
        {
            if ((profile1.Index < machIndex && profile2.Index < machIndex) || (profile2.Index > machIndex && profile1.Index > machIndex))
            {
                throw new ArgumentException("Both profiles mach index is either higher or lower then the given machindex");
            }
        }

        public IECruisePerformance GetPerformanceData(ASISAPoint isapoint)
        {

            double x = this.Index;
            double x_1 = m_lowerProfile.Index;
            double x_2 = m_higherProfile.Index;

            double y_1 = m_lowerProfile.GetPerformanceData(isapoint).Speed.In<NauticalMile>();
            double y_2 = m_higherProfile.GetPerformanceData(isapoint).Speed.In<NauticalMile>();

            double w_1 = m_lowerProfile.GetPerformanceData(isapoint).FuelBurnPrHour.In<Kilogram>();
            double w_2 = m_higherProfile.GetPerformanceData(isapoint).FuelBurnPrHour.In<Kilogram>();

            // The variable burnPrHour holds the interpolated speed and goes to Speed, while speed
            // holds the interpolated fuel burn and goes to FuelBurnPrHour.
            double burnPrHour = this.LinearInterpolation(x, x_1, x_2, y_1, y_2);
            double speed = this.LinearInterpolation(x, x_1, x_2, w_1, w_2);

            return new ACCruisePerformance
            {
                Speed = ASLength.Create<NauticalMile>(burnPrHour),
                FuelBurnPrHour = ASMass.Create<Kilogram>(speed)
            };
        }

        public IECruisePerformance GetPerformanceData(ASMass mass, ASISAPoint isapoint)
        {
            double x = this.Index;
            double x_1 = m_lowerProfile.Index;
            double x_2 = m_higherProfile.Index;

            double y_1 = m_lowerProfile.GetPerformanceData(isapoint).Speed.In<NauticalMile>();
            double y_2 = m_higherProfile.GetPerformanceData(isapoint).Speed.In<NauticalMile>();

            // This overload takes speed from the lookup that ignores mass and only fuel burn from
            // the lookup that uses mass.
            double w_1 = m_lowerProfile.GetPerformanceData(mass, isapoint).FuelBurnPrHour.In<Kilogram>();
            double w_2 = m_higherProfile.GetPerformanceData(mass, isapoint).FuelBurnPrHour.In<Kilogram>();

            double burnPrHour = this.LinearInterpolation(x, x_1, x_2, y_1, y_2);
            double speed = this.LinearInterpolation(x, x_1, x_2, w_1, w_2);

            return new ACCruisePerformance
            {
                Speed = ASLength.Create<NauticalMile>(burnPrHour),
                FuelBurnPrHour = ASMass.Create<Kilogram>(speed)
            };

        }
        #endregion

        #region properties


        public IEWeightLimitationList WeightLimits => m_lowerProfile.WeightLimits;

        public bool IsDefault => false;

        /// <summary>
        /// Counts as EXTOPS only when both bracketing profiles do.
        /// </summary>
        public bool IsExtops => m_lowerProfile.IsExtops && m_higherProfile.IsExtops;

        public abstract string Name { get; }

        protected double LinearInterpolation(double x, double x_1, double x_2, double y_1, double y_2)
        {
            // Example: x of 30 between x_1 of 20 and x_2 of 40, with y_1 of 400 and y_2 of 440,
            // gives 400 + 2 × 10 = 420.
            return y_1 + ((y_2 - y_1) / (x_2 - x_1)) * (x - x_1);
        }

        public IEAircraftCruiseProfile HigherProfile
        {
            get
            {
                return m_higherProfile;
            }
        }

        public IEAircraftCruiseProfile LowerProfile
        {
            get
            {
                return m_lowerProfile;
            }
        }

        public int Id => throw new NotImplementedException();


        /// <summary>
        /// Setting Index later moves the interpolation point without re-running the constructor's
        /// range check.
        /// </summary>
        public int Index { get; set; }

        public ASFlightLevel GetMaxDefinedFlightLevel(ASMass mass)
        {
            return m_lowerProfile.GetMaxDefinedFlightLevel(mass);
        }

        public override string ToString()
        {
            return Name;
        }
        #endregion
    }

}
