/*
 * Gathers the crew held in a set of crew compartments. It collects crew across them, places a new
 * member in a compartment by role type and clears them all. It also answers whether a member is
 * already aboard and whether a type still has an open role. Every method walks the compartments in
 * list order, so lookups and placement follow that order.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    public class ECrewCompartmentList : EStructuralItemList<ECrewCompartment>, IECrewCompartmentList, IECrewValidator
    {
        public ECrewCompartmentList()
        {
            
        }

        public List<IECrew> GetCrewByType(CrewType type)
        {
            List<IECrew> retVal = new List<IECrew>();

            foreach (ECrewCompartment compartment in this)
            {
                foreach (ECrew crew in compartment.GetCrew())
                {
                    // The loop casts each entry from GetCrew to ECrew, so every entry must be of
                    // that type.
                    if (crew.CrewRole.Type == type)
                        retVal.Add(crew);
                }
            }
            return retVal;
        }

        public void AddCrewByType(ICrewMember member, CrewType type)
        {
            if (member != null)
            {
                // Fails fast when every compartment is full, before any role is looked at.
                if (!this.Any(c => c.HasFreeSpace))
                {
                    throw new ASCrewException(
                        $"Crewmember of type: {type.ToString()} could not be added. " +
                        $"There is no available space in any of the Crew compartments configured for the aircraft.");
                }

                // Places the member in the first compartment, in list order, that has free space
                // and lists a role of the requested type, using the first such role; the method
                // returns right after.
                foreach (IECrewCompartment compartment in this.Where(c => c.HasFreeSpace))
                {
                    foreach (ECrewRole role in compartment.CrewRoles)
                    {
                        if(role.Type == type)
                        {
                            compartment.AddCrew(role, member);
                            return;
                        }
                    }
                }
            }
            // Reached when the member is null or when no compartment with free space lists a role
            // of that type.
            throw new ASCrewException(
                $"Crewmember of type: {type.ToString()} could not be added. " +
                $"There is no available space in any of the Crew compartments configured for the aircraft " +
                $"or the crewmember is null.");
        }

        public IEnumerable<IECrew> GetAllCrew()
        {
            List<IECrew> retVal = new List<IECrew>();

            foreach (ECrewCompartment compartment in this)
            {
                retVal.AddRange(compartment.GetCrew());
            }

            return retVal;
        }

        public void RemoveAllCrew()
        {
            foreach (ECrewCompartment compartment in this)
            {
                // Removes while enumerating a copy of GetCrew, so the live collection may change.
                foreach (IECrew crew in compartment.GetCrew().ToList())
                {
                    compartment.RemoveCrew(crew);
                }
            }
        }

        /// <summary>
        /// Returns false when the same member, compared by Equals, already sits in any compartment,
        /// so one person is not placed twice. A null member throws.
        /// </summary>
        public bool IsCrewMemberAllowed(ICrewMember crewMember)
        {
            if (crewMember == null)
                throw new ASCrewException(new ArgumentNullException(nameof(crewMember)));

            foreach (ECrewCompartment compartment in this)
            {
                foreach (IECrew crew in compartment.GetCrew())
                {
                    if (((ECrew)crew).CrewMember.Equals(crewMember))
                        return false;
                }
            }
            return true;
        }

        public int NumberOfCrew()
        {
            int retVal = 0;

            foreach (ECrewCompartment compartment in this)
            {
                retVal += compartment.Crew.Count;
            }

            return retVal;
        }

        public List<IECrew> GetCrew()
        {
            List<IECrew> retVal = new List<IECrew>();

            foreach (ECrewCompartment compartment in this)
            {
                retVal.AddRange(compartment.Crew);
            }

            return retVal;
        }

        /// <summary>
        /// Compares roles and occupants of the type within each compartment, not summed across
        /// compartments. A compartment with two roles of the type and one of them filled returns
        /// true; a compartment with all of them filled is skipped.
        /// </summary>
        public bool HasRoomFor(CrewType type)
        {
            foreach (ECrewCompartment compartment in this)
            {
                int numberOfCrewTypeInComp = compartment.CrewRoles.Where(c => c.Type == type).Count();
                int numberOfOccupiedCrewTypeInComp = compartment.Crew.Where(c => c.CrewRole.Type == type).Count();

                if (numberOfCrewTypeInComp > numberOfOccupiedCrewTypeInComp)
                    return true;

            }

            return false;
        }
    }
}
