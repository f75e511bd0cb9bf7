/*
 * Maps StamDataFplVerCodes and PPSPrinterSettingsCodes enum values to a setting name and a
 * descriptive text through two static string-keyed lookup tables. Both enum types share the same
 * tables because the keys are the member names produced by ToString, not the numeric values. Each
 * public lookup turns the code into its name and returns the table entry when there is one.
 * Otherwise it logs the gap and falls back to the code's own name, so callers get a string back
 * for every code instead of a missing-key failure. The tables are built once, when the type is
 * first used, and are only read after that.
 */
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// All members are static and the class holds no instance state, so the lookups do not depend
    /// on any instance or on the order of calls. The name and description methods read separate
    /// tables and never consult each other.
    /// </summary>
    public class PPSStamDataSettingCodesAndNames
    {
        /// <summary>
        /// Keyed by enum member name, so a StamDataFplVerCodes member and a PPSPrinterSettingsCodes
        /// member with the same name would share one key. The collection initializer calls Add,
        /// which throws ArgumentException on a duplicate key, and that surfaces as a
        /// TypeInitializationException on first use of any member of this class. Keys are matched
        /// case-sensitively by the default string comparer. Printer entries map each name to
        /// itself, so for printer codes the entry changes only whether a miss is logged, not the
        /// returned text. No shown code writes to this table after it is built.
        /// </summary>
        private static readonly Dictionary<string, string> SettingNames = new Dictionary<string, string>{
                                                                                                        {StamDataFplVerCodes.MinusPRFX.ToString(), "NoPrefixOnFlightToCrewBriefing" },
                                                                                                        {StamDataFplVerCodes.SecondALT.ToString(), "PrintStandardAlternatesSideBySide" },
                                                                                                        {StamDataFplVerCodes.TwoStandardALTs.ToString(), "UseTwoStandardAlternates" },
                                                                                                        {StamDataFplVerCodes.ARINC.ToString(), "UploadToARINC_FMS" },
                                                                                                        {StamDataFplVerCodes.DEAF.ToString(), "DisableAdditionalFuel" },
                                                                                                        {StamDataFplVerCodes.DYNC.ToString(), "UseDynamicCostIndex" },
                                                                                                        {StamDataFplVerCodes.DYNA.ToString(), "UseDynamicCostIndex_Airbus" },
                                                                                                        {StamDataFplVerCodes.DYNB.ToString(), "UseDynamicCostIndex_Boeing" },
                                                                                                        {StamDataFplVerCodes.EET.ToString(), "PrintEETOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.EUR.ToString(), "UseEUROAsCurrency" },
                                                                                                        {StamDataFplVerCodes.FXFL.ToString(), "UseFixedFlightlevel" },
                                                                                                        {StamDataFplVerCodes.GDC.ToString(), "UploadToGDC_FMS" },
                                                                                                        {StamDataFplVerCodes.IATA.ToString(), "UseIATACodes" },
                                                                                                        {StamDataFplVerCodes.ITX.ToString(), "ShouldTimeIncludeTaxiTime" },
                                                                                                        {StamDataFplVerCodes.KLBS.ToString(), "ShowFuelValuesInThousandsOfPounds" },
                                                                                                        {StamDataFplVerCodes.LEGT.ToString(), "ShowFuelLegInTonnes" },
                                                                                                        {StamDataFplVerCodes.N1L.ToString(), "DoNotPrintFirstLine" },
                                                                                                        {StamDataFplVerCodes.N3L.ToString(), "UseThreeLinesForNavLog" },
                                                                                                        {StamDataFplVerCodes.NAI.ToString(), "DoNotShowAdditionalInfoOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.NF.ToString(), "DoNotShowFrequencyShowAirportElevation" },
                                                                                                        {StamDataFplVerCodes.NHL.ToString(), "DoNotShowHorisontalLines" },
                                                                                                        {StamDataFplVerCodes.NHL2.ToString(), "DoNotShowTwoHorisontalLines" },
                                                                                                        {StamDataFplVerCodes.NOCCD.ToString(), "DoNotShowClimbCruiseDescentOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.NOLI.ToString(), "DoNotPrintLinesOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.NONAV.ToString(), "DoNotPrintNavLog" },
                                                                                                        {StamDataFplVerCodes.NSH.ToString(), "PerformNewWindShearFactorCalculation" },
                                                                                                        {StamDataFplVerCodes.OH2.ToString(), "UseOpeningHoursPlus2OnEtops" },
                                                                                                        {StamDataFplVerCodes.OPTFL.ToString(), "UseOptimumFlightlevel" },
                                                                                                        {StamDataFplVerCodes.PAC.ToString(), "PrintAdequateCirclesOnMap" },
                                                                                                        {StamDataFplVerCodes.PDA.ToString(), "PrintATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.PDC.ToString(), "PrintEmergencyAirports" },
                                                                                                        {StamDataFplVerCodes.PDL.ToString(), "PrintLatLonList" },
                                                                                                        {StamDataFplVerCodes.PDQ.ToString(), "PrintAdequateList" },
                                                                                                        {StamDataFplVerCodes.PDR.ToString(), "PrintDiversionRoutings" },
                                                                                                        {StamDataFplVerCodes.R2L.ToString(), "ShouldRasterSecondLine" },
                                                                                                        {StamDataFplVerCodes.RCFNAV.ToString(), "PrintRCFNavLog" },
                                                                                                        {StamDataFplVerCodes.RVSM.ToString(), "PrintRVSMCheck" },
                                                                                                        {StamDataFplVerCodes.SADQ.ToString(), "UseAdequateAirportsFromOwnFile" },
                                                                                                        {StamDataFplVerCodes.SATCOMD.ToString(), "UploadToSATCOMD_FMS" },
                                                                                                        {StamDataFplVerCodes.SITA.ToString(), "UploadToSITA_FMS" },
                                                                                                        {StamDataFplVerCodes.SSLS.ToString(), "SSLS" },
                                                                                                        {StamDataFplVerCodes.TBN.ToString(), "UsePaxTBNOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.TCD.ToString(), "PrintTOCAndTODOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.TON.ToString(), "ShowFuelValuesInTonnes" },
                                                                                                        {StamDataFplVerCodes.UNIV.ToString(), "UploadToUniversal_FMS" },
                                                                                                        {StamDataFplVerCodes.XTT.ToString(), "ExtraFuelSetting" },
                                                                                                        {StamDataFplVerCodes.ChangeNominatedFuel.ToString(), "AllowCargoOffload" },
                                                                                                        {StamDataFplVerCodes.CALVELIA.ToString(), "UseCALVELIA" },
                                                                                                        {StamDataFplVerCodes.ERA.ToString(), "UseERA" },
                                                                                                        {StamDataFplVerCodes.FILEAS.ToString(), "UseFILEAS" },
                                                                                                        {StamDataFplVerCodes.TESTCFMU.ToString(), "UseTESTCFMU" },
                                                                                                        {StamDataFplVerCodes.LIVECFMU.ToString(), "UseLIVECFMU" },
                                                                                                        {StamDataFplVerCodes.LSS.ToString(), "UseLongestSIDSTAR" },
                                                                                                        {StamDataFplVerCodes.FSS.ToString(), "UseFullSIDSTAR" },
                                                                                                        {StamDataFplVerCodes.SSA.ToString(), "IncludeSIDSTARInATC" },
                                                                                                        {StamDataFplVerCodes.OPTRT.ToString(), "UseOptimumRoute" },
                                                                                                        {StamDataFplVerCodes.RTA.ToString(), "UseRouteToAlternate" },
                                                                                                        {StamDataFplVerCodes.CALT.ToString(), "UseCompulsaryALT" },
                                                                                                        {StamDataFplVerCodes.NJAR.ToString(), "DoNotUseJAROps" },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters.ToString(), PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines.ToString(), PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterFontSize.ToString(), PPSPrinterSettingsCodes.PortraitPrinterFontSize.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterLeftMargin.ToString(), PPSPrinterSettingsCodes.PortraitPrinterLeftMargin.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters.ToString(), PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines.ToString(), PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterFontSize.ToString(), PPSPrinterSettingsCodes.LandscapePrinterFontSize.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterLeftMargin.ToString(), PPSPrinterSettingsCodes.LandscapePrinterLeftMargin.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters.ToString(), PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines.ToString(), PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterFontSize.ToString(), PPSPrinterSettingsCodes.PriceOfferPrinterFontSize.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin.ToString(), PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin.ToString() }
                                                                                                      };

        /// <summary>
        /// Lists the same keys as SettingNames, in the same order, so a new enum member needs an
        /// entry in both tables. If it is added to only one, the other lookup falls back to the raw
        /// member name and logs its own message. Values are free text returned verbatim, including
        /// entries such as "[Unknown]", and nothing here checks or formats them. The duplicate-key
        /// rule from SettingNames applies here too: a repeated key stops the whole type from
        /// initializing.
        /// </summary>
        private static readonly Dictionary<string, string> SettingDescriptions = new Dictionary<string, string>{
                                                                                                        {StamDataFplVerCodes.MinusPRFX.ToString(), "No prefix on flight to CB" },
                                                                                                        {StamDataFplVerCodes.SecondALT.ToString(), "Print std alternate side by side" },
                                                                                                        {StamDataFplVerCodes.TwoStandardALTs.ToString(), "Use two standard alternates" },
                                                                                                        {StamDataFplVerCodes.ARINC.ToString(), "ARINC FMS Upload" },
                                                                                                        {StamDataFplVerCodes.DEAF.ToString(), "Disable additional fuel" },
                                                                                                        {StamDataFplVerCodes.DYNC.ToString(), "Dynamic cost index" },
                                                                                                        {StamDataFplVerCodes.DYNA.ToString(), "Dynamic cost index Airbus" },
                                                                                                        {StamDataFplVerCodes.DYNB.ToString(), "Dynamic cost index Boeing" },
                                                                                                        {StamDataFplVerCodes.EET.ToString(), "Print EET on ATC flyveplan" },
                                                                                                        {StamDataFplVerCodes.EUR.ToString(), "Currency in EURO - default USD" },
                                                                                                        {StamDataFplVerCodes.FXFL.ToString(), "Fixed flight level" },
                                                                                                        {StamDataFplVerCodes.GDC.ToString(), "GDC upload" },
                                                                                                        {StamDataFplVerCodes.IATA.ToString(), "Crewbriefing flight with IATA codes and not ICAO codes" },
                                                                                                        {StamDataFplVerCodes.ITX.ToString(), "Time includes taxitime" },
                                                                                                        {StamDataFplVerCodes.KLBS.ToString(), "Show fuel values in 1000 of Lbs" },
                                                                                                        {StamDataFplVerCodes.LEGT.ToString(), "Fuel leg in tons" },
                                                                                                        {StamDataFplVerCodes.N1L.ToString(), "No first line" },
                                                                                                        {StamDataFplVerCodes.N3L.ToString(), "3 nav lines" },
                                                                                                        {StamDataFplVerCodes.NAI.ToString(), "No aditional indformatiom on ATC flightplan" },
                                                                                                        {StamDataFplVerCodes.NF.ToString(), "No frequency/shows airport elevation" },
                                                                                                        {StamDataFplVerCodes.NHL.ToString(), "No horisontal lines" },
                                                                                                        {StamDataFplVerCodes.NHL2.ToString(), "No horisontal lines 2" },
                                                                                                        {StamDataFplVerCodes.NOCCD.ToString(), "No climb/cruise/descent on flightlog" },
                                                                                                        {StamDataFplVerCodes.NOLI.ToString(), "No lines on flight log" },
                                                                                                        {StamDataFplVerCodes.NONAV.ToString(), "No nav lines" },
                                                                                                        {StamDataFplVerCodes.NSH.ToString(), "New Wind Shear factor calculation" },
                                                                                                        {StamDataFplVerCodes.OH2.ToString(), "Opening hours+2 on ETOPS" },
                                                                                                        {StamDataFplVerCodes.OPTFL.ToString(), "Optimum flight level" },
                                                                                                        {StamDataFplVerCodes.PAC.ToString(), "Print adequate circle on map" },
                                                                                                        {StamDataFplVerCodes.PDA.ToString(), "Print ATC" },
                                                                                                        {StamDataFplVerCodes.PDC.ToString(), "Print Emergency Airports" },
                                                                                                        {StamDataFplVerCodes.PDL.ToString(), "Print lat/lon list" },
                                                                                                        {StamDataFplVerCodes.PDQ.ToString(), "Print Adequate" },
                                                                                                        {StamDataFplVerCodes.PDR.ToString(), "Print diversion routings" },
                                                                                                        {StamDataFplVerCodes.R2L.ToString(), "Raster 2nd line" },
                                                                                                        {StamDataFplVerCodes.RCFNAV.ToString(), "Print RCF nav" },
                                                                                                        {StamDataFplVerCodes.RVSM.ToString(), "Print RVSM check" },
                                                                                                        {StamDataFplVerCodes.SADQ.ToString(), "Use adequate from own file" },
                                                                                                        {StamDataFplVerCodes.SATCOMD.ToString(), "SATCOM Direct upload" },
                                                                                                        {StamDataFplVerCodes.SITA.ToString(), "SITA upload" },
                                                                                                        {StamDataFplVerCodes.SSLS.ToString(), "[Unknown]" },
                                                                                                        {StamDataFplVerCodes.TBN.ToString(), "Pax TBN on ATC" },
                                                                                                        {StamDataFplVerCodes.TCD.ToString(), "Print TOC and TOD on flightlog" },
                                                                                                        {StamDataFplVerCodes.TON.ToString(), "Show fuel values in TON" },
                                                                                                        {StamDataFplVerCodes.UNIV.ToString(), "SATCOM upload" },
                                                                                                        {StamDataFplVerCodes.XTT.ToString(), "Extra fuel setting" },
                                                                                                        {StamDataFplVerCodes.ChangeNominatedFuel.ToString(), "Allow cargo offload" },
                                                                                                        {StamDataFplVerCodes.CALVELIA.ToString(), "Use CALVELIA (Equivalent Still Air Distance) for route generation" },
                                                                                                        {StamDataFplVerCodes.ERA.ToString(), "Use ERA (Enroute Alternate)" },
                                                                                                        {StamDataFplVerCodes.FILEAS.ToString(), "Use File As" },
                                                                                                        {StamDataFplVerCodes.TESTCFMU.ToString(), "Use TESTCFMU for filing to AMEXSY" },
                                                                                                        {StamDataFplVerCodes.LIVECFMU.ToString(), "Use LIVECFMU  for filing to AMEXSY" },
                                                                                                        {StamDataFplVerCodes.LSS.ToString(), "Use Longest SID/STAR setting (find SID/STAR automatically, but do not show the path on the NAV log)" },
                                                                                                        {StamDataFplVerCodes.FSS.ToString(), "Use Full SID/STAR setting (find SID/STAR automatically, and show the path on the NAV log)" },
                                                                                                        {StamDataFplVerCodes.SSA.ToString(), "Include SID/STAR in ATC route" },
                                                                                                        {StamDataFplVerCodes.OPTRT.ToString(), "Use Optimum Route" },
                                                                                                        {StamDataFplVerCodes.RTA.ToString(), "Use Route To Alternate" },
                                                                                                        {StamDataFplVerCodes.CALT.ToString(), "Use Compulsary ALT" },
                                                                                                        {StamDataFplVerCodes.NJAR.ToString(), "Do not use JAR Ops" },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters.ToString(), "The Page Width (number of characters) when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines.ToString(), "The Page Length (number of lines) when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterFontSize.ToString(), "The Font Size when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.PortraitPrinterLeftMargin.ToString(), "The Left Margin when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters.ToString(), "The Page Width (number of characters) when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines.ToString(), "The Page Length (number of lines) when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterFontSize.ToString(), "The Font Size when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.LandscapePrinterLeftMargin.ToString(), "The Left Margin when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters.ToString(), "The Page Width (number of characters) when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines.ToString(), "The Page Length (number of lines) when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterFontSize.ToString(), "The Font Size when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin.ToString(), "The Left Margin when printing the Price Offer on a printer" },
                                                                                                      };

        /// <summary>
        /// Returns the mapped name for a flight-plan code, e.g. DYNA gives
        /// "UseDynamicCostIndex_Airbus". For an unmapped code the result is the member name itself,
        /// and SSLS maps to "SSLS", so the returned text alone does not show whether a mapping
        /// existed. A value cast from an integer that matches no member goes down the same path:
        /// its ToString is the number, e.g. "99", which is no key, so "99" is logged and returned.
        /// </summary>
        public static string GetSettingName(StamDataFplVerCodes code)
        {
            // ContainsKey guards the indexer, which would throw KeyNotFoundException for an
            // unmapped code; the key string is rebuilt by ToString on each use.
            if (SettingNames.ContainsKey(code.ToString()))
                return SettingNames[code.ToString()];

            // A miss only writes a DebugFormat message, with the member name filled into {0}, and
            // does not stop the lookup. Gaps in the table therefore appear only in that log
            // output. The logger is fetched from ASLogManager on each miss.
            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting name is missing for setting: {0}", code.ToString());

            // Falls back to the enum's own text, so even an unmapped code yields a non-empty
            // string the caller can still show or compare.
            return code.ToString();
        }

        /// <summary>
        /// Overload for printer codes that shares the SettingNames table with the flight-plan
        /// codes. Each printer entry maps a member name to itself, so PortraitPrinterFontSize
        /// returns "PortraitPrinterFontSize" whether it takes the found path or the fallback path.
        /// Removing a printer entry therefore leaves the result the same and only adds a log
        /// message per call.
        /// </summary>
        public static string GetSettingName(PPSPrinterSettingsCodes code)
        {
            // Same guarded two-step lookup as the flight-plan overload: an unmapped printer code
            // takes the logging path instead of raising KeyNotFoundException.
            if (SettingNames.ContainsKey(code.ToString()))
                return SettingNames[code.ToString()];

            // The message names the missing setting by member name only, not by enum type, so in
            // the log a printer miss and a flight-plan miss look alike.
            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting name is missing for setting: {0}", code.ToString());

            // For every printer code listed in SettingNames this is the same text the found path
            // returns.
            return code.ToString();
        }


        /// <summary>
        /// Looks up the descriptive text for a flight-plan code in SettingDescriptions, e.g. FXFL
        /// gives "Fixed flight level". It does not depend on GetSettingName. A code present in one
        /// table and absent from the other gets its mapped value from one method, and its raw name
        /// plus a log message from the other.
        /// </summary>
        public static string GetSettingDescription(StamDataFplVerCodes code)
        {
            // Guard before the indexer; without it an unmapped code would raise
            // KeyNotFoundException instead of reaching the fallback below.
            if (SettingDescriptions.ContainsKey(code.ToString()))
                return SettingDescriptions[code.ToString()];

            // The message says "description" rather than "name", which tells misses in this table
            // apart from misses in SettingNames in the log.
            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting description is missing for setting: {0}", code.ToString());

            // The fallback is the bare member name, e.g. "NJAR", not a sentence, so a caller
            // showing this value sees only the code when the table has no entry for it.
            return code.ToString();
        }

        /// <summary>
        /// Returns descriptive text for printer codes, e.g. LandscapePrinterLeftMargin gives the
        /// sentence about the left margin for landscape Flightlog printing. Unlike the name
        /// entries, these descriptions differ from the member names, so here a missing entry
        /// changes the returned text as well as adding a log message.
        /// </summary>
        public static string GetSettingDescription(PPSPrinterSettingsCodes code)
        {
            // Guarded lookup as in the other overloads; the indexer runs only after ContainsKey
            // has confirmed the key.
            if (SettingDescriptions.ContainsKey(code.ToString()))
                return SettingDescriptions[code.ToString()];

            // The message is the same as for flight-plan codes, so only the member name in {0}
            // shows which enum the miss came from.
            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting description is missing for setting: {0}", code.ToString());

            // For a printer code with no description this returns the member name, e.g.
            // "PriceOfferPrinterFontSize", which is the same text GetSettingName returns for that
            // code.
            return code.ToString();
        }
    }
}
