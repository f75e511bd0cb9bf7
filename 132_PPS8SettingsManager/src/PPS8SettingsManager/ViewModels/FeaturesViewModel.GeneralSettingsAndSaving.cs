/*
 * Exposes a corporate account's feature settings to the view as change-tracked properties and
 * saves them again. Every property reads and writes the shared m_Settings object; a setter returns
 * early on an unchanged value, otherwise writes through, sets IsChanged and raises a change
 * notification. AccountChanged loads and converts m_Settings for the current Account, re-notifies
 * the bound properties and rebuilds the country avoid list from its comma-separated string.
 * SaveData turns that list back into the string before handing m_Settings to the corporate
 * settings store, so the setters and SaveData depend on AccountChanged having filled m_Settings
 * first.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ConfigurationUtilities;
using ASConfiguration;
using System;
using System.Collections.Generic;
using PPS8UserManager.DisplayItemClasses;
using System.Collections.ObjectModel;
using System.Linq;

namespace PPS8SettingsManager.ViewModels
{
    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
        public override string DivisionName => "Features";

        /// <summary>
        /// Stored form of the country avoid list: ISO3ICAO codes joined by commas. AccountChanged
        /// parses it into CountryAvoidList, and SaveData rebuilds it from that list.
        /// </summary>
        public string AvoidCountryCommaSeparated
        {
            // Unlike the other getters here, this one has no null fallback, so it needs m_Settings
            // to be loaded before it is read.
            get => m_Settings.AvoidCountryCommaSeparated;
            set
            {
                // String equality here compares text, so assigning the same list text again leaves
                // IsChanged untouched and raises no notification.
                if (value == AvoidCountryCommaSeparated)
                    return;

                m_Settings.AvoidCountryCommaSeparated = value;
                IsChanged = true;
                RaisePropertyChanged(() => AvoidCountryCommaSeparated);
            }
        }


        public bool EnableAutomaticRouteCompareCalculations
        {
            // Returns false while no settings are loaded, so bindings can read before an account
            // is chosen. The setter below still dereferences m_Settings.
            get => m_Settings != null ? m_Settings.EnableAutomaticRouteCompareCalculations : false;
            set
            {
                if (value == EnableAutomaticRouteCompareCalculations)
                    return;

                m_Settings.EnableAutomaticRouteCompareCalculations = value;
                IsChanged = true;
                RaisePropertyChanged(() => EnableAutomaticRouteCompareCalculations);
            }
        }

        public string AvoidFIRCommaSeparated
        {
            // The null-conditional read yields null when no settings are loaded. Assigning null
            // then matches and returns before m_Settings is touched.
            get => m_Settings?.AvoidFIRCommaSeparated;
            set
            {
                if (value == AvoidFIRCommaSeparated)
                    return;

                m_Settings.AvoidFIRCommaSeparated = value;
                IsChanged = true;
                RaisePropertyChanged(() => AvoidFIRCommaSeparated);
            }
        }

        public int PPSConsoleTimeoutSeconds
        {
            // With no settings loaded this reports DefaultValueToFuelCheck instead of a stored
            // timeout.
            get => m_Settings != null ? m_Settings.PPSConsoleTimeoutSeconds : DefaultValueToFuelCheck;
            set
            {
                if (value == PPSConsoleTimeoutSeconds)
                    return;

                m_Settings.PPSConsoleTimeoutSeconds = value;
                IsChanged = true;
                RaisePropertyChanged(() => PPSConsoleTimeoutSeconds);
            }
        }

        public bool OptimumFlDefaultOn
        {
            // Same pattern as the flags above: false until settings exist, then the stored value.
            // Only a real change marks the view model dirty.
            get => m_Settings != null ? m_Settings.OptimumFlDefaultOn : false;
            set
            {
                if (value == OptimumFlDefaultOn)
                    return;

                m_Settings.OptimumFlDefaultOn = value;
                IsChanged = true;
                RaisePropertyChanged(() => OptimumFlDefaultOn);
            }
        }

        public bool PerformGridMoraCheck
        {
            get => m_Settings != null ? m_Settings.PerformGridMoraCheck : false;
            set
            {
                if (value == PerformGridMoraCheck)
                    return;

                m_Settings.PerformGridMoraCheck = value;
                IsChanged = true;
                RaisePropertyChanged(() => PerformGridMoraCheck);
            }
        }

        public bool PerformTerrainAnalysisCheck
        {
            get => m_Settings != null ? m_Settings.PerformTerrainAnalysisCheck : false;
            set
            {
                if (value == PerformTerrainAnalysisCheck)
                    return;

                m_Settings.PerformTerrainAnalysisCheck = value;
                IsChanged = true;
                RaisePropertyChanged(() => PerformTerrainAnalysisCheck);
            }
        }

        /// <summary>
        /// Turns the stored code string into display items from staticCountryList, keeping
        /// first-seen order. A null string gives an empty list.
        /// </summary>
        private List<CountryDisplayItem> GetAvoidCountriesAsCountryDisplayItems(string commaSeparatedList, List<CountryDisplayItem> staticCountryList)
        {
            var outList = new List<CountryDisplayItem>();
            if (commaSeparatedList == null)
                return outList;

            // RemoveEmptyEntries drops the gaps from doubled or trailing commas, so "a,,b," yields
            // the two tokens "a" and "b". Tokens are not trimmed, so " a" stays " a".
            var countries = commaSeparatedList.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

            foreach (var country in countries)
            {
                // Each token is upper-cased invariantly before matching ISO3ICAO, so "abc" finds
                // the item coded "ABC". A code with no matching item is skipped.
                var countryDisplayItem = staticCountryList.FirstOrDefault(x => x.ISO3ICAO == country.ToUpperInvariant());
                if (countryDisplayItem == null)
                    continue;

                // A repeated code resolves to the same element of staticCountryList, so this check
                // keeps "ABC,abc" to a single entry.
                if (outList.Contains(countryDisplayItem))
                    continue;

                outList.Add(countryDisplayItem);
            }

            return outList;
        }

        internal override void AccountChanged()
        {
            // Replaces m_Settings wholesale with the converted Features section of the selected
            // account's configuration. Edits not yet saved for the previous account are dropped
            // from the view model here.
            m_Settings = ConvertFeatureSettings(ConfigurationHelper.GetConfiguration(Account).Features);
            // Every bound property is re-announced so the view rereads values from the new
            // m_Settings. A property left out of this list would keep showing the previous
            // account's value.
            RaisePropertyChanged(() => PPSConsoleTimeoutSeconds);
            RaisePropertyChanged(() => OptimumFlDefaultOn);
            RaisePropertyChanged(() => SignatureSetting);
            RaisePropertyChanged(() => PerformGridMoraCheck);
            RaisePropertyChanged(() => PerformTerrainAnalysisCheck);
            RaisePropertyChanged(() => UseEasaFuelScheme);
            RaisePropertyChanged(() => MelServiceEnabled);
            RaisePropertyChanged(() => RouteDatabaseLocking);
            RaisePropertyChanged(() => LocalTimeOn);
            RaisePropertyChanged(() => CompanyFuelSettings);
            RaisePropertyChanged(() => CompanyFuelLabel);
            RaisePropertyChanged(() => CompanyFuelAlias);
            RaisePropertyChanged(() => HoldingFuelSettings);
            RaisePropertyChanged(() => HoldingFuelLabel);
            RaisePropertyChanged(() => HoldingFuelAlias);
            RaisePropertyChanged(() => ExtraFuelLabel);
            RaisePropertyChanged(() => ExtraFuelAlias);
            RaisePropertyChanged(() => ExtraFuelTimeSpecLabel);
            RaisePropertyChanged(() => DisableAutomaticETOPSAddFuel);
            RaisePropertyChanged(() => DisableETOPS_EENT_EEXT);
            RaisePropertyChanged(() => DisableETPPoints);
            RaisePropertyChanged(() => SelectedTypeOfFuelCheck);
            RaisePropertyChanged(() => SelectedValueToFuelCheck);
            RaisePropertyChanged(() => TypesOfOperation);
            RaisePropertyChanged(() => SelectedTypeOfOperation);
            RaisePropertyChanged(() => ExtraFuelTimeOn);
            RaisePropertyChanged(() => MiniMapTypes);
            RaisePropertyChanged(() => SelectedMiniMapType);
            RaisePropertyChanged(() => UseNewWebservice);
            RaisePropertyChanged(() => AutomaticLoadingOfCompanyRoutes);
            RaisePropertyChanged(() => MaxNumberOfCompanyRoutes);
            RaisePropertyChanged(() => AutomaticLoadingOfRouteServiceRoutes);
            RaisePropertyChanged(() => MaxNumberOfRouteServiceRoutes);
            RaisePropertyChanged(() => MaxNumberOfCustomAutoRoutes);
            RaisePropertyChanged(() => CanSelectRouteDuringRouteCompare);
            RaisePropertyChanged(() => SelectedRouteViewColumnName);
            RaisePropertyChanged(() => ShouldAddETOPSAirportsAsAdequates);
            RaisePropertyChanged(() => ShouldAddADEPAirportAsAdequate);
            RaisePropertyChanged(() => ShouldAddDESTAirportAsAdequate);
            RaisePropertyChanged(() => ShouldAllowFilterAdequateAirports);
            RaisePropertyChanged(() => ShouldIncludeRifInAtcFpl);
            RaisePropertyChanged(() => ShouldIncludeTaxiInAtcFpl);
            RaisePropertyChanged(() => ShouldIncludeTOWInAtcFpl);
            RaisePropertyChanged(() => AutoLogInSettings);
            RaisePropertyChanged(() => IncludeContingencyFuelInRcfHeader);
            RaisePropertyChanged(() => IncludeTimeForContingencyFuel);
            RaisePropertyChanged(() => ContingencyFuelDepDest);
            RaisePropertyChanged(() => ContingencyFuelDepDestIfERAEnabled);
            RaisePropertyChanged(() => IsERAAirportRequired);
            RaisePropertyChanged(() => ContingencyFuelDESTALTN);
            RaisePropertyChanged(() => RCFFuelDPDest);
            RaisePropertyChanged(() => RCFFuelDepRCFDest2);
            RaisePropertyChanged(() => RCFFuelDepDest2IfERAEnabled);
            RaisePropertyChanged(() => IsRCFERAAirportRequired);
            RaisePropertyChanged(() => RCFFuelDEST2ALTN);
            RaisePropertyChanged(() => CustomTypeOfFlightS);
            RaisePropertyChanged(() => CustomTypeOfFlightN);
            RaisePropertyChanged(() => CustomTypeOfFlightM);
            RaisePropertyChanged(() => CustomTypeOfFlightG);
            RaisePropertyChanged(() => CustomTypeOfFlightX);
            RaisePropertyChanged(() => ShouldUseMissedApproachForAlternateRoutes);
            RaisePropertyChanged(() => AllowUsingEnrouteTransitionApproachesInsteadOfSTARs);
            RaisePropertyChanged(() => ShouldAlwaysConnectApproachesToStars);
            RaisePropertyChanged(() => IsolatedAerodromePNRSettings);
            RaisePropertyChanged(() => AirportBelowMinReqRwyLengthSettings);
            RaisePropertyChanged(() => ClimbDescendSpeedsHideSettings);
            RaisePropertyChanged(() => MainRouteSIDCollapsed);
            RaisePropertyChanged(() => MainRouteSTARCollapsed);
            RaisePropertyChanged(() => AlternateRouteSIDMissedApproachCollapsed);
            RaisePropertyChanged(() => AlternateRouteSTARCollapsed);
            RaisePropertyChanged(() => TaxiFuelTimeSettings);
            RaisePropertyChanged(() => CommercialFlightNoSettings);
            RaisePropertyChanged(() => FuelAndSpeedBiasSettings);
            RaisePropertyChanged(() => DryOperatingMassSettings);
            RaisePropertyChanged(() => AcConfigSettings);
            RaisePropertyChanged(() => AddInfoSettings);
            RaisePropertyChanged(() => AdequateSettings);
            RaisePropertyChanged(() => AftnAddrSettings);
            RaisePropertyChanged(() => AptDataSettings);
            RaisePropertyChanged(() => AutoUploadSettings);
            RaisePropertyChanged(() => CallSignSettings);
            RaisePropertyChanged(() => CrewSettings);
            RaisePropertyChanged(() => EmailSettings);
            RaisePropertyChanged(() => EraAltSettings);
            RaisePropertyChanged(() => FuelSettings);
            RaisePropertyChanged(() => FuelRulesSettings);
            RaisePropertyChanged(() => FuelStatSettings);
            RaisePropertyChanged(() => IndexSettings);
            RaisePropertyChanged(() => MelSettings);
            RaisePropertyChanged(() => NoUploadSettings);
            RaisePropertyChanged(() => PermitSettings);
            RaisePropertyChanged(() => PpsPriceSettings);
            RaisePropertyChanged(() => RaimSettings);
            RaisePropertyChanged(() => Rmk18Settings);
            RaisePropertyChanged(() => SidStarAvlbSettings);
            RaisePropertyChanged(() => StdFuelSettings);
            RaisePropertyChanged(() => StdAltSettings);
            RaisePropertyChanged(() => StdVianotviaSettings);
            RaisePropertyChanged(() => TaxiSettings);
            RaisePropertyChanged(() => UserAptSettings);
            RaisePropertyChanged(() => UserNavSettings);
            RaisePropertyChanged(() => URFMilitaryIdSettings);
            RaisePropertyChanged(() => URFIdSettings);
            RaisePropertyChanged(() => URFIdFieldName);
            RaisePropertyChanged(() => AvoidFIRCommaSeparated);
            RaisePropertyChanged(() => AvoidCountryCommaSeparated);
            RaisePropertyChanged(() => EnableAutomaticRouteCompareCalculations);
            RaisePropertyChanged(() => SaveSIDIdentSeperatelyInRouteDatabase);
            RaisePropertyChanged(() => SaveSTARIdentSeperatelyInRouteDatabase);
            // Runs only after m_Settings is replaced, because AvoidCountryCommaSeparated reads the
            // new account's string.
            var countriesAsItems = GetAvoidCountriesAsCountryDisplayItems(AvoidCountryCommaSeparated, StaticCountryList);
            // A new collection instance replaces the old one instead of being refilled, which is
            // why its name is announced explicitly below.
            CountryAvoidList = new ObservableCollection<CountryDisplayItem>(countriesAsItems);
            // Selection resets to the first known country, or null if StaticCountryList is empty.
            SelectedCountryDisplayItem = StaticCountryList.FirstOrDefault();
            // Raised by name rather than by expression. The text must match the property names
            // exactly, or bindings to them will not refresh.
            RaisePropertyChanged("CountryAvoidList");
            RaisePropertyChanged("SelectedCountryDisplayItem");
        }

        /// <summary>
        /// Adapts the configuration model to the IEFeaturesSettings form that the properties and
        /// the save call use.
        /// </summary>
        private IEFeaturesSettings ConvertFeatureSettings(FeaturesSettings features)
        {
            return FeatureSettingsConverter.ConvertSettings(features);
        }

        internal override void SaveData()
        {
            // Serializes the edited list back into m_Settings, in list order with no spaces, e.g.
            // two items give "ABC,DEF", and an empty list gives an empty string. Because this goes
            // through the property setter, a different result also sets IsChanged. It must run
            // before the save, or the stored string would still hold the list from load time.
            AvoidCountryCommaSeparated = string.Join(",", CountryAvoidList.Select(x => x.ISO3ICAO));
            // Persists the whole m_Settings object for the current Account through the
            // application's corporate settings.
            EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveFeaturesSettings(Account, m_Settings);
        }
    }
}
