/*
 * Copies the crew, passenger and distributed cargo fields of an FLT file into a flight
 * specification, and fetches standard aircraft configuration values from the current user's
 * default aircraft configuration manager. Crew slots are matched by position to parallel name,
 * phone, id and role lists. Passenger counts choose between seating by passenger type and seating
 * everyone as adults. Cargo masses fill the cargo compartments in the order they are enumerated.
 * The standard cargo, payload, MTOM, MLM and route getters read the shared field
 * m_StandardACConfiguration rather than taking a configuration argument, so they use whatever that
 * field holds when they are called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Crew;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.TalnoRex;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Crew, passengers, distributed cargo and the standard aircraft configuration of an FLT file,
    /// read back in the layout that PPSEXECalculationDataHelper writes.
    /// </summary>
    public partial class MFlightFLTLoader
    {
        /// <summary>
        /// Used for each cargo mass entry; a false result makes the cargo loader flag an error.
        /// </summary>
        private static bool parsePPSDouble(string value, out double result)
            => PPSNumbers.TryParsePPSDouble(value, out result);

        /// <summary>
        /// The crew slots of the FLT file: captain, co-pilot, five cabin attendants, two other crew
        /// members; CREWNAMES, CREWGSMNUMBERS, CREWIDNUMBERS and CREWROLES list them in this order,
        /// then the dispatcher (DISP).
        /// </summary>
        private void InitializeCrew(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            // A missing crew compartment list skips crew loading without setting an error, unlike
            // the cargo loader.
            var crew = flightSpec.AircraftState?.Structure?.CrewCompartmentList;
            if (crew == null)
            {
                return;
            }

            // A slot's position in this list is the index into the parallel lists below. The
            // dispatcher takes the next index, slots.Count, which is 9.
            var slots = new List<Tuple<string, CrewType>>
            {
                Tuple.Create(FLT.Captain, CrewType.Captain),
                Tuple.Create(FLT.CoPilot, CrewType.FirstOfficer),
                Tuple.Create(FLT.CabinAttendant1, CrewType.CabinAttendant),
                Tuple.Create(FLT.CabinAttendant2, CrewType.CabinAttendant),
                Tuple.Create(FLT.CabinAttendant3, CrewType.CabinAttendant),
                Tuple.Create(FLT.CabinAttendant4, CrewType.CabinAttendant),
                Tuple.Create(FLT.CabinAttendant5, CrewType.CabinAttendant),
                Tuple.Create(FLT.AdditionalCrewMember1, CrewType.Other),
                Tuple.Create(FLT.AdditionalCrewMember2, CrewType.Other),
            };
            List<string> names = SplitCrewValues(FLT.CrewNames);
            List<string> gsmNumbers = SplitCrewValues(FLT.CrewGSMNumbers);
            List<string> idNumbers = SplitCrewValues(FLT.CrewIdNumbers);
            List<string> roles = SplitCrewValues(FLT.CrewRoles);

            for (int slot = 0; slot < slots.Count; slot++)
            {
                // An empty slot is skipped but still uses up its index, so with an empty co-pilot
                // the first cabin attendant still reads entry 2 of each list.
                if (string.IsNullOrEmpty(slots[slot].Item1))
                {
                    continue;
                }
                crew.AddCrewByType(CreateCrewMember(slots[slot].Item1, slot, names, gsmNumbers, idNumbers, roles), slots[slot].Item2);
            }

            if (!string.IsNullOrEmpty(FLT.Disp))
            {
                flightSpec.Dispatcher = CreateCrewMember(FLT.Disp, slots.Count, names, gsmNumbers, idNumbers, roles);
            }
        }

        /// <summary>
        /// A slot at or past the end of a list gets an empty string for that value, so shorter
        /// lists never throw here.
        /// </summary>
        private static ECrewMember CreateCrewMember(string crewMemberId, int slot, List<string> names, List<string> gsmNumbers, List<string> idNumbers, List<string> roles)
        {
            return new ECrewMember
            {
                CrewMemberID = crewMemberId,
                FullName = slot < names.Count ? names[slot] : string.Empty,
                GSMNumber = slot < gsmNumbers.Count ? gsmNumbers[slot] : string.Empty,
                IDNumber = slot < idNumbers.Count ? idNumbers[slot] : string.Empty,
                Role = slot < roles.Count ? roles[slot] : string.Empty,
            };
        }

        /// <summary>
        /// Male, female, child and infant counts fill the passenger compartments; without them the
        /// total is seated as adults. A recalculation request with passengers replaces the file's.
        /// </summary>
        private void InitializePAX(FLTFile FLT, EFlightSpecification flightSpec, FlightListSource source, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            var paxCompartments = flightSpec.AircraftState?.Structure?.PaxCompartmentList;
            if (paxCompartments == null)
            {
                return;
            }

            int males, females, children, infants, total;
            // Blank counts parse as 0. Any non-blank value that is not an integer sets the error
            // and returns before the compartments are emptied, so they keep their earlier
            // contents.
            if (!TryParseCount(FLT.NumberOfMales, out males) || !TryParseCount(FLT.NumberOfFemales, out females) ||
                !TryParseCount(FLT.NumberOfChildren, out children) || !TryParseCount(FLT.NumberOfInfants, out infants) ||
                !TryParseCount(FLT.TotalPAX, out total))
            {
                errorResult.ErrorOccurred = true;
                return;
            }

            // Emptied before every branch so earlier passengers are not added to the new ones.
            paxCompartments.EmptyPaxCompartments();
            // A recalculation request wins only when its count is positive; a count of 0 falls
            // through to the file's values.
            if (recalcFlight != null && recalcFlight.Pax > 0)
            {
                total = recalcFlight.Pax;
                paxCompartments.SetPax(total, PaxTypes.Adult, true);
            }
            else if (males + females + children + infants > 0)
            {
                // Example: 80 males, 70 females, 5 children and 2 infants give a total of 157,
                // which replaces the file's TotalPAX.
                paxCompartments.ChangePaxCompartmentsToStandardLoad(true);
                paxCompartments.AddPax(males, PaxTypes.Male);
                paxCompartments.AddPax(females, PaxTypes.Female);
                paxCompartments.AddPax(children, PaxTypes.Child);
                paxCompartments.AddPax(infants, PaxTypes.Infant);
                total = males + females + children + infants;
            }
            else
            {
                // All four typed counts are 0 here, so TotalPAX is seated as adults. A blank
                // TotalPAX gives 0.
                paxCompartments.SetPax(total, PaxTypes.Adult, true);
            }

            flightSpec.TotalPax = total;
        }

        /// <summary>
        /// Whitespace or an empty string returns true with 0. Otherwise the trimmed text must parse
        /// as an int.
        /// </summary>
        private static bool TryParseCount(string value, out int count)
        {
            count = 0;
            return string.IsNullOrWhiteSpace(value) || int.TryParse(value.Trim(), out count);
        }

        /// <summary>
        /// CARGODISTR holds one cargo mass per cargo compartment, in compartment order, separated
        /// by spaces, in the given unit.
        /// </summary>
        private void InitializeDistributedCargoLuggage(FLTFile FLT, EFlightSpecification flightSpec, IMassUnit unit, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            // Unlike the crew and passenger loaders, a missing or differently typed cargo list
            // sets the error.
            var cargoCompartments = flightSpec.AircraftState?.Structure?.CargoCompartmentList as ECargoCompartmentList;
            if (cargoCompartments == null)
            {
                errorResult.ErrorOccurred = true;
                return;
            }

            // RemoveEmptyEntries makes runs of spaces count as a single separator. Only the space
            // character splits entries.
            string[] masses = FLT.CargoMassDistr.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            // Cargo and luggage are cleared first, so a compartment with no matching entry ends up
            // empty. Example: with three compartments, "500 300" gives 500 and 300 to the first
            // two and leaves the third empty. Entries beyond the compartment count are ignored.
            cargoCompartments.RemoveAllCargo();
            cargoCompartments.RemoveAllLuggage();
            int index = 0;
            foreach (ECargoCompartment compartment in cargoCompartments)
            {
                if (index >= masses.Length)
                {
                    break;
                }
                double mass;
                // If an entry fails to parse, the method returns at once. Compartments before it
                // keep their new mass, and the rest stay cleared.
                if (!parsePPSDouble(masses[index++], out mass))
                {
                    errorResult.ErrorOccurred = true;
                    return;
                }
                compartment.CargoWeight = ASMass.Create(mass, unit);
            }
        }

        /// <summary>
        /// The manager is looked up through the instance for m_user on each call.
        /// </summary>
        private IEDefaultAircraftConfiguration GetDefaultAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetDefaultAircraftConfiguration(flightSpec);

        /// <summary>
        /// The aircraft configuration that the standard configuration names (id 0: none).
        /// </summary>
        private EAircraftStructureProfile GetAircraftConfigurationFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
        {
            IEDefaultAircraftConfiguration standardAcConfig = GetDefaultAircraftConfiguration(flightSpec);
            // A configuration id of 0 means no configuration is named, so it is treated the same
            // as having no standard configuration.
            if (standardAcConfig == null || standardAcConfig.AircraftConfigurationId == 0)
            {
                return null;
            }
            // Returns null when the aircraft type is not an EAircraftType or when no configuration
            // has the matching id.
            return (flightSpec.Aircraft.Type as EAircraftType)?.ConfigurationList.FirstOrDefault(a => a.Id == standardAcConfig.AircraftConfigurationId);
        }

        /// <summary>
        /// Unlike the getters below, this one takes the standard configuration as a parameter.
        /// </summary>
        private IEAircraftCruiseProfile GetStandardCruiseProfileFromStandardAircraftConfiguration(EFlightSpecification flightSpec, IEDefaultAircraftConfiguration standardACConfiguration)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardCruiseProfile(flightSpec, standardACConfiguration);

        /// <summary>
        /// The getters from here to the end pass m_StandardACConfiguration to the manager.
        /// </summary>
        private ASMass GetStandardCargoFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardCargo(flightSpec, m_StandardACConfiguration);

        private ASMass GetStandardPayloadFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardPayload(flightSpec, m_StandardACConfiguration);

        private ASMass GetStandardMTOMFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardMTOM(flightSpec, m_StandardACConfiguration);

        private ASMass GetStandardMLMFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardMLM(flightSpec, m_StandardACConfiguration);

        private string GetStandardRouteToDestinationFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
            => ASConfiguration.EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardRouteToDestination(flightSpec, m_StandardACConfiguration);
    }
}
