/*
 * Exposes flight-plan data settings, most of them flags decoded from FPLVer, a string of
 * space-separated tokens. Each flag getter asks DoesFPLVerContainCode whether a
 * StamDataFplVerCodes name, or its CodeReplacements spelling, appears as a whole token.
 * GetFMSProviders instead uses looser substring tests with the FMSProviderType names to build
 * provider entries. Every getter recomputes from the current strings, and those that read FPLVer
 * throw when it is null; ShouldPrintATCFlightplan and ALT2InfoAsStandardBool read other strings by
 * their own rules.
 */
using SelnoTix.Utility.ASStringUtility;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Business.Configuration.Model
{
    public class StamDataSettings
    {
        public string AvoidFIR { get; set; }
        public string FPLVer { get; set; }
        public string AirportTemperature { get; set; }
        /// <summary>
        /// Maps the three enum names whose FPLVer spelling is not a valid C# identifier; e.g.
        /// TwoStandardALTs is looked up as "2SALT". Codes not listed here are matched by their
        /// exact enum name, so renaming an enum member changes the token that is searched for.
        /// </summary>
        public static readonly Dictionary<string, string> CodeReplacements = new Dictionary<string, string>()
        {
            { StamDataFplVerCodes.MinusPRFX.ToString(), "-PRFX" },
            { StamDataFplVerCodes.SecondALT.ToString(), "2ALT" },
            { StamDataFplVerCodes.TwoStandardALTs.ToString(), "2SALT" }
        };

        /// <summary>
        /// Reads the OLD token. Example: FPLVer "OLD EUR" makes this true, but FPLVer "OLD" alone
        /// gives false because it holds no space.
        /// </summary>
        public bool AllowCargoOffload
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.OLD);
            }
        }
        public bool IsOptimumFlightlevel
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.OPTFL);
            }
        }
        public bool IsCALVELIA
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.CALVELIA);
            }
        }
        public bool IncludeEETInRemarks
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.EET);
            }
        }
        public bool IsITX
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.ITX);
            }
        }
        public bool UseFileAs
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.FILEAS);
            }
        }
        /// <summary>
        /// TESTCFMU and LIVECFMU are checked separately, so both flags can be true at once.
        /// </summary>
        public bool UseTestCFMU
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.TESTCFMU);
            }
        }
        public bool UseLiveCFMU
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.LIVECFMU);
            }
        }
        /// <summary>
        /// UseDYNA, UseDYNB and UseDYNC each test only their own token, so FPLVer may turn on any
        /// mix of them.
        /// </summary>
        public bool UseDYNA
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.DYNA);
            }
        }
        public bool UseDYNB
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.DYNB);
            }
        }
        public bool UseDYNC
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.DYNC);
            }
        }
        public string PriceJetFuelLiter { get; set; }
        public double PriceJetFuelLiterDouble
        {
            get
            {
                return PriceJetFuelLiter.ParseToDouble(double.NaN);
            }
        }

        public string PriceAvGasLiter { get; set; }
        public double PriceAvGasLiterDouble
        {
            get
            {
                return PriceAvGasLiter.ParseToDouble(double.NaN);
            }
        }

        public bool UseEuroAsDefaultCurrency
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.EUR);
            }
        }
        public bool UseLongestSIDSTAR
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.LSS);
            }
        }
        public bool UseFullSIDSTAR
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.FSS);
            }
        }
        public bool UseIATAAirportIdentifiers
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.IATA);
            }
        }
        public int SIDDist { get; set; }
        public int STARDist { get; set; }
        public int PriceCalcGroundTimePerLeg { get; set; }
        public string ALT2InfoAsStandard { get; set; }
        /// <summary>
        /// Accepts "1", or "y" or "true" in any case; anything else, including null or empty, gives
        /// false.
        /// </summary>
        public bool ALT2InfoAsStandardBool
        {
            get
            {
                return GetBoolFromString(ALT2InfoAsStandard);
            }
        }
        public bool IncludeSIDSTARInATC
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.SSA);
            }
        }
        public bool UseOPTRT
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.OPTRT);
            }
        }
        public bool RouteToAlternate
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.RTA);
            }
        }
        public bool ShouldPrintAdequatesOnCharts
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.PAC);
            }
        }
        public bool CompulsaryAlternate
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.CALT);
            }
        }
        /// <summary>
        /// Inverted test: true unless the NJAR token is present, so an FPLVer with no space at all
        /// also gives true.
        /// </summary>
        public bool JAROps
        {
            get
            {
                return !DoesFPLVerContainCode(StamDataFplVerCodes.NJAR);
            }
        }
        public bool UseEnRouteAlternate
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.ERA);
            }
        }
        public bool Use2StandardALTs
        {
            get
            {
                // Matches the token "2SALT" through CodeReplacements, not the enum name.
                return DoesFPLVerContainCode(StamDataFplVerCodes.TwoStandardALTs);
            }
        }
        public bool GainLossValuesInEUR
        {
            get
            {
                // Mirrors UseEuroAsDefaultCurrency, so both follow the EUR token together.
                return UseEuroAsDefaultCurrency;
            }
        }
        /// <summary>
        /// A plain stored value, not derived from FPLVer.
        /// </summary>
        public bool MinusPrefix { get; set; }
        public bool SecondALT
        {
            get
            {
                // Matches the token "2ALT" through CodeReplacements, not the name SecondALT.
                return DoesFPLVerContainCode(StamDataFplVerCodes.SecondALT);
            }
        }
        public bool DisableAdditionalFuel
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.DEAF);
            }
        }
        public bool UseFixedFlightlevel
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.FXFL);
            }
        }
        public bool ShowFuelValuesInThousandsOfPounds
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.KLBS);
            }
        }
        public bool ShowFuelLegInTonnes
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.LEGT);
            }
        }
        public bool DoNotPrintFirstLine
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.N1L);
            }
        }
        public bool UseThreeLinesForNavLog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.N3L);
            }
        }
        public bool DoNotShowAdditionalInfoOnATCFlightplan
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NAI);
            }
        }
        public bool DoNotShowFrequencyShowAirportElevation
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NF);
            }
        }
        public bool DoNotShowHorisontalLines
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NHL);
            }
        }
        public bool DoNotShowTwoHorisontalLines
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NHL2);
            }
        }
        public bool DoNotShowClimbCruiseDescentOnFlightlog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NOCCD);
            }
        }
        public bool DoNotPrintLinesOnFlightlog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NOLI);
            }
        }
        public bool DoNotPrintNavLog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NONAV);
            }
        }
        public bool PerformNewWindShearFactorCalculation
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.NSH);
            }
        }
        public bool UseOpeningHoursPlus2OnEtops
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.OH2);
            }
        }
        public bool PrintEmergencyAirports
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.PDC);
            }
        }
        public bool PrintLatLonList
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.PDL);
            }
        }
        public bool PrintAdequateList
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.PDQ);
            }
        }
        public bool PrintDiversionRoutings
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.PDR);
            }
        }
        public bool ShouldRasterSecondLine
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.R2L);
            }
        }
        public bool PrintRCFNavLog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.RCFNAV);
            }
        }
        public bool PrintRVSMCheck
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.RVSM);
            }
        }
        public bool UseAdequateAirportsFromOwnFile
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.SADQ);
            }
        }
        public bool SSLS
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.SSLS);
            }
        }
        public bool UsePaxTBNOnATCFlightplan
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.TBN);
            }
        }
        public bool PrintTOCAndTODOnFlightlog
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.TCD);
            }
        }
        public bool ShowFuelValuesInTonnes
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.TON);
            }
        }
        public bool ExtraFuelSetting
        {
            get
            {
                return DoesFPLVerContainCode(StamDataFplVerCodes.XTT);
            }
        }
        public string FlightLogPrintWindATC { get; set; }
        /// <summary>
        /// Reads only the second character of FlightLogPrintWindATC, which must be an uppercase Y.
        /// Example: "NY" gives true, while "Ny" and "Y" give false.
        /// </summary>
        public bool ShouldPrintATCFlightplan
        {
            get
            {
                if (string.IsNullOrEmpty(FlightLogPrintWindATC))
                {
                    return false;
                }

                // Guards Substring(1, 1), which would throw on a one-character string.
                if (FlightLogPrintWindATC.Length <= 1)
                {
                    return false;
                }

                return FlightLogPrintWindATC.Substring(1, 1) == "Y";
            }
        }

        /// <summary>
        /// A code only counts when a space follows or precedes it, so a string holding a single
        /// code with no spaces never matches. The matching is by whole space-separated codes: "NHL"
        /// does not match "NHL2". FPLVer must not be null, or this throws.
        /// </summary>
        private bool DoesFPLVerContainCode(StamDataFplVerCodes code)
        {
            // Tokens are compared case-sensitively. Splitting on single spaces leaves empty
            // entries wherever spaces repeat, and those never match a code.
            return FPLVer.Contains(" ") && FPLVer.Split(' ').Contains(GetFPLVerCodeName(code));
        }

        private bool DoesFPLVerContainFMSProviderType(FMSProviderType type)
        {
            // Unlike DoesFPLVerContainCode, this is a substring test that needs a space on one
            // side. So " ARINCA" also counts as ARINC being present, while a lone "ARINC" with no
            // space does not.
            return FPLVer.Contains($"{type.ToString()} ") || FPLVer.Contains($" {type.ToString()}");
        }

        private bool ShouldUploadFlightsToFMSAsDefault(FMSProviderType type)
        {
            // The auto-upload keyword is the provider name followed by A, e.g. "GDCA" for GDC,
            // matched by the same one-side-space substring rule.
            string autoUploadFMSProviderKeyWord = $"{type.ToString()}A";

            return FPLVer.Contains($"{autoUploadFMSProviderKeyWord} ") || FPLVer.Contains($" {autoUploadFMSProviderKeyWord}");
        }

        /// <summary>
        /// Builds a new list on each read, in the fixed order ARINC, GDC, SATCOMD, SITA, UNIV, with
        /// at most one entry per type. Example: FPLVer "SITA GDCA" gives GDC with
        /// UploadFlightsToFMSAsDefault true, then SITA with it false.
        /// </summary>
        public List<FMSProvider> GetFMSProviders 
        {
            get
            {
                List<FMSProvider> FMSProviders = new List<FMSProvider>();

                AddIfExistFMSProvider(FMSProviders, FMSProviderType.ARINC);
                AddIfExistFMSProvider(FMSProviders, FMSProviderType.GDC);
                AddIfExistFMSProvider(FMSProviders, FMSProviderType.SATCOMD);
                AddIfExistFMSProvider(FMSProviders, FMSProviderType.SITA);
                AddIfExistFMSProvider(FMSProviders, FMSProviderType.UNIV);

                return FMSProviders;
            }
        }

        /// <summary>
        /// Appends an entry only when the type is found, pairing it with that type's auto-upload
        /// flag; the caller's list is changed in place.
        /// </summary>
        private void AddIfExistFMSProvider(List<FMSProvider> FMSProviders, FMSProviderType type)
        {
            if (DoesFPLVerContainFMSProviderType(type))
            {
                FMSProvider provider = new FMSProvider();
                provider.UploadFlightsToFMSAsDefault = ShouldUploadFlightsToFMSAsDefault(type);
                provider.FMSType = type;

                FMSProviders.Add(provider);
            }
        }

        /// <summary>
        /// Looks up the replacement spelling by enum name and falls back to the name itself.
        /// </summary>
        private string GetFPLVerCodeName(StamDataFplVerCodes code)
        {
            string codeAsString = code.ToString();
            if (CodeReplacements.ContainsKey(codeAsString))
            {
                return CodeReplacements[codeAsString];
            }

            return codeAsString;
        }

        private bool GetBoolFromString(string stringValue)
        {
            if (string.IsNullOrEmpty(stringValue))
            {
                return false;
            }

            // "1" must match exactly, so values such as " 1" or "01" read as false.
            if (stringValue == "1") { return true; }
            else if (stringValue.ToLowerInvariant() == "y") { return true; }
            else if (stringValue.ToLowerInvariant() == "true") { return true; }

            return false;
        }
    }
}
