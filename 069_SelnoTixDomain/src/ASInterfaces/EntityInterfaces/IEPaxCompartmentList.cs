/*
 * Manages passengers across compartments. It adds or sets counts per passenger type and empties
 * compartments. It can switch to standard load and toggles and refreshes standard luggage. It also
 * reports per-type and total passenger counts, free and total seats, and total passenger weight.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEPaxCompartmentList
    {
        PaxLoadType PaxCompartmentLoadType { get; }

        bool AddPax(int numberOfPax, PaxTypes type);

        /// <summary>
        /// Passengers are transferred by default when switching to standard load.
        /// </summary>
        void ChangePaxCompartmentsToStandardLoad(bool transferPax = true);

        void EmptyPaxCompartments();

        /// <summary>
        /// By default clears existing passengers first, unlike AddPax, which has no such flag.
        /// </summary>
        bool SetPax(int numberOfPax, PaxTypes type, bool clearAll = true);

        int TotalNumberOf(PaxTypes type);

        int TotalNumberOfFreeSeats();

        int TotalNumberOfPax();

        bool StandardLuggageEnabled { get; set; }

        ASMass TotalPaxWeight();

        void UpdateStandardLuggage();

        int TotalNumberOfSeats();
    }
}
