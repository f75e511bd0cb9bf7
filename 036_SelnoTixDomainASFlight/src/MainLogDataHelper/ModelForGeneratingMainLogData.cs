/*
 * Builds the text sections of a main log data output. Each Generate...Section method returns a
 * string array that starts with an @@START marker and ends with the matching @@END marker, with
 * the section content in between. The route analysis section is built from fixed-width "header:
 * value" lines: every Append helper formats its value and passes it through
 * StrToRouteAnalysisLine, the ATC route is wrapped by SplitString, and an overflight cost table is
 * appended at the end. The other sections emit CSV-style rows, and the star code helpers return
 * single values or a dictionary of frequency entries. TextResources is the only type that keeps
 * state, a lazily created ResourceManager.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Airport;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.MainLogDataHelper
{
    /// <summary>
    /// Records how one code was handled while the main log data was generated.
    /// GenerateWorkLogsSection writes each instance as one comma-separated row, in property order
    /// from CodeName to Remark.
    /// </summary>
    public class MainLogDataHelperWorkLog
    {
        ///<summary>
        /// Gets or sets the type of the remark.
        ///</summary>
        ///<value>The type of the remark.</value>
        public EMainLogDataHelperRemarkType RemarkType { get; set; }

        /// <summary>
        /// Gets or sets the name of the code.
        /// </summary>
        /// <value>The name of the code.</value>
        public string CodeName { get; set; }

        /// <summary>
        /// Gets or sets the code occurrences.
        /// </summary>
        /// <value>The code occurrences.</value>
        public int CodeOccurrencesInSource { get; set; }

        /// <summary>
        /// Gets or sets the value of the code defined in MainLog.txt
        /// </summary>
        /// <value>The value of the code defined in MainLog.txt</value>
        public string RawCodeValue { get; set; }

        /// <summary>
        /// Gets or sets the value of the code put into the MainLog.txt file AFTER
        /// further calculation might have been applied.
        /// </summary>
        /// <value>The value of the code put into the MainLog.txt file AFTER
        /// further calculation might have been applied.</value>
        public string FinalizedCodeValue { get; set; }

        /// <summary>
        /// Gets or sets an remark from the generation process in general.
        /// </summary>
        /// <value>The remark.</value>
        public string Remark { get; set; }
    }
    
    /// <summary>
    /// Stateless formatting helpers. Callers combine the returned arrays and strings; no method
    /// here depends on another having been called first.
    /// </summary>
    internal static class MainLogDataSectionBuilder
    {
        /// <summary>
        /// Generates the route analysis section.
        /// </summary>
        /// <param name="flightLog">The flight log.</param>
        /// <param name="flightSpecification">The flight specification.</param>
        /// <returns></returns>
        internal static string[] GenerateRouteAnalysisSection(EFlightLog flightLog, EFlightSpecification flightSpecification)
        {
            // Element 1 is the body and is filled only after every guard has passed, so each early
            // return yields the two markers around an empty string.
            string[] result = new[] { "@@STARTROUTEANAL", string.Empty, "@@ENDROUTEANAL" };

            if (flightSpecification == null || 
                (flightSpecification.FlightRoute == null) || 
                (flightSpecification.Aircraft == null) || 
                (flightSpecification.Aircraft.Type == null))
            {
                return result;
            }

            if (flightLog == null || 
                flightLog.TripPackage == null || 
                flightLog.TripPackage.FuelPackage == null || 
                flightLog.TripPackage.TimePackage == null)
            {
                return result;
            }

            //Workaround for MIL flights. Z = NOFPLAN
            if (flightSpecification.FlightRules == null || (flightLog.ATCFlightLevel == null) && (flightSpecification.FlightRules != null && !flightSpecification.FlightRules.ShortName.Equals("Z")))                                                              
            {
                // This guard leaves the route with no flight level only for rules with short name
                // "Z"; every other path reaching the flight level choice below has a non-null
                // ATCFlightLevel.
                return result;
            }

            // Every mass line uses the aircraft type's weight unit, so MTOM, trip fuel and minimum
            // required fuel are directly comparable.
            var unit = flightSpecification.Aircraft.Type.WeightUnit;
            var stringBuilder = new System.Text.StringBuilder();

            // StrToRouteAnalysisLine already ends each line with a newline, so the extra
            // AppendLine after each airport leaves a blank line between the airport entries.
            AppendAirport("FROM", flightSpecification.DepartureAirport, stringBuilder);
            stringBuilder.AppendLine();
            AppendAirport("TO", flightSpecification.DestinationAirport, stringBuilder);
            stringBuilder.AppendLine();
            AppendAirport("ALT", flightSpecification.ALT1, stringBuilder);
            stringBuilder.AppendLine();
            AppendString("Aircraft", flightSpecification.Aircraft.Type.Model, stringBuilder);
            AppenWind("WIND", flightLog.AverageWindComponent, stringBuilder);
            AppendMass("MTOM", flightSpecification.Aircraft.Type.MaxTakeOffMass, unit, stringBuilder);
            AppendMass("TRIP FUEL", flightLog.TripPackage.FuelPackage.TripFuel, unit, stringBuilder);
            AppendMass("MINREQ FUEL", flightLog.TripPackage.FuelPackage.MinimumRequiredFuel, unit, stringBuilder);
            // "hh\\:mm" prints the hours and minutes components of the TimeSpan, so an airborne
            // time of 2 h 35 min appears as "02:35".
            AppendString("Airborne time", flightLog.TripPackage.TimePackage.DestinationTime.AsTimeSpan().ToString("hh\\:mm"), stringBuilder);
            stringBuilder.AppendLine();

            var flightLevel = string.Empty;
            // When there is no ATC flight level under rules "Z", the planned Flightlevel from the
            // specification is printed; otherwise the ATC level is used, and the guard above
            // ensures it is present.
            if ((flightLog.ATCFlightLevel == null) && (flightSpecification.FlightRules != null && flightSpecification.FlightRules.ShortName.Equals("Z")))
            {
                flightLevel = flightSpecification.Flightlevel.ToString();
            }
            else
            {
                flightLevel = flightLog.ATCFlightLevel.Level.ToString();
            }

            AppendString("FL", flightLevel, stringBuilder);

            //Style cannot appear if each value on the string builder line begins with "\n"
            string resultAtcRouteString = SelnoTix.Business.Logic.Aviation.Route.Parsing.RemoveCRLFFromATCString(flightSpecification.FlightRoute.CalculatedATCRoute);

            // The route has CR/LF removed so that it can be split on spaces into wrapped lines
            // without embedded line breaks.
            AppendAtcRoute("ATC Route", resultAtcRouteString, stringBuilder);

            stringBuilder.AppendLine();
            stringBuilder.AppendLine();

            // AppendOverFlightCost writes nothing, not even the terminal charge or total, when the
            // route has no overflight entries.
            var overflightFlight = flightSpecification.FlightRoute.RouteOverflightCosts;
            var terminalCharge = flightSpecification.FlightRoute.RouteTerminalChargeCost;
            var totalCost = flightSpecification.FlightRoute.RouteTotalFlightCost;
            AppendOverFlightCost(stringBuilder, overflightFlight, terminalCharge, totalCost);
            
            var resultStr = stringBuilder.ToString();
            result[1] = resultStr;

            return result;
        }

        /// <summary>
        /// Writes "iata  icao  name" after the header. Any field that is missing or empty keeps its
        /// placeholder. When Identifier is null, all three placeholders appear ("???  ????  ?"). A
        /// null airport gives an empty value but still writes the header line.
        /// </summary>
        internal static void AppendAirport(string header, IAirport airport, System.Text.StringBuilder sb)
        {
            string iata = "???";
            string icao = "????";
            string name = "?";

            if (airport != null && airport.Identifier != null)
            {
                if (!string.IsNullOrEmpty(airport.IATA))
                {
                    iata = airport.IATA;
                }

                if (!string.IsNullOrEmpty(airport.Identifier))
                {
                    icao = airport.Identifier;
                }

                if (!string.IsNullOrEmpty(airport.Name))
                {
                    name = airport.Name;
                }
            }

            var airportStringRepresentation = airport == null ? string.Empty : $"{iata}  {icao}  {name}";
            sb.Append(StrToRouteAnalysisLine(header, airportStringRepresentation));
        }

        internal static void AppendString(string header, string value, System.Text.StringBuilder sb)
        {
            sb.Append(StrToRouteAnalysisLine(header, value));
        }

        internal static void AppenWind(string header, int wind, System.Text.StringBuilder sb)
        {
            // Negative components are tailwind. For example, -15 gives "15 KTS TAIL", while 0 and
            // positive values are reported as head, e.g. 20 gives "20 KTS HEAD".
            var windCompContrib = wind < 0 ? "KTS TAIL" : "KTS HEAD";
            string windString = $"{Math.Abs(wind)} {windCompContrib}";

            sb.Append(StrToRouteAnalysisLine(header, windString));
        }

        internal static void AppendMass(string header, ASMass mass, IMassUnit unit, System.Text.StringBuilder sb)
        {
            // The converted mass is rounded, cast to int, right-aligned in 7 characters, and
            // followed by a space and the unit abbreviation. For example, 12345.6 becomes "
            // 12346" plus the abbreviation.
            var value = ((int)Math.Round(mass.In(unit, -1))).ToString().PadLeft(7) + " " + unit.Abrevation;
            sb.Append(StrToRouteAnalysisLine(header, value));
        }

        internal static void AppendAtcRoute(string header, string atcRoute, System.Text.StringBuilder sb)
        {
            // The route is split on single spaces and regrouped into chunks of at most 60
            // characters including the leading spaces that SplitString inserts.
            var separateWords = atcRoute.Split(' ');
            var routeSplitted = SplitString(separateWords, 60); //60 characters available for route
            
            // SplitString prefixes every word with a space, so TrimStart removes the leading
            // blank. An empty chunk list still writes the header with an empty value.
            sb.Append(StrToRouteAnalysisLine(header, routeSplitted.Length > 0 ? routeSplitted[0].TrimStart() : string.Empty));

            if (routeSplitted.Length > 1)
            {
                for (int i = 1; i < routeSplitted.Length; i++)
                {
                    // Continuation lines use an empty header and a " " separator. The value then
                    // starts in the same column as on the headed line (14 padded characters, one
                    // separator character, one space).
                    sb.Append(StrToRouteAnalysisLine("", routeSplitted.Length > 0 ? routeSplitted[i].TrimStart() : string.Empty, " "));
                }
            }
        }
        
        internal static void AppendOverFlightCost(System.Text.StringBuilder sb, IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEOverflightCost> overflightFIRs, SelnoTix.Utility.ASUnits.Currency.ASMoney terminalCharges, SelnoTix.Utility.ASUnits.Currency.ASMoney totalCost)
        {
            // A null or empty FIR list skips the whole table and the totals, including the
            // terminal and overall cost lines.
            if (overflightFIRs == null || !overflightFIRs.Any())
                return;

            double total = 0;
            // With an empty separator, table lines start one column earlier than the "header:
            // value" lines, after 14 padding spaces and one space.
            sb.Append(StrToRouteAnalysisLine(string.Empty, "--------------------------------------------------------------", string.Empty));
            sb.AppendLine();
            sb.Append(StrToRouteAnalysisLine(string.Empty, "FIR    COUNTRY                     KM        NM          PRICE ", string.Empty));
            sb.AppendLine();
            foreach (var fir in overflightFIRs)
            {
                // Distance is taken as nautical miles and also shown converted to kilometres, both
                // without a unit suffix.
                var distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create<SelnoTix.Utility.ASUnits.Length.NauticalMile>((double)fir.Distance);
                var distanceNM = distance.ToStringWithoutUnit(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), 0);
                var distanceKM = distance.ToStringWithoutUnit(new SelnoTix.Utility.ASUnits.Length.Kilometer(), 0);
                var firAbbr = fir.FirIcaoCode;
                var country = fir.FirCountryCode + " " + fir.FirCountryName;                
                var price = Math.Round(fir.Cost.BaseValue, 1).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture);
                // Fixed columns are FIR 7, country 20, KM 10, NM 10 and price 15 characters.
                // PadLeft/PadRight never shorten a value, so longer values push the following
                // columns right.
                var text = firAbbr.PadRight(7) + country.PadRight(20) + distanceKM.PadLeft(10) + distanceNM.PadLeft(10) + price.PadLeft(15);

                sb.Append(StrToRouteAnalysisLine(string.Empty, text, string.Empty));
                sb.AppendLine();
                // The total adds the unrounded base values and is rounded only once when printed.
                // For example, two FIRs at 10.04 each show 10.0 and 10.0 but a total of 20.1.
                total += fir.Cost.BaseValue;
            }

            sb.AppendLine();
            sb.Append(StrToRouteAnalysisLine(string.Empty, "--------------------------------------------------------------", string.Empty));
            var totalTextInfo = "Total overflight cost";
            // The amount is padded to 61 minus the label length, so the label, its space and the
            // amount together span 62 characters whenever the amount fits. For "Total overflight
            // cost" (21 characters), the amount is right-aligned in 40.
            var totalResult = totalTextInfo + " " + Math.Round(total, 1).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture).PadLeft(61 - totalTextInfo.Length);
            sb.Append(StrToRouteAnalysisLine(string.Empty, totalResult, string.Empty));

            var terminalTextInfo = "Total terminal cost";
            var terminalResult = terminalTextInfo + " " + Math.Round(terminalCharges.BaseValue, 1).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture).PadLeft(61 - terminalTextInfo.Length);
            sb.Append(StrToRouteAnalysisLine(string.Empty, terminalResult, string.Empty));

            // This label carries the abbreviation of totalCost's unit. All three amounts are
            // printed from BaseValue with one decimal and invariant culture, so the decimal point
            // is always ".".
            var costTextInfo = "Total in " + totalCost.Unit.Abrevation;
            var costResult = costTextInfo + " " + Math.Round(totalCost.BaseValue, 1).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture).PadLeft(61 - costTextInfo.Length);
            sb.Append(StrToRouteAnalysisLine(string.Empty, costResult, string.Empty));
        }

        /// <summary>
        /// Greedy word wrap. Every word is added with a leading space, and a new line starts once
        /// the current line plus the next word would exceed maxLength - 1. For example, with
        /// maxLength 60 a line of 55 characters and a 5-character word gives 60 &gt; 59, so the
        /// word opens the next line.
        /// </summary>
        internal static string[] SplitString(IEnumerable<string> values, int maxLength)
        {
            List<string> lines = new List<string>();
            string currentLine = string.Empty;
            foreach (var value in values)
            {
                // If the very first word already exceeds the limit, the empty currentLine is added
                // as the first entry before that word.
                if ((currentLine + value).Length > maxLength - 1)
                {
                    lines.Add(currentLine);
                    currentLine = string.Empty;
                }

                currentLine += " " + value;
            }
            // An empty input gives an empty array, because the final line is added only when it
            // holds text.
            if (!string.IsNullOrEmpty(currentLine))
            {
                lines.Add(currentLine);
            }
            return lines.ToArray();
        }

        /// <summary>
        /// The header is padded to 14 characters, followed by the separator, a space, the value and
        /// Environment.NewLine. For example, ("FL", "350") gives "FL" plus 12 spaces, then ": 350"
        /// and a newline.
        /// </summary>
        internal static string StrToRouteAnalysisLine(string header, string value, string seperator = ":")
        {
            //apply 14 line spaces.
            var paddedHeader = header.PadRight(14, ' '); 
            return $"{paddedHeader}{seperator} {value}{Environment.NewLine}";
        }

        internal static string[] GenerateOverflightCostFIRSection(EFlightSpecification flightSpec)
        {
            string[] result = new[] { "@@STARTOFCFIR", string.Empty, "@@ENDOFCFIR" };

            // A null specification, route or cost list returns the markers around an empty body.
            if (flightSpec?.FlightRoute?.RouteOverflightCosts == null)
            {
                return result;
            }

            var sbList = new List<string>();
            // The first row names the columns. Each following row quotes the FIR ICAO code, the
            // country name, the distance and the cost.
            sbList.Add("\"ic\",\"FIR\",\"distanceNM\",\"price\"");
            foreach (var overFlightFir in flightSpec.FlightRoute.RouteOverflightCosts)
            {
                // Math.Round with 0 digits uses banker's rounding, so 12.5 becomes 12 and 13.5
                // becomes 14. Values are inserted as they are, with no quoting beyond the
                // surrounding quote characters.
                string text = $"\"{overFlightFir.FirIcaoCode}\",\"{overFlightFir.FirCountryName}\",\"{overFlightFir.Distance}\",\"{Math.Round(overFlightFir.Cost.BaseValue, 0)}\"";
                sbList.Add(text);
            }
            result[1] = string.Join(Environment.NewLine, sbList);

            return result;
        }

        /// <summary>
        /// Writes one comma-separated row per work log, optionally after a header row. The list and
        /// every CodeName must be non-null, because both are dereferenced without checks.
        /// </summary>
        internal static string[] GenerateWorkLogsSection(List<MainLogDataHelperWorkLog> resultWorkLogs, bool createColumnHeaders)
        {
            var seperator = ",";

            string[] result = new[] { "@@STARTWORKLOG", string.Empty, "@@ENDWORKLOG" };

            var sbList = new List<string>();
            if (createColumnHeaders)
            {
                var headerText = "Code" + seperator + "Occurences" + seperator + "Raw Value" + seperator + "Finalized Value" + seperator + "Remark Type" + seperator + "Remark";
                sbList.Add(headerText);
            }
            
            foreach (var entry in resultWorkLogs)
            {
                var codeName = entry.CodeName;
                // Only one kind of replacement is applied. "@@" takes precedence, so "@@X" becomes
                // "atat_X", while "*X" becomes "star_X" only when no "@@" is present.
                if (entry.CodeName.Contains("@@"))
                {
                    codeName = entry.CodeName.Replace("@@", "atat_");
                }
                else if (entry.CodeName.Contains("*"))
                {
                    codeName = entry.CodeName.Replace("*", "star_");
                }

                // Fields are written unquoted, so a comma inside a value or remark adds a column.
                // RemarkType is written as its enum name.
                var text = $"{codeName}{seperator}{entry.CodeOccurrencesInSource}{seperator}{entry.RawCodeValue}{seperator}{entry.FinalizedCodeValue}{seperator}{entry.RemarkType.ToString()}{seperator}{entry.Remark}";
                sbList.Add(text);
            }

            result[1] = string.Join(Environment.NewLine, sbList);

            return result;
        }

        /// <summary>
        /// The signature text is passed through unchanged as the body, since joining a
        /// single-element list returns that element.
        /// </summary>
        internal static string[] GenerateSignatureSection(string resultSignLogs)
        {
            var result = new string[] { "@@STARTSIGNATURE", string.Empty, "@@ENDSIGNATURE" };

            var sbList = new List<string>();
            sbList.Add(resultSignLogs);
            result[1] = string.Join(Environment.NewLine, sbList);

            return result;
        }

        /// <summary>
        /// Returns three elements (start marker, column header, end marker), or four when both
        /// distance and time are non-empty; in that case the quoted data row sits at index 2. For
        /// example, ("400", "120") adds "\"400\",\"120\"".
        /// </summary>
        internal static string[] GenerateAdequateLimitsSection(string distance, string time)
        {
            int length = 3;

            if (!string.IsNullOrEmpty(distance) && !string.IsNullOrEmpty(time))
            {
                length++;
            }

            var result = new string[length];

            result[0] = "@@STARTADEQUATELIMITS";
            result[1] = "\"AdequateSEDist\",\"AdequateSETime\"";

            // When either value is missing, no data row is written, even if the other value is
            // present.
            if (!string.IsNullOrEmpty(distance) && !string.IsNullOrEmpty(time))
            {
                result[2] = $"\"{distance}\",\"{time}\"";
            }

            result[length - 1] = "@@ENDADEQUATELIMITS";

            return result;
        }

        internal static string[] GenerateAdequateMapSection(IEnumerable<IAirport> adequateAirportList)
        {
            int airportCounter = 0;
            // The array holds one row per airport plus the start marker, the column header and the
            // end marker. A null or empty list leaves only those three.
            if (adequateAirportList != null && adequateAirportList.Any())
            {
                airportCounter = adequateAirportList.Count();
            }

            string[] result = new string[airportCounter + 3];

            result[0] = "@@STARTADEQUATEMAP";
            result[1] = "\"ICAOCode\",\"IATACode\",\"Name\",\"Latitude\",\"Longitude\"";

            var currentIndex = 2;
            if (adequateAirportList != null)
            {
                foreach (var airport in adequateAirportList)
                {
                    // Coordinates are formatted in the current culture, and its decimal separator
                    // is then replaced with ".". For example, "47,25" under a comma-decimal
                    // culture becomes "47.25", giving a culture-independent output.
                    var latitude = airport.Position.Latitude.ToString().Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".");
                    var longitude = airport.Position.Longitude.ToString().Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".");

                    result[currentIndex] = $"\"{airport.Identifier}\",\"{airport.IATA}\",\"{airport.Name}\",\"{latitude}\",\"{longitude}\"";

                    currentIndex++;
                }
            }

            // After the loop currentIndex equals airport count + 2, which is the last slot of the
            // array.
            result[currentIndex] = "@@ENDADEQUATEMAP";

            return result;
        }

        /// <summary>
        /// Generates the star code country value.
        /// </summary>
        /// <param name="routeOverflightCosts">The route overflight costs.</param>
        /// <returns></returns>
        internal static string GenerateStarCodeCountryValue(IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEOverflightCost> routeOverflightCosts)
        {
            // A null list gives an empty string. An empty list also ends up as an empty string,
            // because the single empty line is still joined.
            if (routeOverflightCosts == null)
            {
                return string.Empty;
            }

            //Generate List like : [UKMB = Slovenia, UK = United Kingdom]
            List<string> firCountryCombined = routeOverflightCosts.Select(x => x.FirIcaoCode + "=" + x.FirCountryName + " - ").ToList();

            List<string> resultLines = new List<string>();

            var currentLine = string.Empty;

            //Combine to new list where each line is at most 65 characters long.
            foreach (var firStr in firCountryCombined)
            {
                // Each entry has the form "CODE=Name - ". A new line starts when adding the entry
                // would exceed 65 characters. For example, a 60-character line and a 12-character
                // entry give 72, so the entry moves to the next line. A single entry longer than
                // 65 still stays whole on its own line.
                if (currentLine.Length + firStr.Length > 65)
                {
                    resultLines.Add(string.Copy(currentLine));
                    currentLine = string.Empty;
                }

                currentLine = currentLine + firStr;
            }

            //Last element
            resultLines.Add(currentLine);

            // Every line keeps the trailing " - " of its last entry.
            return string.Join(Environment.NewLine, resultLines);
        }

        /// <summary>
        /// Generates the star code FMTR value.
        /// </summary>
        /// <param name="flightSpec">The flight specification.</param>
        /// <param name="flightLog">The flight log.</param>
        /// <returns></returns>
        internal static string GenerateStarCodeFMTRValue(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            // "----" is returned whenever any required piece is missing or the next-leg minimum
            // fuel is not above zero.
            var resultStr = "----";

            // The block is skipped only when the fuel policy is exactly NotDefined. A null
            // FuelPolicy yields null here, which differs from NotDefined, so it proceeds.
            if (flightSpec == null || flightSpec.FuelPolicy?.NextLegFuelPolicy != SelnoTix.Domain.ASInterfaces.Enums.NextLegFuelPolicySettings.NotDefined)
            { 
            
                if (flightSpec?.NextLegSpecification != null)
                {
                    // Next-leg minimum required fuel must be strictly greater than a zero mass; a
                    // zero value keeps "----".
                    if (flightSpec?.NextLegSpecification.NextLegDestMinReqFuel > ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(0))
                    {
                        if (flightLog?.TripPackage?.FuelPackage != null)
                        {
                            // The fuel value is trip fuel plus taxi fuel plus the next leg's
                            // minimum required fuel at its destination.
                            ASMass fmrt = flightLog.TripPackage.FuelPackage.TripFuel + flightLog.TripPackage.FuelPackage.TaxiFuel + flightSpec.NextLegSpecification.NextLegDestMinReqFuel;

                            // Contingency fuel is added only under the WithContingencyFuel policy.
                            // For example, trip 5000, taxi 200 and next-leg 3000 give 8200, or
                            // 8700 with a contingency of 500.
                            if (flightSpec.FuelPolicy?.NextLegFuelPolicy == SelnoTix.Domain.ASInterfaces.Enums.NextLegFuelPolicySettings.WithContingencyFuel)
                            {
                                fmrt = fmrt + flightLog.TripPackage.FuelPackage.ContingencyFuel;
                            }

                            // The sum is converted to the aircraft type's weight unit before being
                            // turned into text, so it matches the unit of the route analysis mass
                            // lines.
                            resultStr = fmrt.In(flightSpec.Aircraft.Type.WeightUnit, 0).ToString();
                        }
                    }
                }

            }

            return resultStr;
        }

        /// <summary>
        /// Generates the star code additional airport info values.
        /// </summary>
        /// <param name="flightSpec">The flight specification.</param>
        /// <returns></returns>
        internal static Dictionary<string, string> GenerateStarCodeAdditionalAirportInfoValues(EFlightSpecification flightSpec)
        {
            var resultDictionary = new Dictionary<string, string>();

            string key = string.Empty;
            string value = string.Empty;

            for (int x = 1; x < 5; x++)
            {
                EAdditionalAirportFrequencyInformation frequencyInformation = null;

                // Airports without an identifier, or without stored information, leave
                // frequencyInformation null. All of their ten entries then become five spaces.
                var icaoCode = GetAirportIdentifier(x, flightSpec);
                if (!string.IsNullOrEmpty(icaoCode))
                {
                    frequencyInformation = (EAdditionalAirportFrequencyInformation)SelnoTix.Domain.Airport.MAdditionalAirportInformationManager.CreateManagerInstance(flightSpec.User)
                                    .GetAdditionalAirportInfoByAirportICAOCode(icaoCode)?.FrequencyInformation;
                }

                for (int y = 1; y < 6; y++)
                {
                    for (int z = 1; z < 3; z++)
                    {
                        value = GetAdditionalInfo(y, z, frequencyInformation);

                        // Keys are unique because each digit comes from a separate bounded loop,
                        // so Add never meets a duplicate within one call.
                        key = $"FI{x}{y}{z}";

                        resultDictionary.Add(key, value);
                    }
                }
            }

            return resultDictionary;
        }

        private static string GetAdditionalInfo(int line, int column, SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAdditionalAirportFrequencyInformation addFreqInfo)
        {
            var resultStr = "     ";

            if (addFreqInfo != null)
            {
                switch (line)
                {
                    case 1:
                        resultStr = GetInfoValue(column, addFreqInfo.Frequency1, addFreqInfo.Text1);
                        break;
                    case 2:
                        resultStr = GetInfoValue(column, addFreqInfo.Frequency2, addFreqInfo.Text2);
                        break;
                    case 3:
                        resultStr = GetInfoValue(column, addFreqInfo.Frequency3, addFreqInfo.Text3);
                        break;
                    case 4:
                        resultStr = GetInfoValue(column, addFreqInfo.Frequency4, addFreqInfo.Text4);
                        break;
                    case 5:
                        resultStr = GetInfoValue(column, addFreqInfo.Frequency5, addFreqInfo.Text5);
                        break;

                }
            }

            return resultStr;
        }

        /// <summary>
        /// Column 1 selects the frequency and any other column selects the text. A null or empty
        /// result is replaced by five spaces, so every cell has content.
        /// </summary>
        private static string GetInfoValue(int column, string frequency, string text)
        {
            var resultVal = text;

            if (column == 1)
            {
                resultVal = frequency;
            }

            if (string.IsNullOrEmpty(resultVal))
            {
                resultVal = "     ";
            }

            return resultVal;
        }

        /// <summary>
        /// Returns null for any type outside 1 to 4, or when the chosen airport is null. The caller
        /// then skips the information lookup.
        /// </summary>
        private static string GetAirportIdentifier(int airportType, EFlightSpecification flightSpec)
        {
            string resultValue = null;

            switch (airportType)
            {
                case 1:
                    // Departure airport
                    resultValue = flightSpec.DepartureAirport?.Identifier;
                    break;
                case 2:
                    // Destinationm airport
                    resultValue = flightSpec.DestinationAirport?.Identifier;
                    break;
                case 3:
                    // ALT1
                    resultValue = flightSpec.ALT1?.Identifier;
                    break;
                case 4:
                    // ALT2
                    resultValue = flightSpec.ALT2?.Identifier;
                    break;
            }

            return resultValue;
        }
    }

    /// <summary>
    /// A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class TextResources {
        
        /// <summary>
        /// Created on the first read of ResourceManager and reused for every later lookup.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Left null unless Culture is set; a null culture makes the lookups fall back to the
        /// thread's UI culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal TextResources() {
        }
        
        /// <summary>
        /// Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The manager is built from the embedded resource named after this class's full
                // name in its own assembly, then cached.
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelnoTix.Domain.ASFlight.MainLogDataHelper.TextResources", typeof(TextResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        /// Overrides the current thread's CurrentUICulture property for all
        /// resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up the localized file name of the main log after PPS8 edits.
        /// </summary>
        internal static string MainLogAfterPPS8EditsFilename {
            get {
                // The key is the property's own name. ResourceManager.GetString returns null when
                // no resource with that key exists.
                return ResourceManager.GetString("MainLogAfterPPS8EditsFilename", resourceCulture);
            }
        }
    }
}
