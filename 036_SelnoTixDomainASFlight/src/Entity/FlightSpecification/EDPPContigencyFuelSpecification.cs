/*
 * Builds a contingency fuel specification that adds a percentage toward a DPP alternate to the
 * base contingency strategy. The base class parser reads the strategy string, and the second
 * string is read by keeping only its digits. The result is typed as the base class, so callers
 * must cast to read ContigencyPercentageToDPPAlternate.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using System.Text.RegularExpressions;

    using SelnoTix.Utility.ASUnits.ASMass;

    public class EDPPContigencyFuelSpecification : EContingencyFuelSpecification
    {
        public static bool TryParse(string contigencyStrategy, string contingencyToDPPAlternate, IMassUnit defaultUnit, out EContingencyFuelSpecification spec)
        {
            spec = null;

            bool includeTimeInEnduranceCalc = true;
            bool includeAlternate = false;
            int contingencyMinimum = 0;
            int contingencyPercentage = 0;
            int contingencyPercentageToDPPAlternate;

            // Because && short-circuits, the second string is read only after the strategy parses.
            // Every non-digit is stripped before parsing, so "P15%" gives 15 and "1a2" gives 12,
            // while a string with no digits becomes empty and fails.
            if (EContingencyFuelSpecification.TryParseParamters(contigencyStrategy, out contingencyPercentage, out contingencyMinimum, out includeTimeInEnduranceCalc, out includeAlternate) &&
                int.TryParse(Regex.Replace(contingencyToDPPAlternate, "[^0-9]", ""), out contingencyPercentageToDPPAlternate))
            {
                spec = new EDPPContigencyFuelSpecification
                {
                    ContigencyPercentage = contingencyPercentage,
                    IncludeContigencencyToAlternates = includeAlternate,
                    IncludeContigencyFuelInEndurance = includeTimeInEnduranceCalc,
                    ContingencyFuelIsFixed = false,
                    ContingencyMinutesIsLesser = false,
                    MinimumContingencyFuel = ASMass.Create(contingencyMinimum, defaultUnit),
                    ContigencyPercentageToDPPAlternate = contingencyPercentageToDPPAlternate
                };

                return true;
            }

            return false;
        }

        public int ContigencyPercentageToDPPAlternate { get; set; }
    }
}
