/*
 * Gathers the flight-plan settings for one user and one aircraft into a single collection that
 * holds one entry per code name. GetAllSettings walks every StamDataFplVerCodes value. For each
 * code it first takes a value from the user's settings or FMS provider list, then lets the
 * aircraft's AircraftCode42Settings force that code to true. Twelve printer layout values for the
 * portrait, landscape and price-offer pages are then read from the user's configuration and
 * appended last. PPSSettingsCollection.Add keeps one entry per CodeName, so a later setting with
 * the same name overwrites the earlier entry's value instead of adding a second one.
 */
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers;
using FMSProviderType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.FMSProviderType;
using PPSStamDataProvider = SelnoTix.Business.Configuration.Providers.PPSStamDataProvider;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Configurations.Adapters;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// Neither constructor argument is checked for null here, but GetAllSettings dereferences both,
    /// so both must be set before it is called.
    /// </summary>
    public class PPSSettingsBuilder
    {
        /// <summary>
        /// Used both to resolve the per-user settings instance and to build the login for the
        /// configuration lookup.
        /// </summary>
        public IUser User { get; }
        /// <summary>
        /// Only its AircraftCode42Settings are read, as the source of codes that are forced to
        /// true.
        /// </summary>
        public IEAircraft Aircraft { get; }
        public PPSSettingsBuilder(IUser user, IEAircraft aircraft)
        {
            User = user;
            Aircraft = aircraft;
        }

        /// <summary>
        /// Maps one code to a value. Most codes read a single property of the user's UserSettings,
        /// and the five StamData FMS codes derive a bool from the FMS provider list. Any other code
        /// gets null. A PPSSetting is returned for every code, so a code without a case still ends
        /// up in the collection, with a null value.
        /// </summary>
        private PPSSetting GetUserSetting(StamDataFplVerCodes code)
        {
            object settingValue = null;
            switch (code)
            {
                // Each case resolves the user instance afresh through
                // EApplication.GenericInstance.UserInstance(User) and stores the property value as
                // object, so the setting's value keeps whatever type that property has.
                case StamDataFplVerCodes.MinusPRFX:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .MinusPrefix;
                    break;
                case StamDataFplVerCodes.SecondALT:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .SecondALT;
                    break;
                case StamDataFplVerCodes.DEAF:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DisableAdditionalFuel;
                    break;
                case StamDataFplVerCodes.DYNA:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseDYNA;
                    break;
                case StamDataFplVerCodes.DYNB:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseDYNB;
                    break;
                case StamDataFplVerCodes.DYNC:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseDYNC;
                    break;
                case StamDataFplVerCodes.EUR:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .GainLossValuesInEUR;
                    break;
                case StamDataFplVerCodes.EET:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .IncludeEETInRemarks;
                    break;
                case StamDataFplVerCodes.FXFL:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseFixedFlightlevel;
                    break;
                case StamDataFplVerCodes.ITX:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .IsITX;
                    break;
                case StamDataFplVerCodes.IATA:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseIATAAirportIdentifiers;
                    break;
                case StamDataFplVerCodes.KLBS:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShowFuelValuesInThousandsOfPounds;
                    break;
                case StamDataFplVerCodes.LEGT:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShowFuelLegInTonnes;
                    break;
                case StamDataFplVerCodes.N1L:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotPrintFirstLine;
                    break;
                case StamDataFplVerCodes.N3L:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseThreeLinesForNavLog;
                    break;
                case StamDataFplVerCodes.NAI:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotShowAdditionalInfoOnATCFlightplan;
                    break;
                case StamDataFplVerCodes.NF:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotShowFrequencyShowAirportElevation;
                    break;
                case StamDataFplVerCodes.NHL:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotShowHorisontalLines;
                    break;
                case StamDataFplVerCodes.NHL2:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotShowTwoHorisontalLines;
                    break;
                case StamDataFplVerCodes.NOCCD:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotShowClimbCruiseDescentOnFlightlog;
                    break;
                case StamDataFplVerCodes.NOLI:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotPrintLinesOnFlightlog;
                    break;
                case StamDataFplVerCodes.NONAV:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .DoNotPrintNavLog;
                    break;
                case StamDataFplVerCodes.NSH:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PerformNewWindShearFactorCalculation;
                    break;
                case StamDataFplVerCodes.OH2:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseOpeningHoursPlus2OnEtops;
                    break;
                case StamDataFplVerCodes.OPTFL:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .IsOPTFL;
                    break;
                case StamDataFplVerCodes.PAC:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShouldPrintAdequatesOnCharts;
                    break;
                case StamDataFplVerCodes.PDA:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShouldPrintATCFlightplan;
                    break;
                case StamDataFplVerCodes.PDC:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintEmergencyAirports;
                    break;
                case StamDataFplVerCodes.PDL:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintLatLonList;
                    break;
                case StamDataFplVerCodes.PDQ:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintAdequateList;
                    break;
                case StamDataFplVerCodes.PDR:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintDiversionRoutings;
                    break;
                case StamDataFplVerCodes.R2L:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShouldRasterSecondLine;
                    break;
                case StamDataFplVerCodes.RCFNAV:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintRCFNavLog;
                    break;
                case StamDataFplVerCodes.RVSM:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintRVSMCheck;
                    break;
                case StamDataFplVerCodes.SADQ:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UseAdequateAirportsFromOwnFile;
                    break;
                case StamDataFplVerCodes.SSLS:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .SSLS;
                    break;
                case StamDataFplVerCodes.TBN:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .UsePaxTBNOnATCFlightplan;
                    break;
                case StamDataFplVerCodes.TCD:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .PrintTOCAndTODOnFlightlog;
                    break;
                case StamDataFplVerCodes.TON:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ShowFuelValuesInTonnes;
                    break;
                case StamDataFplVerCodes.XTT:
                    settingValue = EApplication.GenericInstance
                                                .UserInstance(User)
                                                .UserSettings
                                                .ExtraFuelSetting;
                    break;
                // These five codes have no user property of their own. Each is true when the
                // user's FMS provider list holds the provider type tied to it; for example,
                // StamDataUsePerfSpecX is true when any provider has type ERAUProvider.
                case StamDataFplVerCodes.StamDataUsePerfSpec9:
                case StamDataFplVerCodes.StamDataUsePerfSpecX:
                case StamDataFplVerCodes.StamDataEnableEETCheck:
                case StamDataFplVerCodes.StamDataEnableRVSMCheck:
                case StamDataFplVerCodes.StamDataShowWarningForMissingFplCrew:
                    settingValue = DoesFMSProviderListContain(code);
                    break;
                // Codes not listed above get a null value here but still produce a setting entry.
                default:
                    settingValue = null;
                    break;
            }
            return new PPSSetting(code, settingValue);
        }
        /// <summary>
        /// Returns false when the user has no provider list or when the code has no mapped provider
        /// type. Otherwise it returns true if at least one provider in the list has the type tied
        /// to the code; Any stops at the first match.
        /// </summary>
        private bool DoesFMSProviderListContain(StamDataFplVerCodes code)
        {
            bool result = false;

            var providerList = EApplication.GenericInstance
                                           .UserInstance(User)
                                           .UserSettings
                                           .GetFMSProviders;

            // A null list counts as having no providers, so all five codes come out false instead
            // of failing inside Any.
            if (providerList == null)
            {
                return result;
            }

            // Each code maps to exactly one FMSProviderType, and an empty list gives false for
            // every code.
            switch (code)
            {
                case StamDataFplVerCodes.StamDataUsePerfSpec9:
                    result = providerList.Any(f => f.FMSType == FMSProviderType.LidoFMSProvider);
                    break;
                case StamDataFplVerCodes.StamDataUsePerfSpecX:
                    result = providerList.Any(f => f.FMSType == FMSProviderType.ERAUProvider);
                    break;
                case StamDataFplVerCodes.StamDataShowWarningForMissingFplCrew:
                    result = providerList.Any(f => f.FMSType == FMSProviderType.SelnoTixFFP);
                    break;
                case StamDataFplVerCodes.StamDataEnableRVSMCheck:
                    result = providerList.Any(f => f.FMSType == FMSProviderType.SelnoTixRVSM);
                    break;
                case StamDataFplVerCodes.StamDataEnableEETCheck:
                    result = providerList.Any(f => f.FMSType == FMSProviderType.SelnoTixOFP);
                    break;
                // Reached only for a code outside the five that GetUserSetting forwards here.
                default:
                    result = false;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Returns a setting that forces the code to true when the aircraft lists the code's name;
        /// otherwise it returns null, so the caller keeps the user value. It can only switch a code
        /// on, never off.
        /// </summary>
        private PPSSetting GetAircraftSettingOverRide(StamDataFplVerCodes code)
        {
            
            // The aircraft list is matched against the name from
            // PPSStamDataSettingsHelper.GetCodeName(code), not against the enum value itself, so
            // the list must hold those names.
            if (!Aircraft.AircraftCode42Settings.Contains(PPSStamDataProvider.PPSStamDataSettingsHelper.GetCodeName(code)))
            {
                return null;
            }
            // The value is always the bool true, whatever the user's value for this code was and
            // whatever its type.
            return new PPSSetting(code, true);
        }

        /// <summary>
        /// The result lists the codes in StamDataFplVerCodes enum order, one entry per code name,
        /// followed by the printer settings. Example: the user's UseDYNA is false and the aircraft
        /// lists the name returned for DYNA. The DYNA entry is first added with false, then Add
        /// finds it by CodeName and sets its Value to true, and the entry keeps its position.
        /// </summary>
        public PPSSettingsCollection GetAllSettings()
        {
            PPSSettingsCollection collection = new PPSSettingsCollection();
            // Enum.GetValues yields every declared member, so each code is visited on every call.
            var stamSettings = Enum.GetValues(typeof(StamDataFplVerCodes)).Cast<StamDataFplVerCodes>();
            foreach (var setting in stamSettings)
            {
                // The user value must be added before the aircraft override, because Add keeps the
                // value of whichever setting arrives last for a code name.
                var userSetting = GetUserSetting(setting);

                if (userSetting != null)
                {
                    collection.Add(userSetting);
                }

                // Added after the user value so that Add overwrites the existing entry's Value and
                // the aircraft's true replaces the user's value.
                var flightSetting = GetAircraftSettingOverRide(setting);
                if (flightSetting != null)
                {
                    collection.Add(flightSetting);
                }
            }

            // Printer settings go through the same Add. If one shared a CodeName with an earlier
            // entry, it would overwrite that entry's value rather than add a new entry.
            var printSetting = GetPrinterSettings();
            foreach(var setting in printSetting)
            {
                
                collection.Add(setting);
            }
            
            return collection;
        }

        /// <summary>
        /// Reads the user's configuration once. For each of the three print layouts it turns page
        /// width in characters, page length in lines, font size and left margin into settings:
        /// twelve in all, in portrait, landscape, price-offer order.
        /// </summary>
        private List<PPSPrinterSetting> GetPrinterSettings()
        {
            List<PPSPrinterSetting> result = new List<PPSPrinterSetting>();
            // The Printing section and its Portrait, Landscape and PriceOffer parts are
            // dereferenced without checks below, so the configuration must supply all of them. An
            // exception here leaves GetAllSettings without returning anything, although the
            // flight-plan codes have already been processed.
            var configuration = GetConfiguration(User);
            //PortraitSettings
            
            var portraitPageWidthChar = new PPSPrinterSetting(PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters, configuration.Printing.Portrait.PageWidthChar);
            result.Add(portraitPageWidthChar);
            var portraitPageLengthLines = new PPSPrinterSetting(PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines, configuration.Printing.Portrait.PageLengthLines);
            result.Add(portraitPageLengthLines);
            var portraitFontSize = new PPSPrinterSetting(PPSPrinterSettingsCodes.PortraitPrinterFontSize, configuration.Printing.Portrait.FontSize);
            result.Add(portraitFontSize);
            var portraitMarginLeft = new PPSPrinterSetting(PPSPrinterSettingsCodes.PortraitPrinterLeftMargin, configuration.Printing.Portrait.MarginLeft);
            result.Add(portraitMarginLeft);

            //Landscape
            var landscapePageWidthChar = new PPSPrinterSetting(PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters, configuration.Printing.Landscape.PageWidthChar);
            result.Add(landscapePageWidthChar);
            var landscapePageLengthLines = new PPSPrinterSetting(PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines, configuration.Printing.Landscape.PageLengthLines);
            result.Add(landscapePageLengthLines);
            var landscapeFontSize = new PPSPrinterSetting(PPSPrinterSettingsCodes.LandscapePrinterFontSize, configuration.Printing.Landscape.FontSize);
            result.Add(landscapeFontSize);
            var landscapeMarginLeft = new PPSPrinterSetting(PPSPrinterSettingsCodes.LandscapePrinterLeftMargin, configuration.Printing.Landscape.MarginLeft);
            result.Add(landscapeMarginLeft);

            //PriceOffer
            var priceOfferPageWidthChar = new PPSPrinterSetting(PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters, configuration.Printing.PriceOffer.PageWidthChar);
            result.Add(priceOfferPageWidthChar);
            var priceOfferPageLengthLines = new PPSPrinterSetting(PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines, configuration.Printing.PriceOffer.PageLengthLines);
            result.Add(priceOfferPageLengthLines);
            var priceOfferFontSize = new PPSPrinterSetting(PPSPrinterSettingsCodes.PriceOfferPrinterFontSize, configuration.Printing.PriceOffer.FontSize);
            result.Add(priceOfferFontSize);
            var priceOfferMarginLeft = new PPSPrinterSetting(PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin, configuration.Printing.PriceOffer.MarginLeft);
            result.Add(priceOfferMarginLeft);


            // A new list is built on each call, and GetAllSettings copies its items into the
            // collection.
            return result;
        }

        /// <summary>
        /// Builds a login from the user's name, password and the current account's ICAO_ID, then
        /// asks Config for the matching PPS8Configuration. user.CurrentAccount must be non-null.
        /// </summary>
        private PPS8Configuration GetConfiguration(IUser user)
        {
            var account = new Account(user.CurrentAccount.ICAO_ID);
            return Config.GetConfiguration(new User(user.UserNameString, user.Password, account));
        }

    }

    /// <summary>
    /// An ordered list in which the first entry added for a given CodeName is kept and later adds
    /// only update its value. Enumeration yields entries in the order they were first added.
    /// </summary>
    public class PPSSettingsCollection : IEnumerable<IPPSSetting>
    {
        public PPSSettingsCollection()
        {
            Settings = new List<IPPSSetting>();
        }

        /// <summary>
        /// Private, so every insertion goes through Add and the one-entry-per-CodeName rule holds.
        /// </summary>
        private List<IPPSSetting> Settings { get; }
        /// <summary>
        /// Enumerates the live list, so an Add that appends a new entry during enumeration
        /// invalidates the enumerator; an Add that only updates a value does not.
        /// </summary>
        public IEnumerator<IPPSSetting> GetEnumerator()
        {
            return Settings.GetEnumerator();
        }

        /// <summary>
        /// The non-generic IEnumerable forwards to the generic enumerator, so both forms of foreach
        /// see the same entries.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Looks up an existing entry by CodeName with a linear scan, so adding n settings costs on
        /// the order of n squared comparisons.
        /// </summary>
        public void Add(IPPSSetting setting)
        {
            var equalSetting = Settings.FirstOrDefault(s => s.CodeName == setting.CodeName);
            if (equalSetting == null)
            {
                Settings.Add(setting);
            }
            else
            {
                // The existing object is changed in place instead of being replaced, so it keeps
                // its own type and position, and any other reference to it sees the new value. The
                // incoming object itself is not stored.
                equalSetting.Value = setting.Value;
            }
            
        }
    }
}
