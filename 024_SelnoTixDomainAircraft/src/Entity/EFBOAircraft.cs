using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Aircraft.Entity
{
    /// <summary>
    /// Virtual aircraft whose type holds one cruise profile and one structure configuration, both
    /// built in Initialize.
    /// </summary>
    public class EFBOAircraft : EAircraft
    {
        public EFBOAircraft():
            base()
        {
            Initialize();
        }

        /// <summary>
        /// Initialize Aircraft with reasonable values meaning Performance is virtual and not
        /// extops for all ISA dereviations, all weight limitations for configuration are infinite, etc.
        /// </summary>
        private void Initialize()
        {
            // no extops support.
            ATCInfo = new EAircraftATCInfo();
            Type.MaxFlightLevel = new ASFeetFlightLevel(999);
            // Type must be an EAircraftType. Otherwise realType is null and the Add calls below
            // throw NullReferenceException.
            EAircraftType realType = GetRealType();
            // we consider this unit to be freedom unites, hence 
            // we give it a pound unit.
            Type.WeightUnit = new Pound();
            
            // configure performance profile
            EFBOCruiseProfile profile = new EFBOCruiseProfile();
            // TrueAirSpeed reads CruiseProfileList.First(), so this profile must stay the first
            // entry.
            realType.CruiseProfileList.Add(profile);
            
            // configure structure
            EStructureSpecification structureSpecification = new EStructureSpecification();

            
            // no limitations.

            structureSpecification.CrewCompartmentSpecifications = new System.Collections.Generic.List<ECrewCompartmentSpecification>();

            ECrewCompartmentSpecification compartmentSpecification = new ECrewCompartmentSpecification();
            // A captain is the only crew role defined.
            compartmentSpecification.CrewRoles.Add(new SelnoTix.Domain.Crew.ECrewRole() { Type = CrewType.Pilot });
            structureSpecification.CrewCompartmentSpecifications.Add(compartmentSpecification);
                

            

            // int.MaxValue seats, so no passenger count can exceed the seat limit.
            EPaxCompartmentSpecification paxSpec = new EPaxCompartmentSpecification()
            {
                NumberOfSeats = int.MaxValue
            };
            structureSpecification.PaxCompartmentSpecifications.Add(paxSpec);

            EAircraftStructureProfile profile1 = new EAircraftStructureProfile();
            profile1.BasicMass = ASMass.Zero;
            profile1.DryArm = ASGenericMeasurement.Create(0.0);


            // A single tank of double.MaxValue kilograms, so any fuel amount fits.
            structureSpecification.FuelTankSpecifications = new List<EFuelTankSpecification>
            {
                new EFuelTankSpecification() { MaxCapacity = ASMass.Create<Kilogram>(double.MaxValue) }
            };

            profile1.WeightParameters = new EStructureWeightParameters()
            {
                Adult = ASMass.Create(),
                Female = ASMass.Create(),
                Infant = ASMass.Create(),
                Male = ASMass.Create(),
                Child = ASMass.Create(),
                StandardLuggage = ASMass.Create(),
                
            };

            profile1.StructureSpecification = structureSpecification;

            // The only configuration, so it is marked default.
            profile1.IsDefault = true;
            realType.ConfigurationList.Add(profile1);
        }
        /// <summary>
        /// Gets 'Type' as EAircraftType.
        /// </summary>
        private EAircraftType GetRealType()
        {
            var ret = Type as EAircraftType;

            return ret;
        }

        /// <summary>
        /// Gets or sets the fixed speed of the virtual cruise profile.
        /// </summary>
        public int TrueAirSpeed 
        { 

            get
            {
                // The cast to int truncates: a FixedSpeed of 250.9 reads as 250.
                return (int)(GetRealType().CruiseProfileList.First() as EFBOCruiseProfile).FixedSpeed;
            }
            set
            {
                (GetRealType().CruiseProfileList.First() as EFBOCruiseProfile).FixedSpeed = value;
            }
        }
    }
}
