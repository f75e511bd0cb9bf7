using System.Linq;

namespace SelnoTix.Domain.ASInterfaces.Enums
{
    public enum NextLegFuelPolicySettings
    {
        /// <summary>
        /// NotDefined (0) means no next leg policy is selected.
        /// </summary>
        NotDefined = 0,

        /// <summary>
        /// based on TypeNexLegCondition (=NEXTLEG)
        /// meaning: tripFuel is taken from INT_FMS_FUEL1
        /// meaning: contFuel is taken from INT_FMS_FUEL6
        /// </summary>
        NEXTLEG = 1,

        /// <summary>
        /// -based on TypeNexLegCondition (=NEXTLEGC)
        /// meaning: tripFuel is taken from INT_FMS_FUEL5
        /// meaning: contFuel is taken from from INT_FMS_FUEL6
        /// </summary>
        NEXTLEGC = 2,
        AddExtraFuelForNextLegMinimum = 3,
        AllLoaded = 4,
        Fixed = 5,
        FuelOnBoartd = 6,
        PerHour = 7,
        UseTankeringDependingNextLegMinReqFuel = 8,
        WithContingencyFuel = 9,
        Appropriately,
        TakeoffMissionPlusNextLeg,
        None = NotDefined,
        NotConsidered = NotDefined,
        // FlightPlanning: the fuel view's policy (as the flight data controller's SetFuelPolicy) and a next leg flight's fuel on board
        Carry = Appropriately,
        NextLegFuel = FuelOnBoartd,
    }
}
