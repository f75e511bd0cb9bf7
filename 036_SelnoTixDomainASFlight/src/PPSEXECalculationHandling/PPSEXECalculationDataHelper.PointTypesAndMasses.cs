namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using Business.Logic.Aviation.Route.RouteEntities;
    using Domain.Aircraft;
    using Domain.ASFlight.FlightCalculation;
    using Domain.ASFlight.FlightLog;
    using Domain.ASFlight.FlightSpecification;
    using Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
    using Domain.ASInterfaces.EntityInterfaces;
    using Domain.ASRoute;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using System;
    using System.Linq;
    using Utility.ASStringUtility;
    using Utility.ASUnits.ASMass;
    using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

    /// <summary>
    /// Creates instance of PPSEXECalculation class and all other objects PPSEXECalculation object needs to
    /// function properly.
    /// </summary>
    public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
    {
        /// <summary>
        /// Checks whether a navigation point matches route point type.
        /// </summary>
        /// <param name="navPoint"></param>
        /// <param name="navPointType"></param>
        /// <returns></returns>
        private bool NavPointTypeIsMatch(IPoint navPoint, NavPointType navPointType)
        {
            // Each concrete point class maps to exactly one point type; any other point class
            // never matches, whatever type is asked for.
            if (navPoint is ENDBNavaid) return navPointType == NavPointType.Navaid;
            if (navPoint is EVHFNavaid) return navPointType == NavPointType.VHF;
            if (navPoint is EWaypoint) return navPointType == NavPointType.Waypoint;
            return false;
        }

        /// <summary>
        /// Gets the point type.
        /// </summary>
        /// <param name="atcRoutePoint">The atc route point.</param>
        /// <param name="flightRoute">The flight route.</param>
        /// <returns></returns>
        private string GetPointType(ResolvedATCRoutePoint atcRoutePoint, EFlightRoute flightRoute)
        {
            // A null route point or route yields an empty string rather than a type letter.
            if (atcRoutePoint == null) return string.Empty;
            if (flightRoute == null) return string.Empty;

            // First check whether its airport is a runway point: airports always prints 'A'
            if (atcRoutePoint.Identifier == flightRoute.DepartureAirport.Airport.Identifier ||
                atcRoutePoint.Identifier == flightRoute.DestinationAirport.Airport.Identifier)
            {
                // The airport check runs before the runway check, so a departure or destination
                // identifier is always reported as 'A', even if it also starts with "RW".
                return "A";
            }

            // Check if point is a runway: runways always prints 'R'
            if (atcRoutePoint.Identifier.StartsWith("RW"))
            {
                // Every "RW" occurrence is removed, not only the prefix; "RW27L" becomes "27L",
                // and only its first two characters are parsed.
                string runwayIdentifier = atcRoutePoint.Identifier.Replace("RW", "");
                if (runwayIdentifier.Length >= 2)
                {
                    // Runway designator consists of two integer digits followed by optional lateral
                    int activeRunway = 0;
                    // Only the two leading digits are tested; "RW27L" gives "R", while "RWXY"
                    // falls through to the type checks below.
                    if (int.TryParse(runwayIdentifier.Substring(0, 2), out activeRunway))
                    {
                        return "R";
                    }
                }
            }

            // Decide type: check if navaid is a VOR or a DME
            if (atcRoutePoint.Type == NavPointType.VHF)
            {
                // A VHF navaid that is neither VOR, DME nor TACAN falls through to the generic
                // first-letter rule.
                if (atcRoutePoint.VHFNavaidType == VHFNavaidType.VOR) return "V";
                if (atcRoutePoint.VHFNavaidType == VHFNavaidType.DME
                    || atcRoutePoint.VHFNavaidType == VHFNavaidType.TACAN)
                {
                    // DME and TACAN share the letter 'D'.
                    return "D";
                }
            }

            // Get beginning of string: 'W' = Waypoint, 'N' = Navaid = NDB
            return atcRoutePoint.Type.ToString().Substring(0, 1);
        }

        /// <summary>
        /// Gets the atc route flight level.
        /// </summary>
        /// <param name="atcRoutePoint">The atc route point.</param>
        /// <returns></returns>
        private string GetAtcRouteFlightlevel(ResolvedATCRoutePoint atcRoutePoint)
        {
            if (atcRoutePoint == null) return string.Empty;
            return atcRoutePoint.FL;
        }

        /// <summary>
        /// Gets the atc route distance.
        /// </summary>
        /// <param name="atcRoutePoint">The atc route point.</param>
        /// <returns></returns>
        private string GetAtcRouteDistance(ResolvedATCRoutePoint atcRoutePoint)
        {
            if (atcRoutePoint == null) return string.Empty;
            // Invariant culture keeps the decimal point as '.', whatever the machine's locale;
            // "12.5" never becomes "12,5".
            return atcRoutePoint.Distance_previous.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Gets the atc route accum distance.
        /// </summary>
        /// <param name="atcRoutePoint">The atc route point.</param>
        /// <returns></returns>
        private string GetAtcRouteAccumDistance(ResolvedATCRoutePoint atcRoutePoint)
        {
            if (atcRoutePoint == null) return string.Empty;
            return atcRoutePoint.Distance_accumulated.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Sanitizes the text of the FLT data.
        /// </summary>
        /// <param name="fltData">The FLT data.</param>
        /// <returns></returns>
        public string SanitizeFLTDataAsText(FLTFile fltData)
        {
            // The calculation type, calculation id and unique id are cleared on the passed object
            // itself, so the caller's FLT data stays changed after the text is produced.
            fltData.CalculationType = string.Empty;
            fltData.CalculationId = Guid.Empty;
            fltData.UniqueId = string.Empty;

            FLTFileSaver fltFileSaver = new FLTFileSaver();
            string fltString = fltFileSaver.GetFLTText(fltData);

            return fltString;
        }

        /// <summary>
        /// Creates the PPSEXE calculation object.
        /// </summary>
        public IPPSEXECalculation CreatePPSEXECalculationObject(IEFlightSpecification flightSpecification,
                                                                EFlightRoute flightRoute,
                                                                EFlightCalculationType calculationType,
                                                                Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                                                Action<IPPSEXECalculation> callbackTask)
        {
            // The calculation takes the specification's Gufi and the local time of creation;
            // calling this twice for one specification gives two tasks with the same Gufi.
            return new PPSEXECalculation(flightSpecification.Gufi,
                                         DateTime.Now,
                                         flightSpecification,
                                         flightRoute,
                                         calculationType,
                                         calculationFunction,
                                         callbackTask);
        }

        /// <summary>
        /// Calculates the dry operating index.
        /// </summary>
        /// <param name="flightSpec">The flight specification.</param>
        /// <param name="crewWeights">The crew weights.</param>
        /// <param name="crewArms">The crew arms.</param>
        /// <param name="cateringWeight">The catering weight.</param>
        /// <param name="cateringArm">The catering arm.</param>
        /// <param name="statusOfCalculation">if set to <c>true</c> [status of calculation].</param>
        /// <returns></returns>
        private double CalculateDryOperatingIndex(EFlightSpecification flightSpec, 
                                                  string crewWeights, string crewArms, string cateringWeight, string cateringArm,
                                                  out bool statusOfCalculation)
        {
            // Stays false if no index is found or if the weight or divisor is zero, and the
            // returned index is then 0.
            statusOfCalculation = false;

            // Calculate DOI
            double dryOperatingIndex = 0;
            IEIndex index = ASConfiguration.EApplication.UserInstance(flightSpec.User).IndexManager.GetIndex(flightSpec);
            if (index != null)
            {
                double totalWeight = 0;
                double totalMoment = 0;

                // The work is done on a basic operating clone, so the flight's own aircraft state
                // is not modified.
                var flightSpecBasicOperatingState = ((EAircraftState)flightSpec.AircraftState).CreateBasicOperatingClone();

                //  Starting with BOW
                totalWeight = flightSpecBasicOperatingState.GetBasicOperatingMass().In(new Pound());
                double boArm = flightSpecBasicOperatingState.GetBasicOperatingArm();
                // Moment is weight times arm; adding w * a for each item keeps totalMoment /
                // totalWeight equal to the combined arm.
                totalMoment = totalWeight * boArm;

                // Adding crew weight
                if (!string.IsNullOrEmpty(crewWeights) && !string.IsNullOrEmpty(crewArms))
                {
                    string[] weight = crewWeights.Split(';');
                    string[] arm = crewArms.Split(';');
                    // Crew values are ';'-separated pairs; if the weight and arm counts differ,
                    // all crew is skipped rather than only the unmatched entries.
                    if (weight.Count() > 0 && weight.Count() == arm.Count())
                    {
                        for (int i = 0; i < weight.Count(); i++)
                        {
                            double w = weight[i].ParseToDouble();
                            double a = arm[i].ParseToDouble();

                            totalWeight += w;
                            totalMoment += w * a;
                        }
                    }
                }

                // Adding catering weight
                if (!string.IsNullOrEmpty(cateringWeight) && !string.IsNullOrEmpty(cateringArm))
                {
                    double w = cateringWeight.ParseToDouble();
                    double a = cateringArm.ParseToDouble();

                    totalWeight += w;
                    totalMoment += w * a;
                }

                // Calculating final DOI
                bool weightMissing = true;
                // Both checks guard against division by zero in the formula below.
                if (index.DividedBy != 0 && totalWeight != 0)
                {
                    // The index weight unit "L" keeps pounds; any other unit divides by
                    // 2.20462262184878 to give kilograms. For example, 44092.45 lb becomes 20000
                    // kg.
                    double indexDefaultWeightConversion = (index.WeightUnit.ToUpper().Equals("L") ? 1 : 2.20462262184878);
                    // DOI = mass × (arm − reference point) / divisor + add. With 20000 kg, arm
                    // 25.5, reference 25, divisor 1000 and add 50: 20000 × 0.5 / 1000 + 50 = 60.
                    dryOperatingIndex = (((totalWeight / indexDefaultWeightConversion) * ((totalMoment / totalWeight) - index.ReferencePoint)) / index.DividedBy) + index.Add;
                    weightMissing = false;
                }

                statusOfCalculation = !weightMissing;
            }

            return dryOperatingIndex;
        }

        /// <summary>
        /// Gets the aircraft landing mass object.
        /// </summary>
        /// <param name="iFlightLog">IFlightLog object</param>
        /// <param name="iFlightSpec">IFlightSpec object</param>
        /// <returns></returns>
        public ASMass GetAircraftLandingMass(IFlightLog iFlightLog, IEFlightSpecification iFlightSpec)
        {
            // Without a flight log, an empty mass from ASMass.Create is returned.
            ASMass returnMass = ASMass.Create();
            if (iFlightLog != null)
            {
                EFlightLog flightLog = iFlightLog as EFlightLog;
                // Both casts are used without null checks, so the log and specification are
                // expected to be the concrete E types.
                EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;

                int payloadOption = flightSpec.SelectedLoadType.TypeId;

                // For crew only, the landing mass already excludes payload; every other load type
                // adds the calculated payload.
                if (payloadOption == (int)ELoadTypes.ZeroFuelMass)
                {
                    returnMass = flightLog.AircraftLandingMass;
                }
                else
                {
                    returnMass = flightLog.AircraftLandingMass + flightLog.CalculatedPayload;
                }

                // For extra payload, the crew mass is taken back out of landing mass plus payload.
                if (payloadOption == (int)ELoadTypes.Payload)
                {
                    ASMass totalCrewMass = GetTotalCrewWeight(flightSpec);
                    returnMass = returnMass - totalCrewMass;
                }
            }
            return returnMass;
        }

        /// <summary>
        /// Returns zero when there is no EStructure or no crew compartment list; only compartments
        /// with an assigned crew member count, each weighted by its role's weight in pounds.
        /// </summary>
        private ASMass GetTotalCrewWeight(EFlightSpecification flightSpec)
        {
            if (flightSpec?.AircraftState?.Structure == null || !(flightSpec.AircraftState.Structure is EStructure) ||
                (((EStructure)flightSpec.AircraftState.Structure).CrewCompartmentList == null))
            {
                return ASMass.Zero;
            }

            return ASMass.Create(((EStructure)flightSpec.AircraftState.Structure).CrewCompartmentList.GetAllCrew()
                                                                                                     .Where(c => c.CrewMember != null)
                                                                                                     .Sum(c => c.CrewRole.Weight.In(new Utility.ASUnits.ASMass.Pound())),
                                 new Pound());
        }
    }
}
