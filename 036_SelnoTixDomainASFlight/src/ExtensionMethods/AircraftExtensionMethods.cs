/*
 * Derives cruise figures from an aircraft's default cruise profile, and an economy cost index from
 * a flight specification. The two aircraft methods build an ISA point at the given flight level,
 * require Type to be an EAircraftType, and read performance data at that point; the cost index
 * method passes fuel price and operational cost to a calculator that CostIndexFactory picks for
 * the user and aircraft.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    public static class AircraftExtensionMethods
    {
        public static int GetCruiseSpeed(this IEAircraft aircraft, int flightlevel)
        {
            // Returned for a null aircraft, a Type that is not an EAircraftType, or any exception
            // during lookup or conversion.
            int normalCruiseSpeed = 400;
            try
            {
                if (null != aircraft)
                {
                    ASISAPoint point = new ASISAPoint(new ASFeetFlightLevel(flightlevel), 0);
                    EAircraftType aircraftType = aircraft.Type as EAircraftType;
                    if (null == aircraftType)
                    {
                        return normalCruiseSpeed;
                    }
                    // Any exception from this lookup is swallowed by the empty catch below, so the
                    // caller gets 400 rather than an error.
                    var performanceData = aircraftType.CruiseProfileList.GetDefault().GetPerformanceData(point);

                    // Convert.ToInt32 rounds halves to even, so 412.5 becomes 412; a value outside
                    // int range throws and is caught, leaving 400.
                    normalCruiseSpeed = Convert.ToInt32(performanceData.Speed.In<NauticalMile>());
                }
            }
            catch {}
            return normalCruiseSpeed;
        }

        /// <summary>
        /// Same lookup as GetCruiseSpeed but with no try block, so exceptions reach the caller; a
        /// null aircraft or a non-EAircraftType Type yields ASMass.Zero.
        /// </summary>
        public static ASMass GetNormalCruiseFuelFlowPerHour(this IEAircraft aircraft, int flightlevel)
        {
            ASMass result = ASMass.Zero;
            if (null != aircraft)
            {
                ASISAPoint point = new ASISAPoint(new ASFeetFlightLevel(flightlevel), 0);
                EAircraftType aircraftType = aircraft.Type as EAircraftType;
                if (null == aircraftType)
                {
                    return result;
                }
                result = aircraftType.CruiseProfileList.GetDefault().GetPerformanceData(point).FuelBurnPrHour;
            }
            return result;
        }

        public static int? ECONCostIndex(this ASInterfaces.EntityInterfaces.IEFlightSpecification iflightSpec, global::ASInterfaces.UserInterfaces.IUser iUser)
        {
            FlightSpecification.EFlightSpecification eFlightSpecification = iflightSpec as FlightSpecification.EFlightSpecification;
            // Short-circuit order guarantees Aircraft is non-null before SupportsCostIndex is
            // called.
            if (null == eFlightSpecification || null == eFlightSpecification.Aircraft || !Entity.CostIndex.CostIndexFactory.SupportsCostIndex(iUser, eFlightSpecification.Aircraft))
            {
                return null;
            }

            // A zero fuel price or zero operational cost returns null without creating a
            // calculator.
            if (eFlightSpecification.DepartureFuelPrice == 0)
            {
                return null;
            }
            if (eFlightSpecification.Aircraft.OperationalCost == 0)
            {
                return null;
            }
            Entity.CostIndex.IECostIndexCalculator calculator = Entity.CostIndex.CostIndexFactory.CreateCostIndexCalculator(iUser, eFlightSpecification.Aircraft);
            return calculator.CalculateECONCostIndex(eFlightSpecification.DepartureFuelPrice, eFlightSpecification.Aircraft.OperationalCost);
        }
    }
}
