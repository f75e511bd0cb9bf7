/*
 * Exposes fuel, ETOPS, route, adequate-airport, ATC filing, login and panel-layout options as
 * bindable properties of the features view model. Most properties read and write a field on the
 * loaded settings object m_Settings. When m_Settings is null, the getters report fixed fallback
 * values. Every such setter first compares the new value with its own getter and returns if they
 * match; otherwise it writes to m_Settings, sets IsChanged and raises a change notification. The
 * Default… values and the panel-expanded flags come from application settings instead of
 * m_Settings, and the expanded flags never touch IsChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;

namespace PPS8SettingsManager.ViewModels
{
    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
        /// <summary>
        /// Switches the EASA fuel scheme on or off. Besides its own notification, it re-notifies
        /// the company, holding and extra fuel alias and label properties so bound views read them
        /// again after the flip. Switching the scheme on also resets two related visibility
        /// settings.
        /// </summary>
        public bool UseEasaFuelScheme
        {
            get { return m_Settings != null && m_Settings.UseEasaFuelScheme; }
            set
            {
                // The comparison goes through the getter, so with no settings loaded an incoming
                // false matches the false fallback and returns before m_Settings is touched.
                if (value == UseEasaFuelScheme) return; 

                // The write happens before any notification, so handlers that re-read this or the
                // dependent properties see the new value.
                m_Settings.UseEasaFuelScheme = value;
                IsChanged = true;
                RaisePropertyChanged(() => UseEasaFuelScheme);

                // These properties are declared outside this file. They are raised here only so
                // bindings re-query them once UseEasaFuelScheme has changed.
                RaisePropertyChanged(() => CompanyFuelAlias);
                RaisePropertyChanged(() => CompanyFuelLabel);

                RaisePropertyChanged(() => HoldingFuelAlias);
                RaisePropertyChanged(() => HoldingFuelLabel);

                RaisePropertyChanged(() => ExtraFuelAlias);
                RaisePropertyChanged(() => ExtraFuelLabel);

                RaisePropertyChanged(() => ExtraFuelTimeSpecLabel);

                // Disable setting unavailable when using EASA Fuel scheme
                if (value)
                {
                    // Only switching the scheme on touches these. Company and holding fuel are
                    // forced back to VisibleAndEditable. Switching it off leaves both settings as they
                    // were.
                    CompanyFuelSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    // These assignments go through the property setters, not m_Settings directly.
                    // Any side effects of those setters therefore run too, after every
                    // notification above has been raised.
                    HoldingFuelSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                }

            }
        }

        /// <summary>
        /// Gets/sets Time zone settings
        /// </summary>
        public bool LocalTimeOn
        {
            get
            {
                // Reports false when no settings are loaded, the same fallback used by most bool
                // properties in this class.
                return m_Settings != null && m_Settings.LocalTimeOn;
            }
            set
            {
                // The same guard pattern appears in each setter below: an unchanged value leaves
                // IsChanged alone and raises no event, so rebinding the same value never marks the
                // account dirty.
                if (value == LocalTimeOn) return;

                // The setter writes straight to m_Settings, so it expects settings to be loaded;
                // only the getter has a null fallback.
                m_Settings.LocalTimeOn = value;
                IsChanged = true;
                RaisePropertyChanged(() => LocalTimeOn);
            }
        }
        
        /// <summary>
        /// Gets/sets automatic ETOPS fuel addition
        /// </summary>
        public bool DisableAutomaticETOPSAddFuel
        {
            get
            {
                // True means the automatic ETOPS fuel addition is turned off; with no settings the
                // getter reports false, meaning not disabled.
                return (m_Settings != null && m_Settings.DisableAutomaticETOPSAddFuel);
            }
            set
            {
                if (value == DisableAutomaticETOPSAddFuel) return;

                m_Settings.DisableAutomaticETOPSAddFuel = value;
                IsChanged = true;
                RaisePropertyChanged(() => DisableAutomaticETOPSAddFuel);
            }
        }

        /// <summary>
        /// Gets/sets automatic ETOPS fuel addition for EENT and EEXT
        /// </summary>
        public bool DisableETOPS_EENT_EEXT
        {
            get
            {
                // Reports false, meaning not disabled, when no settings are loaded.
                return (m_Settings != null && m_Settings.DisableETOPS_EENT_EEXT);
            }
            set
            {
                if (value == DisableETOPS_EENT_EEXT) return;

                m_Settings.DisableETOPS_EENT_EEXT = value;
                IsChanged = true;
                RaisePropertyChanged(() => DisableETOPS_EENT_EEXT);
            }
        }


        /// <summary>
        /// Gets/sets Disable ETOPS ETP Points
        /// </summary>
        public bool DisableETPPoints
        {
            get
            {
                // Reports false when no settings are loaded, so the ETP points are shown as not
                // disabled.
                return (m_Settings != null && m_Settings.DisableETPPoints);
            }
            set
            {
                if (value == DisableETPPoints) return;

                m_Settings.DisableETPPoints = value;
                IsChanged = true;
                RaisePropertyChanged(() => DisableETPPoints);
            }
        }

        /// <summary>
        /// Gets/sets the selected Type Of Operation
        /// </summary>
        public TypeOfOperationSettings SelectedTypeOfOperation
        {
            // CommercialOperation is reported as the type of operation until settings are loaded.
            get { return (m_Settings != null ? m_Settings.TypeOfOperation : TypeOfOperationSettings.CommercialOperation); }
            set
            {
                // With no settings, the getter returns CommercialOperation, so assigning
                // CommercialOperation at that point returns early without writing anything.
                if (value == SelectedTypeOfOperation) return;

                m_Settings.TypeOfOperation = value;
                IsChanged = true;
                RaisePropertyChanged(() => SelectedTypeOfOperation);
            }
        }

        /// <summary>
        /// Gets a list of Type Of Operations
        /// </summary>
        public List<TypeOfOperationSettings> TypesOfOperation
        {
            get
            {
                // Builds a new list on every read, ordered by the enum's underlying values, so
                // every defined operation type becomes a selectable item.
                return Enum.GetValues(typeof(TypeOfOperationSettings)).Cast<TypeOfOperationSettings>().ToList();
            }
        }


        /// <summary>
        /// Set fuel values to the default container values
        /// </summary>
        protected void SetDefaultContingencyFuel()
        {
            // Each assignment goes through the public setter, so only values that differ from the
            // current ones set IsChanged and raise a notification. If every value already matches
            // its default, the account is not marked changed.
            ContingencyFuelDepDest = DefaultContingencyFuelDepDest;
            ContingencyFuelDepDestIfERAEnabled = DefaultContingencyFuelDepDestIfERAEnabled;
            // The two ERA-required flags are restored along with the fuel numbers, so the ERA
            // variants and their airport requirement are reset together.
            IsERAAirportRequired = DefaultIsERAAirportRequired;
            ContingencyFuelDESTALTN = DefaultContingencyFuelDESTALTN;
            RCFFuelDPDest = DefaultRCFFuelDPDest;
            RCFFuelDepRCFDest2 = DefaultRCFFuelDepRCFDest2;
            RCFFuelDepDest2IfERAEnabled = DefaultRCFFuelDepDest2IfERAEnabled;
            IsRCFERAAirportRequired = DefaultIsRCFERAAirportRequired;
            RCFFuelDEST2ALTN = DefaultRCFFuelDEST2ALTN;
        }

        /// <summary>
        /// Gets the default contingency fuel dep-dest
        /// </summary>
        public int DefaultContingencyFuelDepDest
        {
            // Read from application settings on every access and never cached, so the defaults
            // follow whatever the settings file holds at the time SetDefaultContingencyFuel runs.
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultContingencyFuelDepDest; }
        }

        /// <summary>
        /// Gets the default contingency fuel dep-dest if era enabled
        /// </summary>
        public int DefaultContingencyFuelDepDestIfERAEnabled
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultContingencyFuelDepDestIfERAEnabled; }
        }

        /// <summary>
        /// Gets whether an ERA airport is required by default
        /// </summary>
        public bool DefaultIsERAAirportRequired
        {
            // Supplies the bool that SetDefaultContingencyFuel copies into IsERAAirportRequired.
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultIsERAAirportRequired; }
        }

        /// <summary>
        /// Gets the default contingency fuel dest-altn
        /// </summary>
        public int DefaultContingencyFuelDESTALTN
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultContingencyFuelDESTALTN; }
        }

        /// <summary>
        /// Gets the default RCF fuel dep-dest
        /// </summary>
        public int DefaultRCFFuelDPDest
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultRCFFuelDPDest; }
        }

        /// <summary>
        /// Gets the default RCF fuel dep-rcf dest2
        /// </summary>
        public int DefaultRCFFuelDepRCFDest2
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultRCFFuelDepRCFDest2; }
        }

        /// <summary>
        /// Gets the default RCF fuel dep-dest2 if era enabled
        /// </summary>
        public int DefaultRCFFuelDepDest2IfERAEnabled
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultRCFFuelDepDest2IfERAEnabled; }
        }

        /// <summary>
        /// Gets whether an RCF ERA airport is required by default
        /// </summary>
        public bool DefaultIsRCFERAAirportRequired
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultIsRCFERAAirportRequired; }
        }

        /// <summary>
        /// Gets the default RCF fuel dest2-altn
        /// </summary>
        public int DefaultRCFFuelDEST2ALTN
        {
            get { return PPS8SettingsManager.Properties.Settings.Default.DefaultRCFFuelDEST2ALTN; }
        }

        /// <summary>
        /// Flag stored on the account settings; with none loaded it reads as false.
        /// </summary>
        public bool IncludeContingencyFuelInRcfHeader
        {
            // Falls back to false when m_Settings is null.
            get { return m_Settings != null && m_Settings.IncludeContingencyFuelInRcfHeader; }
            set
            {
                if (value == IncludeContingencyFuelInRcfHeader) return;
                m_Settings.IncludeContingencyFuelInRcfHeader = value;
                IsChanged = true;
                RaisePropertyChanged(() => IncludeContingencyFuelInRcfHeader);
            }
        }

        public bool IncludeTimeForContingencyFuel
        {
            // Falls back to false when no settings are loaded.
            get { return m_Settings != null && m_Settings.IncludeTimeForContingencyFuel; }
            set
            {
                if (value == IncludeTimeForContingencyFuel) return;
                m_Settings.IncludeTimeForContingencyFuel = value;
                IsChanged = true;
                RaisePropertyChanged(() => IncludeTimeForContingencyFuel);
            }
        }

        public int ContingencyFuelDepDest
        {
            // Numeric fuel values read as 0 until settings exist; SetDefaultContingencyFuel
            // replaces them with the application defaults.
            get { return (m_Settings != null ? m_Settings.ContingencyFuelDepDest : 0); }
            set
            {
                // Example: with a stored value of 5, assigning 5 returns here, while assigning 7
                // stores 7, sets IsChanged and notifies.
                if (value == ContingencyFuelDepDest) return;
                m_Settings.ContingencyFuelDepDest = value;
                IsChanged = true;
                RaisePropertyChanged(() => ContingencyFuelDepDest);
            }
        }

        public int ContingencyFuelDepDestIfERAEnabled
        {
            // Reports 0 until settings are loaded, like the other contingency and RCF fuel numbers
            // in this file.
            get { return (m_Settings != null ? m_Settings.ContingencyFuelDepDestIfERAEnabled : 0); }
            set
            {
                if (value == ContingencyFuelDepDestIfERAEnabled) return;
                m_Settings.ContingencyFuelDepDestIfERAEnabled = value;
                IsChanged = true;
                RaisePropertyChanged(() => ContingencyFuelDepDestIfERAEnabled);
            }
        }

        public bool IsERAAirportRequired
        {
            // With no settings this reads false, which may differ from DefaultIsERAAirportRequired
            // until the defaults are applied.
            get { return m_Settings != null && m_Settings.IsERAAirportRequired; }
            set
            {
                if (value == IsERAAirportRequired) return;
                m_Settings.IsERAAirportRequired = value;
                IsChanged = true;
                RaisePropertyChanged(() => IsERAAirportRequired);
            }
        }

        public int ContingencyFuelDESTALTN
        {
            get { return (m_Settings != null ? m_Settings.ContingencyFuelDESTALTN : 0); }
            set
            {
                if (value == ContingencyFuelDESTALTN) return;
                m_Settings.ContingencyFuelDESTALTN = value;
                IsChanged = true;
                RaisePropertyChanged(() => ContingencyFuelDESTALTN);
            }
        }

        public int RCFFuelDPDest
        {
            // RCF values follow the same pattern as the contingency values above; 0 is the
            // no-settings fallback.
            get { return (m_Settings != null ? m_Settings.RCFFuelDPDest : 0); }
            set
            {
                if (value == RCFFuelDPDest) return;
                m_Settings.RCFFuelDPDest = value;
                IsChanged = true;
                RaisePropertyChanged(() => RCFFuelDPDest);
            }
        }

        public int RCFFuelDepRCFDest2
        {
            get { return (m_Settings != null ? m_Settings.RCFFuelDepRCFDest2 : 0); }
            set
            {
                if (value == RCFFuelDepRCFDest2) return;
                m_Settings.RCFFuelDepRCFDest2 = value;
                IsChanged = true;
                RaisePropertyChanged(() => RCFFuelDepRCFDest2);
            }
        }

        public int RCFFuelDepDest2IfERAEnabled
        {
            get { return (m_Settings != null ? m_Settings.RCFFuelDepDest2IfERAEnabled : 0); }
            set
            {
                if (value == RCFFuelDepDest2IfERAEnabled) return;
                m_Settings.RCFFuelDepDest2IfERAEnabled = value;
                IsChanged = true;
                RaisePropertyChanged(() => RCFFuelDepDest2IfERAEnabled);
            }
        }

        public bool IsRCFERAAirportRequired
        {
            // Reports false when m_Settings is null; DefaultIsRCFERAAirportRequired supplies its
            // default value.
            get { return m_Settings != null && m_Settings.IsRCFERAAirportRequired; }
            set
            {
                if (value == IsRCFERAAirportRequired) return;
                m_Settings.IsRCFERAAirportRequired = value;
                IsChanged = true;
                RaisePropertyChanged(() => IsRCFERAAirportRequired);
            }
        }

        public int RCFFuelDEST2ALTN
        {
            // Reports 0 until settings are loaded.
            get { return (m_Settings != null ? m_Settings.RCFFuelDEST2ALTN : 0); }
            set
            {
                if (value == RCFFuelDEST2ALTN) return;
                m_Settings.RCFFuelDEST2ALTN = value;
                IsChanged = true;
                RaisePropertyChanged(() => RCFFuelDEST2ALTN);
            }
        }
        /// <summary>
        /// Gets/sets Extra Fuel Time
        /// </summary>
        public bool ExtraFuelTimeOn
        {
            // Falls back to false when no settings are loaded.
            get { return m_Settings != null && m_Settings.ExtraFuelTimeOn; }
            set
            {
                if (value == ExtraFuelTimeOn) return;

                m_Settings.ExtraFuelTimeOn = value;
                IsChanged = true;
                RaisePropertyChanged(() => ExtraFuelTimeOn);
            }
        }

        /// <summary>
        /// Gets/sets the currently selected item in the NEO Signature dropdown
        /// </summary>
        public SignatureSettings SignatureSetting
        {
            // With no settings, this returns the enum's zero value, Off.
            get { return (m_Settings == null ? SignatureSettings.Off : m_Settings.SignatureSetting); }
            set
            {
                if (value == SignatureSetting) return;

                m_Settings.SignatureSetting = value;
                IsChanged = true;
                RaisePropertyChanged(() => SignatureSetting);
            }
        }

        /// <summary>
        /// Gets all available values for the dropdown for NEO signature
        /// </summary>
        public ObservableCollection<SignatureSettings> SignatureSettingsValues
        {
            get
            {
                // A new collection is built on each read. Bound item sources therefore get a fresh
                // instance each time the binding re-reads the property.
                return new ObservableCollection<SignatureSettings>(Enum.GetValues(typeof(SignatureSettings)).Cast<SignatureSettings>());
            }
        }

        /// <summary>
        /// Gets/sets MEL services on/off
        /// </summary>
        public bool MelServiceEnabled
        {
            get
            {
                // Reports false when m_Settings is null.
                return (m_Settings != null && m_Settings.MelServiceEnabled);
            }
            set
            {
                if (value == MelServiceEnabled) return;

                m_Settings.MelServiceEnabled = value;
                IsChanged = true;
                RaisePropertyChanged(() => MelServiceEnabled);
            }
        }


        /// <summary>
        /// Gets/sets route DB locking on/off
        /// </summary>
        public bool RouteDatabaseLocking
        {
            get
            {
                // Reports false when no settings are loaded.
                return (m_Settings != null && m_Settings.RouteDatabaseLocking);
            }
            set
            {
                if (value == RouteDatabaseLocking) return;

                m_Settings.RouteDatabaseLocking = value;
                IsChanged = true;
                RaisePropertyChanged(() => RouteDatabaseLocking);
            }
        }
        
        /// <summary>
        /// Gets/sets the type of minimap
        /// </summary>
        public MiniMapTypeSettings SelectedMiniMapType
        {
            // Default is reported until settings are loaded.
            get { return (m_Settings != null ? m_Settings.MiniMapType : MiniMapTypeSettings.Default); }
            set
            {
                // Before settings load, assigning Default matches the fallback and returns early.
                if (value == SelectedMiniMapType) return;

                m_Settings.MiniMapType = value;
                IsChanged = true;
                RaisePropertyChanged(() => SelectedMiniMapType);
            }
        }

        /// <summary>
        /// Gets a list of Minimaps
        /// </summary>
        public List<MiniMapTypeSettings> MiniMapTypes
        {
            get
            {
                // Builds a fresh list on every read, keeping enum value order but skipping one
                // member.
                var list = new List<MiniMapTypeSettings>();
                foreach (var item in Enum.GetValues(typeof(MiniMapTypeSettings)).Cast<MiniMapTypeSettings>().ToList())
                {
                    // None is left out so the user cannot pick it from the list. When there are no
                    // settings, the getter for SelectedMiniMapType reports Default instead.
                    if (!item.Equals(MiniMapTypeSettings.None))
                    {
                        list.Add(item);
                    }
                }
                return list;
            }
        }

        /// <summary>
        /// Gets/sets webservice on/off
        /// </summary>
        public bool UseNewWebservice
        {
            // Reads false when m_Settings is null.
            get
            {
                return (m_Settings != null && m_Settings.UseNewWebservice);
            }
            set
            {
                if (value == UseNewWebservice) return;

                m_Settings.UseNewWebservice = value;
                IsChanged = true;
                RaisePropertyChanged(() => UseNewWebservice);
            }
        }

        /// <summary>
        /// Gets/sets automatic loading of company routes on/off
        /// </summary>
        public bool AutomaticLoadingOfCompanyRoutes
        {
            get
            {
                // Unlike most flags here, this uses || so it reads true when no settings are
                // loaded.
                return (m_Settings == null || m_Settings.AutomaticLoadingOfCompanyRoutes);
            }
            set
            {
                if (value == AutomaticLoadingOfCompanyRoutes) return;

                // With no settings, assigning true returns at the guard because the getter already
                // reports true; only false reaches this write.
                m_Settings.AutomaticLoadingOfCompanyRoutes = value;
                IsChanged = true;
                RaisePropertyChanged(() => AutomaticLoadingOfCompanyRoutes);
            }
        }

        /// <summary>
        /// Gets/sets maximum number of company routes 
        /// </summary>
        public int MaxNumberOfCompanyRoutes
        {
            get
            {
                // Reports 5 routes when no settings are loaded.
                return (m_Settings == null ? 5 : m_Settings.MaxNumberOfCompanyRoutes);
            }
            set
            {
                if (value == MaxNumberOfCompanyRoutes) return;

                m_Settings.MaxNumberOfCompanyRoutes = value;
                IsChanged = true;
                RaisePropertyChanged(() => MaxNumberOfCompanyRoutes);
            }
        }

        /// <summary>
        /// Gets/sets automatic loading of RouteService routes on/off
        /// </summary>
        public bool AutomaticLoadingOfRouteServiceRoutes
        {
            get
            {
                // Also reads true with no settings, matching AutomaticLoadingOfCompanyRoutes.
                return (m_Settings == null || m_Settings.AutomaticLoadingOfRouteServiceRoutes);
            }
            set
            {
                if (value == AutomaticLoadingOfRouteServiceRoutes) return;

                m_Settings.AutomaticLoadingOfRouteServiceRoutes = value;
                IsChanged = true;
                RaisePropertyChanged(() => AutomaticLoadingOfRouteServiceRoutes);
            }
        }

        /// <summary>
        /// Gets/sets maximum number of RouteService routes 
        /// </summary>
        public int MaxNumberOfRouteServiceRoutes
        {
            get
            {
                // Falls back to 5, the same as the company route maximum.
                return (m_Settings == null ? 5 : m_Settings.MaxNumberOfRouteServiceRoutes);
            }
            set
            {
                if (value == MaxNumberOfRouteServiceRoutes) return;

                m_Settings.MaxNumberOfRouteServiceRoutes = value;
                IsChanged = true;
                RaisePropertyChanged(() => MaxNumberOfRouteServiceRoutes);
            }
        }

        /// <summary>
        /// Limit for custom auto routes; unlike the other two route limits, its fallback is 3.
        /// </summary>
        public int MaxNumberOfCustomAutoRoutes
        {
            get
            {
                // With no settings the getter reports 3, so assigning 3 then returns early.
                return (m_Settings == null ? 3 : m_Settings.MaxNumberOfCustomAutoRoutes);
            }
            set
            {
                if (value == MaxNumberOfCustomAutoRoutes) return;

                m_Settings.MaxNumberOfCustomAutoRoutes = value;
                IsChanged = true;
                RaisePropertyChanged(() => MaxNumberOfCustomAutoRoutes);
            }
        }

        /// <summary>
        /// Gets/sets user can select route during route compare
        /// </summary>
        public bool CanSelectRouteDuringRouteCompare
        {
            get
            {
                // Reads true when m_Settings is null.
                return (m_Settings == null || m_Settings.CanSelectRouteDuringRouteCompare);
            }
            set
            {
                if (value == CanSelectRouteDuringRouteCompare) return;

                m_Settings.CanSelectRouteDuringRouteCompare = value;
                IsChanged = true;
                RaisePropertyChanged(() => CanSelectRouteDuringRouteCompare);
            }
        }

        /// <summary>
        /// Gets total route view column names
        /// </summary>
        public ObservableCollection<string> AvailableRouteViewColumnNames
        {
            get
            {
                // The list is built once, on first access, and then cached in the field. Later
                // changes to AvailableRouteViewColumns are not picked up while this instance
                // lives.
                if (m_AvailableRouteViewColumnNames == null)
                {
                    // The setting is split on semicolons and empty pieces are dropped. For
                    // example, "A;;B;" yields the two entries A and B.
                    m_AvailableRouteViewColumnNames = new ObservableCollection<string>(PPS8SettingsManager.Properties.Settings.Default.AvailableRouteViewColumns.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries));
                }

                return m_AvailableRouteViewColumnNames;
            }
        }

        /// <summary>
        /// Gets/sets selected route view column name
        /// </summary>
        public string SelectedRouteViewColumnName
        {
            get
            {
                // RouteNumber is reported as the selected column until settings are loaded.
                return (m_Settings == null ? "RouteNumber" : m_Settings.SelectedRouteViewColumnName);
            }
            set
            {
                // String inequality compares by value and is case-sensitive. A value that differs
                // only in letter case is therefore stored and marks the account changed.
                if (value != SelectedRouteViewColumnName)
                {
                    m_Settings.SelectedRouteViewColumnName = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => SelectedRouteViewColumnName);
                }
            }
        }

        public bool ShouldAddETOPSAirportsAsAdequates
        {
            // Reads false when no settings are loaded, like the other adequate-airport flags
            // below.
            get { return m_Settings != null && m_Settings.ShouldAddETOPSAirportsAsAdequates; }
            set
            {
                if (value == ShouldAddETOPSAirportsAsAdequates) return;

                m_Settings.ShouldAddETOPSAirportsAsAdequates = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldAddETOPSAirportsAsAdequates);
            }
        }

        public bool ShouldAddADEPAirportAsAdequate
        {
            get { return m_Settings != null && m_Settings.ShouldAddADEPAirportAsAdequate; }
            set
            {
                if (value == ShouldAddADEPAirportAsAdequate) return;

                m_Settings.ShouldAddADEPAirportAsAdequate = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldAddADEPAirportAsAdequate);
            }
        }

        public bool ShouldAddDESTAirportAsAdequate
        {
            get { return m_Settings != null && m_Settings.ShouldAddDESTAirportAsAdequate; }
            set
            {
                if (value == ShouldAddDESTAirportAsAdequate) return;

                m_Settings.ShouldAddDESTAirportAsAdequate = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldAddDESTAirportAsAdequate);
            }
        }

        public bool ShouldAllowFilterAdequateAirports
        {
            // The view model name differs from the settings member it maps to,
            // ShouldAllowFilterAdequates.
            get { return m_Settings != null && m_Settings.ShouldAllowFilterAdequates; }
            set
            {
                if (value == ShouldAllowFilterAdequateAirports) return;

                m_Settings.ShouldAllowFilterAdequates = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldAllowFilterAdequateAirports);
            }
        }

        public bool ShouldIncludeRifInAtcFpl
        {
            // The ATC flight plan flags below all read false when no settings are loaded.
            get { return m_Settings != null && m_Settings.ShouldIncludeRifInAtcFpl; }
            set
            {
                if (value == ShouldIncludeRifInAtcFpl) return;

                m_Settings.ShouldIncludeRifInAtcFpl = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldIncludeRifInAtcFpl);
            }
        }

        public bool ShouldIncludeTaxiInAtcFpl
        {
            get { return m_Settings != null && m_Settings.ShouldIncludeTaxiInAtcFpl; }
            set
            {
                if (value == ShouldIncludeTaxiInAtcFpl) return;

                m_Settings.ShouldIncludeTaxiInAtcFpl = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldIncludeTaxiInAtcFpl);
            }
        }

        public bool ShouldIncludeTOWInAtcFpl
        {
            // Reads false until settings are loaded.
            get { return m_Settings != null && m_Settings.ShouldIncludeTOWInAtcFpl; }
            set
            {
                if (value == ShouldIncludeTOWInAtcFpl) return;

                m_Settings.ShouldIncludeTOWInAtcFpl = value;
                IsChanged = true;
                RaisePropertyChanged(() => ShouldIncludeTOWInAtcFpl);
            }
        }

        /// <summary>
        /// Gets/sets the currently selected item in the AutoLogIn Settings dropdown
        /// </summary>
        public AutoLogInSettings AutoLogInSettings
        {
            // With no settings, this returns the zero value of AutoLogInSettings, AllowAutoLogIn,
            // in the same way as SignatureSetting.
            get { return (m_Settings == null ? AutoLogInSettings.AllowAutoLogIn : m_Settings.AutoLogInSettings); }
            set
            {
                // Before settings load, assigning AllowAutoLogIn returns here because it equals
                // the getter's fallback.
                if (value == AutoLogInSettings) return;

                m_Settings.AutoLogInSettings = value;
                IsChanged = true;
                RaisePropertyChanged(() => AutoLogInSettings);
            }
        }
        
        /// <summary>
        /// Gets all available values for the dropdown for AutoLogIn Settings
        /// </summary>
        public ObservableCollection<AutoLogInSettings> AutoLogInSettingsValues
        {
            get
            {
                // Like SignatureSettingsValues, this builds a new collection from all enum values
                // on each read.
                return new ObservableCollection<AutoLogInSettings>(Enum.GetValues(typeof(AutoLogInSettings)).Cast<AutoLogInSettings>());
            }
        }

        /// <summary>
        /// The expanded flags hold panel layout in application settings rather than account
        /// settings. They do not set IsChanged or raise notifications, so expanding or collapsing a
        /// panel never marks the account as changed.
        /// </summary>
        public bool IsPPS8UIFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsPPS8UIFeaturesExpanded; }
            // The setter writes straight into Properties.Settings.Default with no equality guard.
            set { Properties.Settings.Default.IsPPS8UIFeaturesExpanded = value; }
        }

        public bool IsPPS8UIFuelFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsPPS8UIFuelFeaturesExpanded; }
            set { Properties.Settings.Default.IsPPS8UIFuelFeaturesExpanded = value; }
        }

        public bool IsDataEditorFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsDataEditorFeaturesExpanded; }
            set { Properties.Settings.Default.IsDataEditorFeaturesExpanded = value; }
        }

        public bool IsAdequateAirportFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsAdequateAirportFeaturesExpanded; }
            set { Properties.Settings.Default.IsAdequateAirportFeaturesExpanded = value; }
        }

        public bool IsATCFilingFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsATCFilingFeaturesExpanded; }
            set { Properties.Settings.Default.IsATCFilingFeaturesExpanded = value; }
        }

        public bool IsSidStarApproachFeaturesExpanded
        {
            get { return Properties.Settings.Default.IsSidStarApproachFeaturesExpanded; }
            set { Properties.Settings.Default.IsSidStarApproachFeaturesExpanded = value; }
        }

        public bool IsFlightLogDataMainRouteExpanded
        {
            get { return Properties.Settings.Default.IsFlightLogDataMainRouteExpanded; }
            set { Properties.Settings.Default.IsFlightLogDataMainRouteExpanded = value; }
        }

        public bool IsFlightLogDataAlternateRouteExpanded
        {
            get { return Properties.Settings.Default.IsFlightLogDataAlternateRouteExpanded; }
            set { Properties.Settings.Default.IsFlightLogDataAlternateRouteExpanded = value; }
        }

        /// <summary>
        /// Get/ Set Custom Type of flight S name
        /// </summary>
        public string CustomTypeOfFlightS
        {
            get
            {
                // Reports an empty string when no settings are loaded.
                return (this.m_Settings == null) ? string.Empty : this.m_Settings.CustomTypeOfFlightS;
            }
            set
            {
                // With no settings, assigning an empty string matches the fallback and returns. A
                // stored null compared with an empty string counts as different, so that write
                // marks the account changed.
                if (value != this.CustomTypeOfFlightS)
                {
                    this.m_Settings.CustomTypeOfFlightS = value;
                    this.IsChanged = true;
                    this.RaisePropertyChanged(() => this.CustomTypeOfFlightS);
                }
            }
        }

        /// <summary>
        /// Get/ Set Custom Type of flight N name
        /// </summary>
        public string CustomTypeOfFlightN
        {
            get
            {
                return (this.m_Settings == null) ? string.Empty : this.m_Settings.CustomTypeOfFlightN;
            }
            set
            {
                // Same value-based string guard as CustomTypeOfFlightS.
                if (value != this.CustomTypeOfFlightN)
                {
                    this.m_Settings.CustomTypeOfFlightN = value;
                    this.IsChanged = true;
                    this.RaisePropertyChanged(() => this.CustomTypeOfFlightN);
                }
            }
        }

        /// <summary>
        /// Get/ Set Custom Type of flight M name
        /// </summary>
        public string CustomTypeOfFlightM
        {
            get
            {
                return (this.m_Settings == null) ? string.Empty : this.m_Settings.CustomTypeOfFlightM;
            }
            set
            {
                // Same value-based string guard as CustomTypeOfFlightS.
                if (value != this.CustomTypeOfFlightM)
                {
                    this.m_Settings.CustomTypeOfFlightM = value;
                    this.IsChanged = true;
                    this.RaisePropertyChanged(() => this.CustomTypeOfFlightM);
                }
            }
        }

        /// <summary>
        /// Get/ Set Custom Type of flight G name
        /// </summary>
        public string CustomTypeOfFlightG
        {
            get
            {
                return (this.m_Settings == null) ? string.Empty : this.m_Settings.CustomTypeOfFlightG;
            }
            set
            {
                // Same value-based string guard as CustomTypeOfFlightS.
                if (value != this.CustomTypeOfFlightG)
                {
                    this.m_Settings.CustomTypeOfFlightG = value;
                    this.IsChanged = true;
                    this.RaisePropertyChanged(() => this.CustomTypeOfFlightG);
                }
            }
        }
    }
}
