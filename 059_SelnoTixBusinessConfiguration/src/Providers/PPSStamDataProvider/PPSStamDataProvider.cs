/*
 * Loads a comma-separated file into configuration. Every field of every row is flattened into one
 * list, values are picked out by position, and the result becomes "StamData:<field>" keys through
 * PPSStamDataSettings. Most fields are read at the index equal to their PPSStamDataFields value,
 * with double quotes removed, while positions 57 to 80 are gathered into one country collection
 * value. Reloading and file handling come from PeriodicFileConfigurationProvider, whose ReadData
 * hook this class overrides. A read that finds a null value leaves Data as it was.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Utility.TextFieldParser;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public class PPSStamDataProvider : PeriodicFileConfigurationProvider
    {
        public PPSStamDataProvider(string filePath, System.TimeSpan reloadInterval) : base(filePath, reloadInterval)
        {
        }

        /// <summary>
        /// The whole stream is parsed and mapped before Data is touched, so an exception while
        /// reading or indexing leaves the current Data in place.
        /// </summary>
        protected override void ReadData(Stream stream)
        {
            List<string> stamData = new List<string>();

            // The using disposes the stream that was passed in, so the caller cannot use it after
            // ReadData returns.
            using (stream)
            {
                // The stream is decoded as ASCII, so characters outside that range do not come
                // through unchanged.
                using (TextFieldParser tfp = new TextFieldParser(stream, Encoding.ASCII))
                {
                    tfp.SetDelimiters(",");
                    tfp.HasFieldsEnclosedInQuotes = true;

                    string[] currentRow = null;
                    // Rows are not kept apart: all fields go into one list, so an index counts
                    // across row boundaries; with 60 fields on the first row, the first field of
                    // the second row is index 60.
                    while (!tfp.EndOfData)
                    {
                        currentRow = tfp.ReadFields();
                        stamData.AddRange(new List<string>(currentRow));
                    }
                }
            }

            // The dictionary is built even when values are missing; the null check below decides
            // whether it is published.
            IDictionary<string, string> ppsStamData = GetPPSStamDataDictionary(stamData);

            // If any value is null, the method returns without assigning, so Data keeps whatever
            // it held before this read.
            if (ppsStamData.Any(kvp => kvp.Value == null))
                return;

            Data = ppsStamData;
        }

        /// <summary>
        /// Fills a fresh PPSStamDataSettings from the flat field list and returns its
        /// case-insensitive map of "StamData:"-prefixed keys.
        /// </summary>
        private IDictionary<string, string> GetPPSStamDataDictionary(List<string> stamInfo)
        {
            PPSStamDataSettings ppsSettings = new PPSStamDataSettings();
            AddToSettings(ppsSettings, stamInfo);

            return ppsSettings.GetConfigDictionary();
        }

        /// <summary>
        /// Fields are added one at a time, and the settings dictionary throws on a second Add for
        /// the same field, so each PPSStamDataFields member may appear only once here. An index
        /// past the end of stamInfo makes the List indexer throw ArgumentOutOfRangeException, which
        /// propagates out of ReadData.
        /// </summary>
        private void AddToSettings(PPSStamDataSettings settings, List<string> stamInfo)
        {
            settings.Add(PPSStamDataFields.Value0, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value0));
            settings.Add(PPSStamDataFields.AirportTemperature, GetStringValueFromStamData(stamInfo, PPSStamDataFields.AirportTemperature));
            settings.Add(PPSStamDataFields.AvoidFIR, GetStringValueFromStamData(stamInfo, PPSStamDataFields.AvoidFIR));
            settings.Add(PPSStamDataFields.Value3, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value3));
            settings.Add(PPSStamDataFields.Value4, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value4));
            settings.Add(PPSStamDataFields.WPCStatus, GetStringValueFromStamData(stamInfo, PPSStamDataFields.WPCStatus));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage1Percentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage1Percentage));
            settings.Add(PPSStamDataFields.Value7, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value7));
            settings.Add(PPSStamDataFields.PriceCalcReferenceRequest, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcReferenceRequest));
            settings.Add(PPSStamDataFields.PriceCalcReferenceAirport, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcReferenceAirport));
            settings.Add(PPSStamDataFields.PriceCalcMaxNMFerry, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcMaxNMFerry));
            settings.Add(PPSStamDataFields.PriceCalcDiscountInfo, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcDiscountInfo));
            settings.Add(PPSStamDataFields.PriceCalcDiscountPercentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcDiscountPercentage));
            settings.Add(PPSStamDataFields.PriceCalcPriceInfo, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcPriceInfo));
            settings.Add(PPSStamDataFields.Value14, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value14));
            settings.Add(PPSStamDataFields.Value15, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value15));
            settings.Add(PPSStamDataFields.Value16, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value16));
            settings.Add(PPSStamDataFields.Value17, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value17));
            settings.Add(PPSStamDataFields.Value18, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value18));
            settings.Add(PPSStamDataFields.Value19, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value19));
            settings.Add(PPSStamDataFields.FlightLogTopTextLine1, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogTopTextLine1));
            settings.Add(PPSStamDataFields.FlightLogTopTextLine2, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogTopTextLine2));
            settings.Add(PPSStamDataFields.FlightLogBottomTextLine1, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogBottomTextLine1));
            settings.Add(PPSStamDataFields.FlightLogBottomTextLine2, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogBottomTextLine2));
            settings.Add(PPSStamDataFields.FlightLogBottomTextLine3, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogBottomTextLine3));
            settings.Add(PPSStamDataFields.FlightLogBottomTextLine4, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogBottomTextLine4));
            settings.Add(PPSStamDataFields.PAXWeightBelow12500, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PAXWeightBelow12500));
            settings.Add(PPSStamDataFields.PAXWeightAbove12500, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PAXWeightAbove12500));
            settings.Add(PPSStamDataFields.Value25, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value25));
            settings.Add(PPSStamDataFields.Value26, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value26));
            settings.Add(PPSStamDataFields.Value27, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value27));
            settings.Add(PPSStamDataFields.MaxLevels, GetStringValueFromStamData(stamInfo, PPSStamDataFields.MaxLevels));
            settings.Add(PPSStamDataFields.PriceJetFuelLiter, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceJetFuelLiter));
            settings.Add(PPSStamDataFields.PriceAvGasLiter, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceAvGasLiter));
            settings.Add(PPSStamDataFields.LandingCharges, GetStringValueFromStamData(stamInfo, PPSStamDataFields.LandingCharges));
            settings.Add(PPSStamDataFields.SIDDist, GetStringValueFromStamData(stamInfo, PPSStamDataFields.SIDDist));
            settings.Add(PPSStamDataFields.STARDist, GetStringValueFromStamData(stamInfo, PPSStamDataFields.STARDist));
            settings.Add(PPSStamDataFields.Value34, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value34));
            settings.Add(PPSStamDataFields.PAXFeeForEachTaxiLeg, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PAXFeeForEachTaxiLeg));
            settings.Add(PPSStamDataFields.FlightLogPrintWindATC, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FlightLogPrintWindATC));
            settings.Add(PPSStamDataFields.PriceCalcPriceRoundOff, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcPriceRoundOff));
            settings.Add(PPSStamDataFields.PriceCalcDateType, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcDateType));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage1Distance, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage1Distance));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage2Distance, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage2Distance));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage3Distance, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage3Distance));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage4Distance, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage4Distance));
            settings.Add(PPSStamDataFields.Value44, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value44));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage2Percentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage2Percentage));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage3Percentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage3Percentage));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentage4Percentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentage4Percentage));
            settings.Add(PPSStamDataFields.PriceCalcRoutePercentageAbovePercentage, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRoutePercentageAbovePercentage));
            settings.Add(PPSStamDataFields.PriceCalcRouteAdditionalNM, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRouteAdditionalNM));
            settings.Add(PPSStamDataFields.PriceCalcRouteRoundOff, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcRouteRoundOff));
            settings.Add(PPSStamDataFields.ALT2InfoAsStandard, GetStringValueFromStamData(stamInfo, PPSStamDataFields.ALT2InfoAsStandard));
            settings.Add(PPSStamDataFields.FPLVer, GetStringValueFromStamData(stamInfo, PPSStamDataFields.FPLVer));
            settings.Add(PPSStamDataFields.Value55, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value55));
            settings.Add(PPSStamDataFields.Value56, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value56));
            // Positions 57 through 80 inclusive, 24 entries, go into one collection rather than
            // separate fields: i = 57 fills Countries[0] and i = 80 fills Countries[23]. These
            // entries are copied as read, without the quote removal that
            // GetStringValueFromStamData applies, and the file needs at least 81 fields for index
            // 80 to exist.
            PPSStamDataCountryCollection countryCollection = new PPSStamDataCountryCollection();
            for (int i = 57; i <= 80; i++)
            {
                countryCollection.Countries[i - 57] = stamInfo[i];
            }
            // The whole collection is stored under a single key as the string its ToString
            // produces.
            settings.Add(PPSStamDataFields.PriceCalcCountries, countryCollection.ToString());
            settings.Add(PPSStamDataFields.Value81, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value81));
            settings.Add(PPSStamDataFields.Value82, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value82));
            settings.Add(PPSStamDataFields.Value83, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value83));
            settings.Add(PPSStamDataFields.Value84, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value84));
            settings.Add(PPSStamDataFields.ChartVer, GetStringValueFromStamData(stamInfo, PPSStamDataFields.ChartVer));
            settings.Add(PPSStamDataFields.QBackupDays, GetStringValueFromStamData(stamInfo, PPSStamDataFields.QBackupDays));
            settings.Add(PPSStamDataFields.Value87, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value87));
            settings.Add(PPSStamDataFields.PriceCalcGroundTimePerLeg, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcGroundTimePerLeg));
            settings.Add(PPSStamDataFields.Value89, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value89));
            settings.Add(PPSStamDataFields.PriceCalcGroundTimeInMins, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcGroundTimeInMins));
            settings.Add(PPSStamDataFields.PriceCalcTimeRoundOff, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcTimeRoundOff));
            settings.Add(PPSStamDataFields.PriceCalcCurrencyRateDividedBy, GetStringValueFromStamData(stamInfo, PPSStamDataFields.PriceCalcCurrencyRateDividedBy));
            settings.Add(PPSStamDataFields.Value93, GetStringValueFromStamData(stamInfo, PPSStamDataFields.Value93));
            settings.Add(PPSStamDataFields.ReferenceAirport, GetStringValueFromStamData(stamInfo, PPSStamDataFields.ReferenceAirport));
        }

        /// <summary>
        /// Reads the entry whose list index equals the field's enum integer value and removes every
        /// double quote character, so a stored "ABC" in quotes becomes ABC. A null entry makes
        /// Replace throw NullReferenceException rather than return null.
        /// </summary>
        private string GetStringValueFromStamData(List<string> stamData, PPSStamDataFields field)
        {
            return stamData[(int)field].Replace("\"", "");
        }
    }
}
