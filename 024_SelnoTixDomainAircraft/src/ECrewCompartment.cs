/*
 * Tracks the crew assigned to a compartment and checks each addition against a pluggable validator
 * and the crew roles in the compartment's specification. AddCrew wraps member and role in an ECrew
 * that shares the compartment's transaction controller, and RemoveCrew clears that link. Weight is
 * the sum of the assigned crew's role weights, and free space means fewer crew than roles.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Crew;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;
using YAXLib;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.Aircraft.Ressources;

namespace SelnoTix.Domain.Aircraft
{
	public class ECrewCompartment : ECompartment, IECrewCompartment
	{
		
		protected IECrewValidator crewValidator;
		
		protected List<IECrew> crewList;
		
		public ECrewCompartment(){}

	
		public ECrewCompartment(ECrewCompartmentSpecification eCrewCompartmentSpecification) : base(eCrewCompartmentSpecification)
		{
			crewList = new List<IECrew>();
		}
		
		/// <summary>
		/// Not serialized, so it must be set again after deserialization; AddCrew and
		/// IsCrewMemberAllowed call it without a null check.
		/// </summary>
		[YAXDontSerialize]
		public IECrewValidator CrewValidator
		{
		    set { crewValidator = value; }
			get { return crewValidator; }
		}
		
		public override ASMass calculateWeight()
		{
			ASMass weight = ASMass.Create<Kilogram>(0.0);
			
			// Entries added by AddCrew are ECrew, so the cast holds for them; an empty list yields
			// the 0 kg seed.
			return crewList.Cast<ECrew>()
                .Aggregate(weight, (current, crewPerson) => current + crewPerson.CrewRole.Weight);
		}
		
		public void AddCrew(IECrewRole role, ICrewMember member)
		{
			if (role == null)
			{
				throw new ASCrewException(new ArgumentNullException("role"));
			}
			
			if (member == null)
			{
				throw new ASCrewException(new ArgumentNullException("member"));
			}

			// Checks run in order: null arguments, then the validator, then whether the
			// specification lists the role; the crew entry is created only after all of them pass.
			if (!CrewValidator.IsCrewMemberAllowed(member))
			{
				string error = StringRessource.ERR_CREW_MEMBER_SET_NOT_ALLOWED;
				
				throw new ASAircraftConstraintException(SeverityLevel.Medium, error, null, this);
			}

			if (!GetCrewCompartmentSpecification().CrewRoles.Contains(role))
			{
				string error = string.Format(StringRessource.ERR_CREW_ROLE_NOT_ALLOWED, role);

				throw new ASAircraftConstraintException(SeverityLevel.Medium, error, null, this);
			}
								
			ECrew crew = new ECrew(member, role, null){TransactionController = TransactionController};

			crewList.Add(crew);
		}
		
		public bool IsCrewMemberAllowed(ICrewMember member)
		{
			return CrewValidator.IsCrewMemberAllowed(member);
		}
		
		public int TotalCrew()
		{
			return crewList.Count;
		}
		
		public void RemoveCrew(IECrew crew)
		{
			if (crew is ECrew)
			{
				ECrew crewPerson = (ECrew) crew;

				// Only ECrew instances are handled; the controller link is cleared before removal,
				// even when the entry is not in the list.
				crewPerson.TransactionController = null;

				crewList.Remove(crewPerson);	
			}
		}
		
		public ICollection<IECrew> GetCrew()
		{
			return crewList.AsReadOnly();
		}
		
		public IECrewCompartmentSpecification GetCrewCompartmentSpecification()
		{
			return Specification as ECrewCompartmentSpecification;
		}
		
		public ICollection<IECrewRole> CrewRoles
		{
			// ToList copies the roles, so this returns a snapshot, while GetCrew wraps the live
			// list.
			get { return GetCrewCompartmentSpecification().CrewRoles.ToList().AsReadOnly(); }
		}
		
		public ICollection<IECrew> Crew
		{
			get { return GetCrew(); }
		}
        
		protected override void OnSubjectChanged()
		{
		}

		/// <summary>
		/// Free while fewer crew are assigned than the specification has crew roles.
		/// </summary>
		public override bool HasFreeSpace => TotalCrew() < CrewRoles.Count;
	}
}
