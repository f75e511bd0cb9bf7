namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using System.Linq;

    using SelnoTix.Utility.ASUnits.ASMass;

    /// <summary>
    /// Contingency fuel settings, built from strategy codes such as "10TAM1000" and their separate
    /// parts.
    /// </summary>
    public class EContingencyFuelSpecification
    {
        /// <summary>
        ///     Also include the time portion in <see cref="EDefaultContingencySetting.AddContingencyTimeInEnduranceCalc" />.
        /// </summary>
        public bool IncludeContigencencyToAlternates { get; set; }

        /// <summary>
        ///     Also include the fuel portion in <see cref="EDefaultContingencySetting.AlternateContingencyInRouteCalc" />.
        /// </summary>
        public bool IncludeContigencyFuelInEndurance { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether the contingency is calculated from current alternate numeric string.
        ///     if set to <c>true</c> the alternate strategy is set to fixed fuel.
        /// </summary>
        public bool ContingencyFuelIsFixed { get; set; }

        /// <summary>
        ///     Gets or sets minimum contingency fuel. This is only used in the calculation of the
        ///     <see cref="ContigencyPercentage" />
        ///     only.
        /// </summary>
        public ASMass MinimumContingencyFuel { get; set; }

        /// <summary>
        /// Percentage value for calculating the contingency. Weither this value is specified depends on the underlaying data source.
        /// <para>Use <see cref="MinimumContingencyFuel"/> in addition the <see cref="ContigencyPercentage"/> to specify a fuel value.</para>
        /// </summary>
        public int ContigencyPercentage { get; set; }

        /// <summary>
        ///     Gets or sets contingency time in minutes.
        ///     <para>Use <see cref="MinimumContingencyFuel"/> in addition the <see cref="ContigencyMinutes"/> to specify a fuel value.</para>
        /// </summary>
        /// <seealso cref="ContingencyMinutesIsLesser" />
        /// <seealso cref="IncludeContigencencyToAlternates" />
        /// <seealso cref="IncludeContigencyFuelInEndurance" />
        public int ContigencyMinutes { get; set; }

        /// <summary>
        ///     Determines whether the <see cref="ContigencyMinutes" /> is lesser to the minium time.
        ///     Default is false.
        /// </summary>
        public bool ContingencyMinutesIsLesser { get; set; }

        /// <summary>
        /// Parses the argument to a new instance of the class. 
        /// Note! this method only parses up to the first '-' character. the '-' and character is ignored. Since this is belived to be redundant.
        /// </summary>
        /// <param name="contingencyStrategy">Contingency strategy string.</param>
        /// <param name="defaultUnit">The default unit.</param>
        /// <param name="spec">The spec.</param>
        /// <returns>True if the operaction suceeded.</returns>
        public static bool TryParse(string contingencyStrategy, IMassUnit defaultUnit, out EContingencyFuelSpecification spec)
        {
            // spec stays null whenever the method returns false.
            spec = null;

            bool includeTimeInEnduranceCalc = true;
            bool includeAlternate = false;
            int contingencyMinimum = 0;
            int contingencyPercentage = 0;

            // Example: "10TAM1000" gives percentage 10, time excluded, alternate included and
            // minimum 1000. Without an M part the minimum stays 0.
            if (EContingencyFuelSpecification.TryParseParamters(contingencyStrategy, out contingencyPercentage, out contingencyMinimum, out includeTimeInEnduranceCalc, out includeAlternate))
            {
                // Parsed strategies are always percentage-based, so the fuel is never marked fixed
                // here. The minimum is created in defaultUnit.
                spec = new EContingencyFuelSpecification
                {
                    ContigencyPercentage = contingencyPercentage,
                    IncludeContigencencyToAlternates = includeAlternate,
                    IncludeContigencyFuelInEndurance = includeTimeInEnduranceCalc,
                    ContingencyFuelIsFixed = false,
                    MinimumContingencyFuel = ASMass.Create(contingencyMinimum, defaultUnit)
                };

                return true;
            }

            return false;
        }

        /// <summary>
        /// Parses the parameters. Conforming to the following format string:
        /// Ex: 10TAM1000 
        /// where:
        /// 10 = the percentage
        /// T = Include for time is false. Default is true;
        /// A = include alternate in endurance calculation. Default is false.
        /// M1000 = find the fuel, from whole 1000. Using the value of percentage to calculate the fuel.
        /// </summary>
        /// <param name="contingencyStrategy">The cont strategy.</param>
        /// <param name="contPercent">The cont percent.</param>
        /// <param name="minContigencyFuel">The min cont fuel.</param>
        /// <param name="includeTime">if set to <c>true</c> include time.</param>
        /// <param name="includeAlternate">if set to <c>true</c> includ alternate.</param>
        /// <returns>true if the arguments could be parsed.</returns>
        protected static bool TryParseParamters(string contingencyStrategy, out int contPercent, out int minContigencyFuel, out bool includeTime, out bool includeAlternate)
        {
            contPercent = 0;
            minContigencyFuel = 0;
            includeTime = true;
            includeAlternate = false;

            // A null, empty or whitespace-only string fails.
            if (string.IsNullOrWhiteSpace(contingencyStrategy) || contingencyStrategy.Length == 0)
            {
                return false;
            }

            // The string must start with the percentage digits. "TA10" fails.
            if (!char.IsNumber(contingencyStrategy.First()))
            {
                return false;
            }

            int i = 0;
            // i stops at the first non-digit, or at the end for a string of digits only. For
            // example, "10TA" stops at 2.
            for (; i < contingencyStrategy.Length; i++)
            {
                if (!char.IsNumber(contingencyStrategy[i]))
                {
                    break;
                }
            }

            var contPercentStr = contingencyStrategy.Substring(0, i);
            // int.Parse throws OverflowException when the digit run exceeds int.MaxValue. It does
            // not return false.
            contPercent = int.Parse(contPercentStr);

            // The flags are case-sensitive and are searched over the whole string, not only next
            // to the percentage.
            if (contingencyStrategy.Contains("T"))
            {
                includeTime = false;
            }

            if (contingencyStrategy.Contains("A"))
            {
                includeAlternate = true;
            }

            if (contingencyStrategy.Contains("M"))
            {
                // Everything after the last M must be an integer. "10M" and "10M1000X" both fail.
                int start = contingencyStrategy.LastIndexOf('M') + 1;
                if (!int.TryParse(contingencyStrategy.Substring(start), out minContigencyFuel))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Parses the string view of the first part of the AlternateContingency strings
        /// ex: 10TAM1000
        /// In this case only the 10TAM part is parsed.
        /// </summary>
        /// <param name="percentagePart">The percentage part.</param>
        /// <param name="contPercent">The cont percent.</param>
        /// <param name="includeTime">if set to <c>true</c> include time.</param>
        /// <param name="includeAlternate">if set to <c>true</c> includ alternate.</param>
        /// <returns>true if the string could be parsed.</returns>
        public static bool TryParseContPercentagePart(string percentagePart, out int contPercent, out bool includeTime, out bool includeAlternate)
        {
            // On failure the outputs keep these defaults: 0, time included and alternate excluded.
            contPercent = 0;
            includeTime = true;
            includeAlternate = false;

            // Null, empty and whitespace-only input returns false.
            if (string.IsNullOrWhiteSpace(percentagePart) || percentagePart.Length == 0)
            {
                return false;
            }

            // A leading non-digit fails, for example "TA10".
            if (!char.IsNumber(percentagePart.First()))
            {
                return false;
            }

            int i = 0;
            for (; i < percentagePart.Length; i++)
            {
                if (!char.IsNumber(percentagePart[i])) // Find the chars making up the value of contPercent
                {
                    break;
                }
            }

            var contPercentStr = percentagePart.Substring(0, i);
            // Example: "10TA" gives 10. int.Parse throws rather than returning false when the
            // digit run overflows an int.
            contPercent = int.Parse(contPercentStr);

            // Flags are case-sensitive and matched anywhere in the part.
            if (percentagePart.Contains("T"))
            {
                includeTime = false;
            }

            if (percentagePart.Contains("A"))
            {
                includeAlternate = true;
            }

            return true; // We have succesfully been able to parse the value.
        }

        /// <summary>
        /// Parses the string view of the second part of the AlternateContingency strings
        /// ex: 10TAM1000
        /// In this case only the M1000 part is parsed.
        /// if the string has no M in it then it will be interpreted as if it were written F.
        /// </summary>
        /// <param name="fuelPart">The fuel part.</param>
        /// <param name="contingencyFuel">The contingency fuel.</param>
        /// <param name="fuelIsFixed">if set to <c>true</c> [fuel is fixed].</param>
        /// <returns>true if the string could be parsed.</returns>
        public static bool TryParseContFuelPart(string fuelPart, out int contingencyFuel, out bool fuelIsFixed)
        {
            // fuelIsFixed starts true, so input without an M means fixed fuel.
            contingencyFuel = 0;
            fuelIsFixed = true;

            if (string.IsNullOrWhiteSpace(fuelPart) || fuelPart.Length == 0)
            {
                return false;
            }

            // Example: "M1000" gives 1000 and not fixed. "1000" gives 1000 and fixed.
            if (fuelPart.Contains("M"))
            {
                fuelIsFixed = false;
                int start = fuelPart.LastIndexOf('M') + 1;
                // The text after the last M must be only an integer. "M" alone fails.
                if (!int.TryParse(fuelPart.Substring(start), out contingencyFuel))
                {
                    return false;
                }
            }
            else
            {
                // Without an M the whole part must parse as an integer, so "F1000" fails.
                if (!int.TryParse(fuelPart, out contingencyFuel))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Parses the string view of the minutes part of the AlternateContingency strings 
        /// ex: L15
        /// In this case only the L15 part is parsed.
        /// if the string can not be parsed (for example if it doesn't belong to the format above), then return value will be false.
        /// </summary>
        /// <param name="minutesPart">The minutes part.</param>
        /// <param name="contingencyFuelMinutes">The contingency fuel minutes.</param>
        /// <param name="minutesIsLesser">if set to <c>true</c> [minutes is lesser].</param>
        /// <returns>true if the string could be parsed.</returns>
        public static bool TryParseContMinutesPart(string minutesPart, out int contingencyFuelMinutes, out bool minutesIsLesser)
        {
            // minutesIsLesser is set only when an L is present.
            contingencyFuelMinutes = 0;
            minutesIsLesser = false;

            if (string.IsNullOrWhiteSpace(minutesPart) || minutesPart.Length == 0)
            {
                return false;
            }

            if (minutesPart.Contains("L"))
            {
                // Example: "L15" gives 15 and lesser. "15" gives 15 and not lesser. "L" alone
                // fails.
                minutesIsLesser = true;
                int start = minutesPart.LastIndexOf('L') + 1;
                // Parses only the text after the last L, which must be an integer.
                if (!int.TryParse(minutesPart.Substring(start), out contingencyFuelMinutes))
                {
                    return false;
                }
            }
            else
            {
                // Without an L the whole part must parse as an integer.
                if (!int.TryParse(minutesPart, out contingencyFuelMinutes))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
