/*
 * Collects the crew, fuel tank, passenger and cargo compartment specifications of a structure in
 * four lists. Specifications are added one at a time, or a whole list is replaced through its
 * property. Three methods total the fuel mass, seat count and cargo mass by walking the matching
 * list.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;


namespace SelnoTix.Domain.Aircraft
{
  
    public class EStructureSpecification
    {
        private List<ECrewCompartmentSpecification> crewCompartmentwSpecifications;
        private List<EFuelTankSpecification> fuelTankSpecifications;
        private List<EPaxCompartmentSpecification> paxCompartmentSpecifications;
        private List<ECargoCompartmentSpecification> cargoCompartmentSpecifications;

        public List<ECrewCompartmentSpecification> CrewCompartmentSpecifications { get => crewCompartmentwSpecifications; set => crewCompartmentwSpecifications = value; }
        public List<EFuelTankSpecification> FuelTankSpecifications { get => fuelTankSpecifications; set => fuelTankSpecifications = value; }
        public List<EPaxCompartmentSpecification> PaxCompartmentSpecifications { get => paxCompartmentSpecifications; set => paxCompartmentSpecifications = value; }
        public List<ECargoCompartmentSpecification> CargoCompartmentSpecifications { get => cargoCompartmentSpecifications; set => cargoCompartmentSpecifications = value; }

        /// <summary>
        /// Creates all four lists empty, so the Add methods and the totals work right after
        /// construction.
        /// </summary>
        public EStructureSpecification()
        {
            fuelTankSpecifications = new List<EFuelTankSpecification>();
            cargoCompartmentSpecifications = new List<ECargoCompartmentSpecification>();
            paxCompartmentSpecifications = new List<EPaxCompartmentSpecification>();
            crewCompartmentwSpecifications = new List<ECrewCompartmentSpecification>();
        }

        /// <summary>
        /// No null or duplicate check is made, so adding the same specification twice counts it
        /// twice in the totals.
        /// </summary>
        public void AddFuelTankSpecification(EFuelTankSpecification fuelSpec)
        {
            fuelTankSpecifications.Add(fuelSpec);
        }
  
        public void AddCargoSpecification(ECargoCompartmentSpecification cargoSpec)
        {
            cargoCompartmentSpecifications.Add(cargoSpec);
        }
        public void AddPaxSpecification(EPaxCompartmentSpecification paxSpec)
        {
            paxCompartmentSpecifications.Add(paxSpec);
        }
        public void AddCrewCompartmentSpecification(ECrewCompartmentSpecification crewSpec)
        {
            crewCompartmentwSpecifications.Add(crewSpec);
        }

        /// <summary>
        /// Starts from ASMass.Create() and adds each tank's MaxCapacity. For example, tanks of 5000
        /// and 3000 give 8000. With no tanks, the result is whatever Create returns.
        /// </summary>
        public ASMass MaximumFuelCapacity()
        {
            ASMass fuelcap = ASMass.Create();
            foreach(EFuelTankSpecification item in fuelTankSpecifications)
            {
                fuelcap = fuelcap + item.MaxCapacity;
            }
            return fuelcap;
        }
        /// <summary>
        /// Adds NumberOfSeats over every passenger compartment. For example, compartments of 12 and
        /// 150 seats give 162. With no compartments, the result is 0.
        /// </summary>
        public int MaximumPaxCapacity()
        {
            int paxCap = 0;
            foreach (EPaxCompartmentSpecification item in paxCompartmentSpecifications)
            {
                paxCap += item.NumberOfSeats;
            }
            return paxCap;
        }
        /// <summary>
        /// Adds MaxCargoWeight over every cargo compartment, starting from ASMass.Create() in the
        /// same way as the fuel total.
        /// </summary>
        public ASMass MaximumCargoCapacity()
        {
            ASMass result = ASMass.Create();
            foreach (ECargoCompartmentSpecification item in cargoCompartmentSpecifications)
            {
                result += item.MaxCargoWeight;
            }
            return result;
        }

    }
}
