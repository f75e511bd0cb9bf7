using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// Static lookup of display names and descriptions for setting codes. Both enums share one key
    /// space, so two tables serve the overloads for StamDataFplVerCodes and PPSPrinterSettingsCodes
    /// alike. Any code without an entry falls back to its enum member name, and a debug line is
    /// logged.
    /// </summary>
    public class PPSStamDataSettingCodesAndNames
    {
        /// <summary>
        /// Keys are enum member names from ToString(), so renaming a member moves its key with it
        /// and the entry still resolves. Each value is the name listed beside that key; it is not
        /// derived from the member name, so edit entries pair by pair. The collection initializer
        /// calls Add, so a duplicate key throws while the static fields are initialised. That
        /// happens on first use of the class and surfaces as a TypeInitializationException, which
        /// makes every lookup fail, not just the duplicated one. Because both enums share this one
        /// dictionary, a member name that exists in both StamDataFplVerCodes and
        /// PPSPrinterSettingsCodes would collide here in the same way.
        /// </summary>
        private static readonly Dictionary<string, string> SettingNames = new Dictionary<string, string>{
                                                                                                        {StamDataFplVerCodes.AllowCargoOffload.ToString(), "NoPrefixOnFlightToCrewBriefing" },
                                                                                                        {StamDataFplVerCodes.AllowOvertakeFuelOnCapt.ToString(), "PrintStandardAlternatesSideBySide" },
                                                                                                        {StamDataFplVerCodes.CapabilityADS_B.ToString(), "UseTwoStandardAlternates" },
                                                                                                        {StamDataFplVerCodes.CapabilityAmexsyCFESPS.ToString(), "UploadToARINC_FMS" },
                                                                                                        {StamDataFplVerCodes.CapabilityDataLink.ToString(), "DisableAdditionalFuel" },
                                                                                                        {StamDataFplVerCodes.CapabilityDME.ToString(), "UseDynamicCostIndex" },
                                                                                                        {StamDataFplVerCodes.CapabilityDoppler.ToString(), "UseDynamicCostIndex_Airbus" },
                                                                                                        {StamDataFplVerCodes.CapabilityETOPS.ToString(), "UseDynamicCostIndex_Boeing" },
                                                                                                        {StamDataFplVerCodes.CapabilityFansADSC.ToString(), "PrintEETOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.CapabilityFM.ToString(), "UseEUROAsCurrency" },
                                                                                                        {StamDataFplVerCodes.CapabilityGBASGLS.ToString(), "UseFixedFlightlevel" },
                                                                                                        {StamDataFplVerCodes.CapabilityGnssBDS.ToString(), "UploadToGDC_FMS" },
                                                                                                        {StamDataFplVerCodes.CapabilityGnssGAL.ToString(), "UseIATACodes" },
                                                                                                        {StamDataFplVerCodes.CapabilityGps.ToString(), "ShouldTimeIncludeTaxiTime" },
                                                                                                        {StamDataFplVerCodes.CapabilityHSVLF.ToString(), "ShowFuelValuesInThousandsOfPounds" },
                                                                                                        {StamDataFplVerCodes.CapabilityILSGLSx.ToString(), "ShowFuelLegInTonnes" },
                                                                                                        {StamDataFplVerCodes.CapabilityILSLSx.ToString(), "DoNotPrintFirstLine" },
                                                                                                        {StamDataFplVerCodes.CapabilityINSAnIRS.ToString(), "UseThreeLinesForNavLog" },
                                                                                                        {StamDataFplVerCodes.CapabilityIridium.ToString(), "DoNotShowAdditionalInfoOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.CapabilityMLSx.ToString(), "DoNotShowFrequencyShowAirportElevation" },
                                                                                                        {StamDataFplVerCodes.CapabilityNAT_HLNAT.ToString(), "DoNotShowHorisontalLines" },
                                                                                                        {StamDataFplVerCodes.CapabilityNatMNAT.ToString(), "DoNotShowTwoHorisontalLines" },
                                                                                                        {StamDataFplVerCodes.CapabilityOLS.ToString(), "DoNotShowClimbCruiseDescentOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNA1.ToString(), "DoNotPrintLinesOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNB1.ToString(), "DoNotPrintNavLog" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNB5.ToString(), "PerformNewWindShearFactorCalculation" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNC1.ToString(), "UseOpeningHoursPlus2OnEtops" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNC4.ToString(), "UseOptimumFlightlevel" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBND1.ToString(), "PrintAdequateCirclesOnMap" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBND6.ToString(), "PrintATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNL1.ToString(), "PrintEmergencyAirports" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNO1.ToString(), "PrintLatLonList" },
                                                                                                        {StamDataFplVerCodes.CapabilityPos.ToString(), "PrintAdequateList" },
                                                                                                        {StamDataFplVerCodes.CapabilityRnav.ToString(), "PrintDiversionRoutings" },
                                                                                                        {StamDataFplVerCodes.CapabilitySAT.ToString(), "ShouldRasterSecondLine" },
                                                                                                        {StamDataFplVerCodes.CapabilitySatcom.ToString(), "PrintRCFNavLog" },
                                                                                                        {StamDataFplVerCodes.CapabilityUAT.ToString(), "PrintRVSMCheck" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfAm.ToString(), "UseAdequateAirportsFromOwnFile" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfC.ToString(), "UploadToSATCOMD_FMS" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfS.ToString(), "UploadToSITA_FMS" },
                                                                                                        {StamDataFplVerCodes.CapabilityVLF.ToString(), "SSLS" },
                                                                                                        {StamDataFplVerCodes.CapabilityVOR.ToString(), "UsePaxTBNOnATCFlightplan" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuel.ToString(), "PrintTOCAndTODOnFlightlog" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuelForCrew.ToString(), "ShowFuelValuesInTonnes" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuelForMaintainance.ToString(), "UploadToUniversal_FMS" },
                                                                                                        {StamDataFplVerCodes.ChangeExTraFuelReason.ToString(), "ExtraFuelSetting" },
                                                                                                        {StamDataFplVerCodes.ChangeNominatedFuel.ToString(), "AllowCargoOffload" },
                                                                                                        {StamDataFplVerCodes.DataAirport.ToString(), "UseCALVELIA" },
                                                                                                        {StamDataFplVerCodes.DataCrew.ToString(), "UseERA" },
                                                                                                        {StamDataFplVerCodes.DataPlan.ToString(), "UseFILEAS" },
                                                                                                        {StamDataFplVerCodes.FileFPLTEST.ToString(), "UseTESTCFMU" },
                                                                                                        {StamDataFplVerCodes.FileFPLTRANSMIT.ToString(), "UseLIVECFMU" },
                                                                                                        {StamDataFplVerCodes.GenerateAirportSIDSTAR_Longest.ToString(), "UseLongestSIDSTAR" },
                                                                                                        {StamDataFplVerCodes.GenerateAirportSIDSTAR_Full.ToString(), "UseFullSIDSTAR" },
                                                                                                        {StamDataFplVerCodes.GenAirportSIDSTARInRouting.ToString(), "IncludeSIDSTARInATC" },
                                                                                                        {StamDataFplVerCodes.GenerateRouteOptimum.ToString(), "UseOptimumRoute" },
                                                                                                        {StamDataFplVerCodes.GenerateRouteToAlternate.ToString(), "UseRouteToAlternate" },
                                                                                                        {StamDataFplVerCodes.UseCompulsaryAlternateAirports.ToString(), "UseCompulsaryALT" },
                                                                                                        {StamDataFplVerCodes.UseJAROPS.ToString(), "DoNotUseJAROps" },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageWidthPortrait.ToString(), PPSPrinterSettingsCodes.OfpPageWidthPortrait.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageLengthPortrait.ToString(), PPSPrinterSettingsCodes.OfpPageLengthPortrait.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpFontSizePortrait.ToString(), PPSPrinterSettingsCodes.OfpFontSizePortrait.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpLeftMarginPortrait.ToString(), PPSPrinterSettingsCodes.OfpLeftMarginPortrait.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageWidthLandscape.ToString(), PPSPrinterSettingsCodes.OfpPageWidthLandscape.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageLengthLandscape.ToString(), PPSPrinterSettingsCodes.OfpPageLengthLandscape.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpFontSizeLandscape.ToString(), PPSPrinterSettingsCodes.OfpFontSizeLandscape.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.OfpLeftMarginLandscape.ToString(), PPSPrinterSettingsCodes.OfpLeftMarginLandscape.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PoPageWidth.ToString(), PPSPrinterSettingsCodes.PoPageWidth.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PoPageLength.ToString(), PPSPrinterSettingsCodes.PoPageLength.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PoFontSize.ToString(), PPSPrinterSettingsCodes.PoFontSize.ToString() },
                                                                                                        {PPSPrinterSettingsCodes.PoLeftMargin.ToString(), PPSPrinterSettingsCodes.PoLeftMargin.ToString() }
                                                                                                      };

        /// <summary>
        /// Keyed exactly like SettingNames, but the two tables are kept separately. A code can have
        /// a name and no description, or the reverse, and each lookup logs its own miss. The same
        /// duplicate-key rule applies: one repeated key breaks the whole class at type
        /// initialisation. The printer entries give free-text descriptions, while their names in
        /// SettingNames are simply the member names.
        /// </summary>
        private static readonly Dictionary<string, string> SettingDescriptions = new Dictionary<string, string>{
                                                                                                        {StamDataFplVerCodes.AllowCargoOffload.ToString(), "No prefix on flight to CB" },
                                                                                                        {StamDataFplVerCodes.AllowOvertakeFuelOnCapt.ToString(), "Print std alternate side by side" },
                                                                                                        {StamDataFplVerCodes.CapabilityADS_B.ToString(), "Use two standard alternates" },
                                                                                                        {StamDataFplVerCodes.CapabilityAmexsyCFESPS.ToString(), "ARINC FMS Upload" },
                                                                                                        {StamDataFplVerCodes.CapabilityDataLink.ToString(), "Disable additional fuel" },
                                                                                                        {StamDataFplVerCodes.CapabilityDME.ToString(), "Dynamic cost index" },
                                                                                                        {StamDataFplVerCodes.CapabilityDoppler.ToString(), "Dynamic cost index Airbus" },
                                                                                                        {StamDataFplVerCodes.CapabilityETOPS.ToString(), "Dynamic cost index Boeing" },
                                                                                                        {StamDataFplVerCodes.CapabilityFansADSC.ToString(), "Print EET on ATC flyveplan" },
                                                                                                        {StamDataFplVerCodes.CapabilityFM.ToString(), "Currency in EURO - default USD" },
                                                                                                        {StamDataFplVerCodes.CapabilityGBASGLS.ToString(), "Fixed flight level" },
                                                                                                        {StamDataFplVerCodes.CapabilityGnssBDS.ToString(), "GDC upload" },
                                                                                                        {StamDataFplVerCodes.CapabilityGnssGAL.ToString(), "Crewbriefing flight with IATA codes and not ICAO codes" },
                                                                                                        {StamDataFplVerCodes.CapabilityGps.ToString(), "Time includes taxitime" },
                                                                                                        {StamDataFplVerCodes.CapabilityHSVLF.ToString(), "Show fuel values in 1000 of Lbs" },
                                                                                                        {StamDataFplVerCodes.CapabilityILSGLSx.ToString(), "Fuel leg in tons" },
                                                                                                        {StamDataFplVerCodes.CapabilityILSLSx.ToString(), "No first line" },
                                                                                                        {StamDataFplVerCodes.CapabilityINSAnIRS.ToString(), "3 nav lines" },
                                                                                                        {StamDataFplVerCodes.CapabilityIridium.ToString(), "No aditional indformatiom on ATC flightplan" },
                                                                                                        {StamDataFplVerCodes.CapabilityMLSx.ToString(), "No frequency/shows airport elevation" },
                                                                                                        {StamDataFplVerCodes.CapabilityNAT_HLNAT.ToString(), "No horisontal lines" },
                                                                                                        {StamDataFplVerCodes.CapabilityNatMNAT.ToString(), "No horisontal lines 2" },
                                                                                                        {StamDataFplVerCodes.CapabilityOLS.ToString(), "No climb/cruise/descent on flightlog" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNA1.ToString(), "No lines on flight log" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNB1.ToString(), "No nav lines" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNB5.ToString(), "New Wind Shear factor calculation" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNC1.ToString(), "Opening hours+2 on ETOPS" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNC4.ToString(), "Optimum flight level" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBND1.ToString(), "Print adequate circle on map" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBND6.ToString(), "Print ATC" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNL1.ToString(), "Print Emergency Airports" },
                                                                                                        {StamDataFplVerCodes.CapabilityPBNO1.ToString(), "Print lat/lon list" },
                                                                                                        {StamDataFplVerCodes.CapabilityPos.ToString(), "Print Adequate" },
                                                                                                        {StamDataFplVerCodes.CapabilityRnav.ToString(), "Print diversion routings" },
                                                                                                        {StamDataFplVerCodes.CapabilitySAT.ToString(), "Raster 2nd line" },
                                                                                                        {StamDataFplVerCodes.CapabilitySatcom.ToString(), "Print RCF nav" },
                                                                                                        {StamDataFplVerCodes.CapabilityUAT.ToString(), "Print RVSM check" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfAm.ToString(), "Use adequate from own file" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfC.ToString(), "SATCOM Direct upload" },
                                                                                                        {StamDataFplVerCodes.CapabilityVhfS.ToString(), "SITA upload" },
                                                                                                        {StamDataFplVerCodes.CapabilityVLF.ToString(), "[Unknown]" },
                                                                                                        {StamDataFplVerCodes.CapabilityVOR.ToString(), "Pax TBN on ATC" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuel.ToString(), "Print TOC and TOD on flightlog" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuelForCrew.ToString(), "Show fuel values in TON" },
                                                                                                        {StamDataFplVerCodes.ChangeExtraFuelForMaintainance.ToString(), "SATCOM upload" },
                                                                                                        {StamDataFplVerCodes.ChangeExTraFuelReason.ToString(), "Extra fuel setting" },
                                                                                                        {StamDataFplVerCodes.ChangeNominatedFuel.ToString(), "Allow cargo offload" },
                                                                                                        {StamDataFplVerCodes.DataAirport.ToString(), "Use CALVELIA (Equivalent Still Air Distance) for route generation" },
                                                                                                        {StamDataFplVerCodes.DataCrew.ToString(), "Use ERA (Enroute Alternate)" },
                                                                                                        {StamDataFplVerCodes.DataPlan.ToString(), "Use File As" },
                                                                                                        {StamDataFplVerCodes.FileFPLTEST.ToString(), "Use TESTCFMU for filing to AMEXSY" },
                                                                                                        {StamDataFplVerCodes.FileFPLTRANSMIT.ToString(), "Use LIVECFMU  for filing to AMEXSY" },
                                                                                                        {StamDataFplVerCodes.GenerateAirportSIDSTAR_Longest.ToString(), "Use Longest SID/STAR setting (find SID/STAR automatically, but do not show the path on the NAV log)" },
                                                                                                        {StamDataFplVerCodes.GenerateAirportSIDSTAR_Full.ToString(), "Use Full SID/STAR setting (find SID/STAR automatically, and show the path on the NAV log)" },
                                                                                                        {StamDataFplVerCodes.GenAirportSIDSTARInRouting.ToString(), "Include SID/STAR in ATC route" },
                                                                                                        {StamDataFplVerCodes.GenerateRouteOptimum.ToString(), "Use Optimum Route" },
                                                                                                        {StamDataFplVerCodes.GenerateRouteToAlternate.ToString(), "Use Route To Alternate" },
                                                                                                        {StamDataFplVerCodes.UseCompulsaryAlternateAirports.ToString(), "Use Compulsary ALT" },
                                                                                                        {StamDataFplVerCodes.UseJAROPS.ToString(), "Do not use JAR Ops" },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageWidthPortrait.ToString(), "The Page Width (number of characters) when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageLengthPortrait.ToString(), "The Page Length (number of lines) when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpFontSizePortrait.ToString(), "The Font Size when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpLeftMarginPortrait.ToString(), "The Left Margin when printing the Flightlog (OFP) on a printer using Portrait orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageWidthLandscape.ToString(), "The Page Width (number of characters) when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpPageLengthLandscape.ToString(), "The Page Length (number of lines) when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpFontSizeLandscape.ToString(), "The Font Size when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.OfpLeftMarginLandscape.ToString(), "The Left Margin when printing the Flightlog (OFP) on a printer using Landscape orientation" },
                                                                                                        {PPSPrinterSettingsCodes.PoPageWidth.ToString(), "The Page Width (number of characters) when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PoPageLength.ToString(), "The Page Length (number of lines) when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PoFontSize.ToString(), "The Font Size when printing the Price Offer on a printer" },
                                                                                                        {PPSPrinterSettingsCodes.PoLeftMargin.ToString(), "The Left Margin when printing the Price Offer on a printer" },
                                                                                                      };

        /// <summary>
        /// Never returns null. A code without an entry yields code.ToString(), which is the member
        /// name. For a numeric value that is not a defined member, ToString() gives the digits, for
        /// example "57", and that string is what the caller receives. The tables are only read
        /// after static initialisation, so concurrent reads from several threads need no lock.
        /// </summary>
        public static string GetSettingName(StamDataFplVerCodes code)
        {
            // ContainsKey followed by the indexer hashes the key twice. That costs little, and it
            // keeps the missing case apart from the KeyNotFoundException the indexer alone would
            // throw.
            if (SettingNames.ContainsKey(code.ToString()))
                return SettingNames[code.ToString()];

            // Logged at debug level only, so a missing entry does not show under normal log
            // levels. The caller still gets a usable string.
            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting name is missing for setting: {0}", code.ToString());

            return code.ToString();
        }

        /// <summary>
        /// Same lookup as the StamDataFplVerCodes overload, against the same dictionary. Every
        /// printer code listed maps to its own member name, so the result equals the fallback
        /// value. The difference is that a listed code is returned without writing the debug line.
        /// </summary>
        public static string GetSettingName(PPSPrinterSettingsCodes code)
        {
            if (SettingNames.ContainsKey(code.ToString()))
                return SettingNames[code.ToString()];

            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting name is missing for setting: {0}", code.ToString());

            return code.ToString();
        }


        /// <summary>
        /// Description lookup with the same fallback as GetSettingName. A missing description
        /// returns the member name, not an empty string, so callers cannot tell a missing entry
        /// from the returned text alone. Only the debug log shows it.
        /// </summary>
        public static string GetSettingDescription(StamDataFplVerCodes code)
        {
            if (SettingDescriptions.ContainsKey(code.ToString()))
                return SettingDescriptions[code.ToString()];

            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting description is missing for setting: {0}", code.ToString());

            return code.ToString();
        }

        /// <summary>
        /// Printer-code overload of the description lookup. It reads the same shared
        /// SettingDescriptions table, where the printer codes carry the long free-text
        /// descriptions.
        /// </summary>
        public static string GetSettingDescription(PPSPrinterSettingsCodes code)
        {
            if (SettingDescriptions.ContainsKey(code.ToString()))
                return SettingDescriptions[code.ToString()];

            ASLogManager.Instance.GetLogger(typeof(PPSStamDataSettingCodesAndNames)).DebugFormat("Setting description is missing for setting: {0}", code.ToString());

            return code.ToString();
        }
    }
}
