/*
 * Exposes feature settings held in m_Settings as bindable view-model properties for a settings
 * screen. These cover route procedure options, the collapse states of route sections, and how
 * individual fields are shown or edited. Each property reads m_Settings when it is present and
 * otherwise returns a fixed default. Each setter writes back only when the new value differs from
 * what the getter currently reports, then sets IsChanged and raises a change notification for that
 * property. Pairs of stored visible/editable flags, or per-CSV flags, are folded into one enum
 * value for a drop-down, and the setters split that value back into the flags; the fuel alias
 * getters also normalise the stored alias against UseEasaFuelScheme as they read it.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace PPS8SettingsManager.ViewModels
{
    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
		/// <summary>
		/// Free-text value passed straight through to m_Settings; with no settings object it reads
		/// as an empty string, not null.
		/// </summary>
		public string CustomTypeOfFlightX
		{
			get => m_Settings != null ? m_Settings.CustomTypeOfFlightX : string.Empty;
			set
			{
				// The comparison goes through the getter, so writing the value already shown is a
				// no-op: IsChanged stays as it was and no notification is raised. Every setter in
				// this class follows this rule.
				if (value != CustomTypeOfFlightX)
				{
					m_Settings.CustomTypeOfFlightX = value;
					// IsChanged is set before the notification, so anything reacting to the
					// notification already sees the view model as modified.
					IsChanged = true;
					RaisePropertyChanged(() => CustomTypeOfFlightX);
				}
			}
		}

		/// <summary>
		/// Reads false when no settings are loaded; the next two procedure flags share this default
		/// and map one-to-one onto same-named members.
		/// </summary>
		public bool ShouldUseMissedApproachForAlternateRoutes
		{
			get => m_Settings != null ? m_Settings.ShouldUseMissedApproachForAlternateRoutes : false;
			set
			{
				if (value != ShouldUseMissedApproachForAlternateRoutes)
				{
					m_Settings.ShouldUseMissedApproachForAlternateRoutes = value;
					IsChanged = true;
					RaisePropertyChanged(() => ShouldUseMissedApproachForAlternateRoutes);
				}
			}
		}

		public bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARs
		{
			get => m_Settings != null ? m_Settings.AllowUsingEnrouteTransitionApproachesInsteadOfSTARs : false;
			set
			{
				if (value != AllowUsingEnrouteTransitionApproachesInsteadOfSTARs)
				{
					m_Settings.AllowUsingEnrouteTransitionApproachesInsteadOfSTARs = value;
					IsChanged = true;
					RaisePropertyChanged(() => AllowUsingEnrouteTransitionApproachesInsteadOfSTARs);
				}
			}
		}

		public bool ShouldAlwaysConnectApproachesToStars
		{
			get => m_Settings != null ? m_Settings.ShouldAlwaysConnectApproachesToStars : false;
			set
			{
				if (value != ShouldAlwaysConnectApproachesToStars)
				{
					m_Settings.ShouldAlwaysConnectApproachesToStars = value;
					IsChanged = true;
					RaisePropertyChanged(() => ShouldAlwaysConnectApproachesToStars);
				}
			}
		}

        /// <summary>
        /// The property name differs from the stored member it maps to,
        /// SaveSIDIdentInRouteDatabase. Unlike the procedure flags, it reads true when no settings
        /// object is present.
        /// </summary>
        public bool SaveSIDIdentSeperatelyInRouteDatabase
		{
			get => m_Settings != null ? m_Settings.SaveSIDIdentInRouteDatabase : true;
			set
			{
				if (value != SaveSIDIdentSeperatelyInRouteDatabase)
				{
                    m_Settings.SaveSIDIdentInRouteDatabase = value;
					IsChanged = true;
					RaisePropertyChanged(() => SaveSIDIdentSeperatelyInRouteDatabase);
				}
			}
		}

        /// <summary>
        /// Same mapping and the same true default as the SID property above, stored in
        /// SaveSTARIdentInRouteDatabase.
        /// </summary>
        public bool SaveSTARIdentSeperatelyInRouteDatabase
		{
			get => m_Settings != null ? m_Settings.SaveSTARIdentInRouteDatabase : true;
			set
			{
				if (value != SaveSTARIdentSeperatelyInRouteDatabase)
				{
                    m_Settings.SaveSTARIdentInRouteDatabase = value;
					IsChanged = true;
					RaisePropertyChanged(() => SaveSTARIdentSeperatelyInRouteDatabase);
				}
			}
		}

        /// <summary>
        /// The four collapse flags from here on map one-to-one onto same-named members and read
        /// false without settings.
        /// </summary>
        public bool MainRouteSIDCollapsed
		{
			get => m_Settings != null ? m_Settings.MainRouteSIDCollapsed : false;
			set
			{
				if (value != MainRouteSIDCollapsed)
				{
                    m_Settings.MainRouteSIDCollapsed = value;
					IsChanged = true;
					RaisePropertyChanged(() => MainRouteSIDCollapsed);
				}
			}
		}

        public bool MainRouteSTARCollapsed
		{
			get => m_Settings != null ? m_Settings.MainRouteSTARCollapsed : false;
			set
			{
				if (value != MainRouteSTARCollapsed)
				{
                    m_Settings.MainRouteSTARCollapsed = value;
					IsChanged = true;
					RaisePropertyChanged(() => MainRouteSTARCollapsed);
				}
			}
		}

        /// <summary>
        /// The name pairs SID with MissedApproach, and the stored member carries the same name, so
        /// this and the alternate STAR flag are two separate settings.
        /// </summary>
        public bool AlternateRouteSIDMissedApproachCollapsed
		{
            get => m_Settings != null ? m_Settings.AlternateRouteSIDMissedApproachCollapsed : false;
			set
			{
                if (value != AlternateRouteSIDMissedApproachCollapsed)
				{
                    m_Settings.AlternateRouteSIDMissedApproachCollapsed = value;
					IsChanged = true;
					RaisePropertyChanged(() => AlternateRouteSIDMissedApproachCollapsed);
				}
			}
		}

        public bool AlternateRouteSTARCollapsed
		{
			get => m_Settings != null ? m_Settings.AlternateRouteSTARCollapsed : false;
			set
			{
				if (value != AlternateRouteSTARCollapsed)
				{
					m_Settings.AlternateRouteSTARCollapsed = value;
					IsChanged = true;
					RaisePropertyChanged(() => AlternateRouteSTARCollapsed);
				}
			}
		}

        /// <summary>
        /// Built afresh from Enum.GetValues on every read, so each read yields a new collection
        /// holding every HiddenVisibleSettings member in the order Enum.GetValues returns them.
        /// </summary>
        public ObservableCollection<HiddenVisibleSettings> HiddenVisibleSettingsValues
        {
            get => new ObservableCollection<HiddenVisibleSettings>(Enum.GetValues(typeof(HiddenVisibleSettings)).Cast<HiddenVisibleSettings>());
        }

        /// <summary>
        /// Maps the single stored bool to the drop-down enum: true reads as Visible, and false or
        /// no settings reads as Hidden.
        /// </summary>
        public HiddenVisibleSettings IsolatedAerodromePNRSettings
        {
            get
            {
                var hiddenVisibleSettings = HiddenVisibleSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleSettings = HiddenVisibleSettings.Hidden;
                    if (m_Settings.IsolatedAerodromePNRVisible)
                    {
                        hiddenVisibleSettings = HiddenVisibleSettings.Visible;
                    }
                }

                return hiddenVisibleSettings;
            }
            set
            {
                if (value != IsolatedAerodromePNRSettings)
                {
                    // The flag is cleared first and set again only for Visible, so any other enum
                    // value, Hidden included, stores false.
                    m_Settings.IsolatedAerodromePNRVisible = false;
                    if (value.Equals(HiddenVisibleSettings.Visible))
                    {
                        m_Settings.IsolatedAerodromePNRVisible = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => IsolatedAerodromePNRSettings);
                }
            }
        }

        /// <summary>
        /// Same two-way mapping as IsolatedAerodromePNRSettings. The getter starts from Visible and
        /// drops to Hidden when the stored flag is false, which gives the same result as testing
        /// for true.
        /// </summary>
        public HiddenVisibleSettings AirportBelowMinReqRwyLengthSettings
        {
            get
            {
                var hiddenVisibleSettings = HiddenVisibleSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleSettings = HiddenVisibleSettings.Visible;
                    if (!m_Settings.AirportBelowMinReqRwyLengthVisible)
                    {
                        hiddenVisibleSettings = HiddenVisibleSettings.Hidden;
                    }
                }

                return hiddenVisibleSettings;
            }
            set
            {
                if (value != AirportBelowMinReqRwyLengthSettings)
                {
                    m_Settings.AirportBelowMinReqRwyLengthVisible = false;
                    if (value.Equals(HiddenVisibleSettings.Visible))
                    {
                        m_Settings.AirportBelowMinReqRwyLengthVisible = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => AirportBelowMinReqRwyLengthSettings);
                }
            }
        }

        public HiddenVisibleSettings ClimbDescendSpeedsHideSettings
        {
            get
            {
                var hiddenVisibleSettings = HiddenVisibleSettings.Hidden;

                if (m_Settings != null)
                {
                    // The stored setting means "hide", so it is inverted here: hidden speeds report Hidden, shown speeds report Visible
                    hiddenVisibleSettings = HiddenVisibleSettings.Visible;
                    if (m_Settings.ClimbDescendSpeedsHide)
                    {
                        hiddenVisibleSettings = HiddenVisibleSettings.Hidden;
                    }
                }

                return hiddenVisibleSettings;
            }
            set
            {
                if (value != ClimbDescendSpeedsHideSettings)
                {
                    // Inverse of the getter: the hide flag starts true and is cleared only for
                    // Visible. For example, choosing Hidden stores ClimbDescendSpeedsHide = true.
                    m_Settings.ClimbDescendSpeedsHide = true;
                    if (value.Equals(HiddenVisibleSettings.Visible))
                    {
                        m_Settings.ClimbDescendSpeedsHide = false;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => ClimbDescendSpeedsHideSettings);
                }
            }
        }

        /// <summary>
        /// Same fresh-per-read list as HiddenVisibleSettingsValues, for the three-state enum used
        /// by the field settings below.
        /// </summary>
        public ObservableCollection<HiddenVisibleEditableSettings> HiddenVisibleEditableSettingsValues
        {
            get => new ObservableCollection<HiddenVisibleEditableSettings>(Enum.GetValues(typeof(HiddenVisibleEditableSettings)).Cast<HiddenVisibleEditableSettings>());
        }

        /// <summary>
        /// Folds two stored flags into one value. Visible true with Editable true gives
        /// VisibleAndEditable, and Visible true with Editable false gives Visible. Visible false
        /// gives Hidden whatever Editable holds, so a stored Editable without Visible is never
        /// reported.
        /// </summary>
        public HiddenVisibleEditableSettings FuelAndSpeedBiasSettings
        {
            get
            {
                var hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;
                    if (m_Settings.FuelAndSpeedBiasVisible && m_Settings.FuelAndSpeedBiasEditable)
                    {
                        hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.FuelAndSpeedBiasVisible)
                        {
                            hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }

                return hiddenVisibleEditableSettings;
            }
            set
            {
                if (value != FuelAndSpeedBiasSettings)
                {
                    // Both flags are reset before the chosen state is applied. The pair therefore
                    // ends in one of three combinations: false/false for Hidden or any value not
                    // matched below, true/false for Visible, and true/true for VisibleAndEditable.
                    m_Settings.FuelAndSpeedBiasVisible = false;
                    m_Settings.FuelAndSpeedBiasEditable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        m_Settings.FuelAndSpeedBiasVisible = true;
                        m_Settings.FuelAndSpeedBiasEditable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        m_Settings.FuelAndSpeedBiasVisible = true;
                        m_Settings.FuelAndSpeedBiasEditable = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => FuelAndSpeedBiasSettings);
                }
            }
        }

        /// <summary>
        /// Same folding and resetting as FuelAndSpeedBiasSettings, applied to the taxi fuel/time
        /// flags.
        /// </summary>
        public HiddenVisibleEditableSettings TaxiFuelTimeSettings
        {
            get
            {
                var hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;
                    if (m_Settings.TaxiFuelTimeVisible && m_Settings.TaxiFuelTimeEditable)
                    {
                        hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.TaxiFuelTimeVisible)
                        {
                            hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }

                return hiddenVisibleEditableSettings;
            }
            set
            {
                if (value != TaxiFuelTimeSettings)
                {
                    m_Settings.TaxiFuelTimeVisible = false;
                    m_Settings.TaxiFuelTimeEditable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        m_Settings.TaxiFuelTimeVisible = true;
                        m_Settings.TaxiFuelTimeEditable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        m_Settings.TaxiFuelTimeVisible = true;
                        m_Settings.TaxiFuelTimeEditable = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => TaxiFuelTimeSettings);
                }
            }
        }

        /// <summary>
        /// Unlike FuelAndSpeedBiasSettings, the editable flag wins here: Editable true reads as
        /// VisibleAndEditable even when Visible is false. Without settings the default is Visible
        /// rather than Hidden.
        /// </summary>
        public HiddenVisibleEditableSettings CommercialFlightNoSettings
        {
            get
            {
                if (m_Settings == null)
                    return HiddenVisibleEditableSettings.Visible;
                if (m_Settings.CommercialFlightNoEditable)
                    return HiddenVisibleEditableSettings.VisibleAndEditable;
                else if (!m_Settings.CommercialFlightNoVisible)
                    return HiddenVisibleEditableSettings.Hidden;
                else
                    return HiddenVisibleEditableSettings.Visible;
            }
            set
            {
                // The early return keeps an unchanged selection from marking the view model as
                // modified.
                if (value == CommercialFlightNoSettings)
                    return;

                // A value outside the three listed members matches no case. The flags then keep
                // their old values, but IsChanged is still set and the notification still raised.
                switch (value)
                {
                    case HiddenVisibleEditableSettings.Visible:
                        m_Settings.CommercialFlightNoVisible = true;
                        m_Settings.CommercialFlightNoEditable = false;
                        break;
                    case HiddenVisibleEditableSettings.VisibleAndEditable:
                        m_Settings.CommercialFlightNoVisible = true;
                        m_Settings.CommercialFlightNoEditable = true;
                        break;
                    case HiddenVisibleEditableSettings.Hidden:
                        m_Settings.CommercialFlightNoVisible = false;
                        m_Settings.CommercialFlightNoEditable = false;
                        break;
                }

                IsChanged = true;
                RaisePropertyChanged(() => CommercialFlightNoSettings);
            }
        }

        /// <summary>
        /// The editable flag takes priority as in CommercialFlightNoSettings, so Editable true with
        /// Visible false reads as VisibleAndEditable. The default without settings is Hidden.
        /// </summary>
        public HiddenVisibleEditableSettings CompanyFuelSettings
        {
            get
            {
                if (m_Settings == null)
                    return HiddenVisibleEditableSettings.Hidden;
                if (m_Settings.CompanyFuelEditable)
                    return HiddenVisibleEditableSettings.VisibleAndEditable;
                else if (m_Settings.CompanyFuelVisible)
                    return HiddenVisibleEditableSettings.Visible;
                else return HiddenVisibleEditableSettings.Hidden;
            }
            set
            {
                if (value != CompanyFuelSettings)
                {
                    m_Settings.CompanyFuelVisible = false;
                    m_Settings.CompanyFuelEditable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        m_Settings.CompanyFuelVisible = true;
                        m_Settings.CompanyFuelEditable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        m_Settings.CompanyFuelVisible = true;
                        m_Settings.CompanyFuelEditable = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => CompanyFuelSettings);
                }
            }
        }

        /// <summary>
        /// The caption follows UseEasaFuelScheme: "Extra" under the EASA scheme and "Company"
        /// otherwise, the same strings GetCompanyFuelDefaultAlias returns.
        /// </summary>
        public string CompanyFuelLabel => UseEasaFuelScheme ? "Extra" : "Company";
        /// <summary>
        /// Reading this property can also write to m_Settings, as the branches below show.
        /// </summary>
        public string CompanyFuelAlias
        {
            get
            {
                if (m_Settings == null)
                    return GetCompanyFuelDefaultAlias(UseEasaFuelScheme);
                else
                {
                    // A null or empty stored alias is replaced with the current scheme's default
                    // and kept in settings. This write bypasses the setter, so IsChanged is not
                    // set and no notification is raised.
                    if (string.IsNullOrEmpty(m_Settings.CompanyFuelAlias))
                    {
                        m_Settings.CompanyFuelAlias = GetCompanyFuelDefaultAlias(UseEasaFuelScheme);
                    }
                    else
                    {
                        // An alias equal to the other scheme's default counts as an untouched
                        // default and is switched to the current one. With UseEasaFuelScheme true
                        // the default is "Extra", so a stored "Company" becomes "Extra". A custom
                        // alias such as "Ops" matches neither default and is kept.
                        if (m_Settings.CompanyFuelAlias == GetCompanyFuelDefaultAlias(!UseEasaFuelScheme))
                            m_Settings.CompanyFuelAlias = GetCompanyFuelDefaultAlias(UseEasaFuelScheme);
                    }

                    return m_Settings.CompanyFuelAlias;
                }
            }
            set
            {
                // The comparison runs the normalising getter first, so an empty stored alias has
                // already been replaced by the default before the new value is compared with it.
                if (value != CompanyFuelAlias)
                {
                    m_Settings.CompanyFuelAlias = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => CompanyFuelAlias);
                }
            }
        }

        /// <summary>
        /// Returns the default alias for the given scheme. CompanyFuelAlias calls it with both the
        /// current flag and its negation to tell a default from a custom alias.
        /// </summary>
        private string GetCompanyFuelDefaultAlias(bool useEasaFuelScheme)
        {
            return useEasaFuelScheme ? "Extra" : "Company";
        }

        /// <summary>
        /// Same mapping as CompanyFuelSettings: the editable flag wins, and the value is Hidden
        /// when no settings are loaded.
        /// </summary>
        public HiddenVisibleEditableSettings HoldingFuelSettings
        {
            get
            {
                if (m_Settings == null)
                    return HiddenVisibleEditableSettings.Hidden;
                if (m_Settings.HoldingFuelEditable)
                    return HiddenVisibleEditableSettings.VisibleAndEditable;
                else if (m_Settings.HoldingFuelVisible)
                    return HiddenVisibleEditableSettings.Visible;
                else return HiddenVisibleEditableSettings.Hidden;
            }
            set
            {
                if (value != HoldingFuelSettings)
                {
                    m_Settings.HoldingFuelVisible = false;
                    m_Settings.HoldingFuelEditable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        m_Settings.HoldingFuelVisible = true;
                        m_Settings.HoldingFuelEditable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        m_Settings.HoldingFuelVisible = true;
                        m_Settings.HoldingFuelEditable = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => HoldingFuelSettings);
                }
            }
        }

        public string HoldingFuelLabel => "Holding";

        /// <summary>
        /// Uses the same normalising getter pattern as CompanyFuelAlias, writing to m_Settings
        /// without setting IsChanged.
        /// </summary>
        public string HoldingFuelAlias
        {
            get
            {
                if (m_Settings == null)
                    return GetHoldingFuelDefaultAlias(UseEasaFuelScheme);
                else
                {
                    if (string.IsNullOrEmpty(m_Settings.HoldingFuelAlias))
                    {
                        m_Settings.HoldingFuelAlias = GetHoldingFuelDefaultAlias(UseEasaFuelScheme);
                    }
                    else
                    {
                        // GetHoldingFuelDefaultAlias returns "Holding" for both flag values, so
                        // this branch only re-stores the same string. In effect the getter only
                        // fills an empty alias.
                        if (m_Settings.HoldingFuelAlias == GetHoldingFuelDefaultAlias(!UseEasaFuelScheme))
                            m_Settings.HoldingFuelAlias = GetHoldingFuelDefaultAlias(UseEasaFuelScheme);
                    }

                    return m_Settings.HoldingFuelAlias;
                }
            }
            set
            {
                if (value != HoldingFuelAlias)
                {
                    m_Settings.HoldingFuelAlias = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => HoldingFuelAlias);
                }
            }
        }

        /// <summary>
        /// The flag is not read; the default is "Holding" under either scheme.
        /// </summary>
        private string GetHoldingFuelDefaultAlias(bool useEasaFuelScheme)
        {
            return "Holding";
        }

        /// <summary>
        /// Both captions switch wording with UseEasaFuelScheme: "Discretionary" under EASA and
        /// "Extra" otherwise.
        /// </summary>
        public string ExtraFuelTimeSpecLabel => UseEasaFuelScheme ? "Discretionary Fuel time spec on" : "Extra Fuel time spec on";
        public string ExtraFuelLabel => UseEasaFuelScheme ? "Discretionary" : "Extra";
        /// <summary>
        /// Normalises like CompanyFuelAlias. With UseEasaFuelScheme false, a stored "Discretionary"
        /// is rewritten to "Extra"; with it true, a stored "Extra" becomes "Discretionary".
        /// </summary>
        public string ExtraFuelAlias
        {
            get
            {
                if (m_Settings == null)
                    return GetExtraFuelDefaultAlias(UseEasaFuelScheme);
                else
                {
                    if (string.IsNullOrEmpty(m_Settings.ExtraFuelAlias))
                    {
                        m_Settings.ExtraFuelAlias = GetExtraFuelDefaultAlias(UseEasaFuelScheme);
                    }
                    else
                    {
                        if (m_Settings.ExtraFuelAlias == GetExtraFuelDefaultAlias(!UseEasaFuelScheme))
                            m_Settings.ExtraFuelAlias = GetExtraFuelDefaultAlias(UseEasaFuelScheme);
                    }

                    return m_Settings.ExtraFuelAlias;
                }
            }
            set
            {
                // As with the other aliases, the new value is compared with the already-normalised
                // alias, not with the raw stored string.
                if (value != ExtraFuelAlias)
                {
                    m_Settings.ExtraFuelAlias = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => ExtraFuelAlias);
                }
            }
        }

        /// <summary>
        /// The parameter name differs from the other alias helpers, but ExtraFuelAlias passes it
        /// UseEasaFuelScheme or its negation just the same.
        /// </summary>
        private string GetExtraFuelDefaultAlias(bool useEasaOpsAltnFuelRules)
        {
            return useEasaOpsAltnFuelRules ? "Discretionary" : "Extra";
        }

        /// <summary>
        /// Same two-flag folding as FuelAndSpeedBiasSettings: Visible is required for either
        /// visible state, so a stored Editable alone reads as Hidden.
        /// </summary>
        public HiddenVisibleEditableSettings DryOperatingMassSettings
        {
            get
            {
                var hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;
                    if (m_Settings.IsDryOperatingMassVisible && m_Settings.IsDryOperatingMassEditable)
                    {
                        hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDryOperatingMassVisible)
                        {
                            hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }

                return hiddenVisibleEditableSettings;
            }
            set
            {
                // The dry operating mass flags are reset and reapplied together, giving the same
                // three combinations as FuelAndSpeedBiasSettings.
                if (value != DryOperatingMassSettings)
                {
                    m_Settings.IsDryOperatingMassVisible = false;
                    m_Settings.IsDryOperatingMassEditable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        m_Settings.IsDryOperatingMassVisible = true;
                        m_Settings.IsDryOperatingMassEditable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        m_Settings.IsDryOperatingMassVisible = true;
                        m_Settings.IsDryOperatingMassEditable = true;
                    }

                    IsChanged = true;
                    RaisePropertyChanged(() => DryOperatingMassSettings);
                }
            }
        }

        /// <summary>
        /// These flags are kept per CSV file name through IsDataEditorCsvVisible and
        /// IsDataEditorCsvEditable rather than as dedicated members. The key is "acconfig.csv", and
        /// the getter and setter must use the same string to address the same entry.
        /// </summary>
        public HiddenVisibleEditableSettings AcConfigSettings
        {
            get
            {
                var hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;
                    var csvType = "acconfig.csv";
                    // The visible check repeats in the else branch, so a visible-but-not-editable
                    // entry reads as Visible and anything not visible reads as Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(csvType) && m_Settings.IsDataEditorCsvEditable(csvType))
                    {
                        hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(csvType))
                        {
                            hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }

                return hiddenVisibleEditableSettings;
            }
            set
            {
                if (value != AcConfigSettings)
                {
                    // Both flags are worked out first and then written with the two setter calls.
                    // Hidden, or any value not matched below, therefore writes false for both.
                    bool visible = false;
                    bool editable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        visible = true;
                        editable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        visible = true;
                        editable = true;
                    }

                    var csvType = "acconfig.csv";
                    m_Settings.SetDataEditorCsvVisible(csvType, visible);
                    m_Settings.SetDataEditorCsvEditable(csvType, editable);

                    IsChanged = true;
                    RaisePropertyChanged(() => AcConfigSettings);
                }
            }
        }

        /// <summary>
        /// Same folding and writing as AcConfigSettings, keyed by "addinfo.csv".
        /// </summary>
        public HiddenVisibleEditableSettings AddInfoSettings
        {
            get
            {
                var hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Hidden;
                    var csvType = "addinfo.csv";
                    if (m_Settings.IsDataEditorCsvVisible(csvType) && m_Settings.IsDataEditorCsvEditable(csvType))
                    {
                        hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(csvType))
                        {
                            hiddenVisibleEditableSettings = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }

                return hiddenVisibleEditableSettings;
            }
            set
            {
                if (value != AddInfoSettings)
                {
                    bool visible = false;
                    bool editable = false;
                    if (value.Equals(HiddenVisibleEditableSettings.Visible))
                    {
                        visible = true;
                        editable = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                    {
                        visible = true;
                        editable = true;
                    }

                    // This key must match the one in the getter; a different string would store
                    // the flags under another entry while the getter keeps reading the old one.
                    var csvType = "addinfo.csv";
                    m_Settings.SetDataEditorCsvVisible(csvType, visible);
                    m_Settings.SetDataEditorCsvEditable(csvType, editable);
                    IsChanged = true;
                    RaisePropertyChanged(() => AddInfoSettings);
                }
            }
        }
    }
}
