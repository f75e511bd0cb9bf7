/*
 * Parses comma-separated overflight cost text into an EOverFlightCostCollection. The fourth header
 * column gives the currency, which must be EUR or USD. Each later row supplies a FIR identifier in
 * column 0, a distance in nautical miles in column 2 and a cost in column 3. FIRs are looked up in
 * the navigation data loaded when the parser is built. Rows that cannot be used are logged and
 * skipped. False is returned for too few lines, a bad header, an unknown currency or any
 * exception.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.Mediator.Parsers
{
    public class MOverflightCostsParser
    {
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MOverflightCostsParser));
        private readonly NavigationManager navManager;

        public MOverflightCostsParser()
        {
            // Navigation data is fetched once for the construction time, so every later parse uses
            // that snapshot of airspaces.
            navManager = NavigationDataManagerAccessor.Instance(DateTime.UtcNow, true);
        }
        
        public bool ParseOverflightCosts(string content, ref EOverFlightCostCollection costs)
        {
            try
            {
                // Splits only on Environment.NewLine, so text with other line endings stays one
                // line and is rejected below.
                var lines = content.Split(new[] {Environment.NewLine}, StringSplitOptions.None);
                // At least a header and one more line are required.
                if (lines.Count()>1)
                {
                    var headerLine = lines[0].Split(',');
                    if (headerLine.Count() > 3)
                    {
                        // Quotes are trimmed, so a header like `a,b,c,"USD"` yields USD and prices
                        // every row in dollars.
                        var currencyString = headerLine[3].Trim('"');
                        ICurrencyUnit currency;
                        if (currencyString == "EUR")
                        {
                            currency = new Euro();
                        } else if (currencyString == "USD")
                        {
                            currency = new Dollar();
                        }
                        else
                        {
                            m_log.WarningFormat("Unsupported currency type in overflight costs file. Currency was {0}", currencyString);
                            return false;
                        }
                        
                        // The caller's collection is replaced only after the header is accepted,
                        // so an early false leaves it untouched.
                        costs= new EOverFlightCostCollection();

                        // IndexOf returns the first line equal to the last line's text, which can
                        // be earlier when that text repeats, as with several blank lines.
                        var lastLineIndex = Array.IndexOf(lines, lines.Last());
                        
                        foreach (var line in lines.Skip(1))
                        {
                            var lineValues = line.Split(',');
                            if (lineValues.Count() > 3)
                            {
                                var firIdentifier = lineValues[0].Trim('"');

                                var distance = lineValues[2];
                                var cost = lineValues[3];
                                var fir = GetFir(firIdentifier);
                                if (fir!=null)
                                {

                                    // Both values must parse with the current culture, or the row
                                    // is logged and dropped.
                                    if (double.TryParse(distance, out var distanceValue) && double.TryParse(cost, out var costValue))
                                    {
                                        var overflightCost = new EOverFlightCost
                                        {
                                            Cost = new ASMoney(costValue, currency),
                                            DistanceInFir = ASLength.Create<NauticalMile>(distanceValue),
                                            Fir = fir
                                        };
                                        costs.Add(overflightCost);
                                    }
                                    else
                                    {
                                        m_log.WarningFormat("Unable to parse overflight costs values. Distance was: {0}, cost was {1}", distance,
                                            line);
                                    }
                                }
                                else
                                {
                                    m_log.WarningFormat("Unable to find FIR {0}", firIdentifier);
                                }
                            }
                            else if(Array.IndexOf(lines, line) < lastLineIndex || lastLineIndex == 1)
                            {
                                // The last line seems to be either empty whitespace or actually a line only containing the text that is supposed to be in the footer
                                // Since we can't determine if we were supposed to read a footer, we don't want to treat this as a parsing failure but instead just empty data
                                m_log.WarningFormat("Unable to parse overflight costs line. Line was: '{0}'", line);
                            }
                        }
                        
                        // True even when no row produced a cost.
                        return true;
                    }

                    m_log.WarningFormat("Unable to parse overflight costs - invalid header line. Line was: '{0}'", headerLine);
                    return false;
                }
                m_log.WarningFormat("Unable to parse overflight costs - Only 1 or fewer lines detected");
                return false;
            }
            catch (Exception e)
            {
                // An exception after the collection was created leaves costs holding the rows
                // added so far while false is returned.
                m_log.Warning("Unknown exception occured during overlight cost parsing!", e);
                return false;
            }
        }

        private IEAirspace GetFir(string firIdentifier)
        {
            // Case-sensitive exact match on the identifier, scanning all airspaces for each row;
            // null when none matches.
            return navManager.Repository.Airspaces.FirstOrDefault(a => a.AirspaceIdentifier == firIdentifier);
        }
        
       
    }
}
