/*
 * Fuel contingency kinds; DefaultContingency is zero, so it is any unset field's value.
 */
namespace SelnoTix.FlightPlanning.Enums
{
    public enum EFuelContingencyType
    {
        DefaultContingency = 0,
        ERA,
        RCF,
    }
}
