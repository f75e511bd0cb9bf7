/*
 * Converts between the settings object held in m_Settings and the values a features screen binds
 * to. It covers three groups: a Hidden, Visible or VisibleAndEditable level for each of nine CSV
 * files in the data editor, the fuel-check type and its threshold, and the URF ID fields. Each
 * three-state level is worked out from, and written back to, a pair of visible and editable flags.
 * Getters read m_Settings live and fall back to a default when it is null. Setters write through
 * to m_Settings, set IsChanged and raise PropertyChanged. The fuel-check threshold is clamped to a
 * range chosen by the current fuel-check type, so the type has to be set before the value.
 */
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using GalaSoft.MvvmLight;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PPS8SettingsManager.ViewModels
{
    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
        #region PRICE

        /// <summary>
        /// Access level of ppsprice.csv in the data editor. It has no backing field: each read
        /// rebuilds it from the two flags stored under that file name in m_Settings.
        /// </summary>
        public HiddenVisibleEditableSettings PpsPriceSettings
        {
            get
            {
                // Hidden is the result when m_Settings is null and when no branch below matches.
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSPrice_filename = "ppsprice.csv";
                    // The check for both flags comes first because a visible-only test would also
                    // match this case and give the weaker Visible level.
                    if (m_Settings.IsDataEditorCsvVisible(PPSPrice_filename) && m_Settings.IsDataEditorCsvEditable(PPSPrice_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        // Worked cases: visible true and editable false gives Visible. Visible
                        // false and editable true reaches neither branch and stays Hidden, so the
                        // editable flag alone never makes the file appear.
                        if (m_Settings.IsDataEditorCsvVisible(PPSPrice_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // The comparison uses the getter, which reads the stored flags. Assigning the
                // level already in effect therefore writes nothing, leaves IsChanged untouched and
                // raises no notification, so a binding echoing the value back does not loop.
                if (value == PpsPriceSettings) return;
                var visible = false;
                var editable = false;
                // Only Visible and VisibleAndEditable turn flags on. Hidden, or any other value,
                // keeps both flags false, which the getter reads back as Hidden.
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
                // This name must match the getter's exactly, because both flags are stored and
                // looked up by this file name.
                string PPSPrice_filename = "ppsprice.csv";
                // Visible is written before editable. Both are always written, so a lower level
                // clears a flag that a higher one had set.
                m_Settings.SetDataEditorCsvVisible(PPSPrice_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSPrice_filename, editable);
                // IsChanged is set before the notification, so any handler of that notification
                // already sees the model marked as changed.
                IsChanged = true;
                // The lambda overload of the MvvmLight method takes the property name from the
                // expression, so the notification stays matched if the property is renamed.
                RaisePropertyChanged(() => PpsPriceSettings);
            }
        }

        #endregion

        #region RAIM

        /// <summary>
        /// Access level of raim.csv, using the same two-flag mapping and write-through behaviour as
        /// the price setting.
        /// </summary>
        public HiddenVisibleEditableSettings RaimSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSRaim_filename = "raim.csv";
                    // For example, stored flags visible=true and editable=true give
                    // VisibleAndEditable. Turning off only editable would then give Visible on the
                    // next read.
                    if (m_Settings.IsDataEditorCsvVisible(PPSRaim_filename) && m_Settings.IsDataEditorCsvEditable(PPSRaim_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSRaim_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Returns early when the requested level equals the one derived from the stored
                // flags, so repeated assignments cause no change marking.
                if (value == RaimSettings) return;
                var visible = false;
                var editable = false;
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
                // Same file name as the getter; a mismatch would write flags that the getter never
                // reads.
                string PPSRaim_filename = "raim.csv";
                m_Settings.SetDataEditorCsvVisible(PPSRaim_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSRaim_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => RaimSettings);
            }
        }

        #endregion

        #region RMK18

        /// <summary>
        /// Access level of rmk18.csv, derived from and stored as two per-file flags in m_Settings.
        /// </summary>
        public HiddenVisibleEditableSettings Rmk18Settings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSRmk18_filename = "rmk18.csv";
                    // Both flags true gives VisibleAndEditable. Visible alone is handled in the
                    // else branch below.
                    if (m_Settings.IsDataEditorCsvVisible(PPSRmk18_filename) && m_Settings.IsDataEditorCsvEditable(PPSRmk18_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSRmk18_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Same no-op guard as the other per-file levels, comparing against the live
                // getter.
                if (value == Rmk18Settings) return;
                var visible = false;
                var editable = false;
                // Setting Visible writes editable=false explicitly, so a file that was editable
                // becomes read-only.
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
                // File name key shared with the getter above.
                string PPSRmk18_filename = "rmk18.csv";
                m_Settings.SetDataEditorCsvVisible(PPSRmk18_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSRmk18_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => Rmk18Settings);
            }
        }

        #endregion

        #region SIDSTARAVLB

        /// <summary>
        /// Access level of sidstaravlb.csv in the data editor.
        /// </summary>
        public HiddenVisibleEditableSettings SidStarAvlbSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSSidStarAvlb_filename = "sidstaravlb.csv";
                    // Worked case: visible=false and editable=false skips both branches and stays
                    // Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(PPSSidStarAvlb_filename) && m_Settings.IsDataEditorCsvEditable(PPSSidStarAvlb_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSSidStarAvlb_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Skips the write, the change flag and the notification when the level is
                // unchanged.
                if (value == SidStarAvlbSettings) return;
                var visible = false;
                var editable = false;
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
                // Both flags for this file are written on every real change, even when one of them
                // already holds the needed value.
                string PPSSidStarAvlb_filename = "sidstaravlb.csv";
                m_Settings.SetDataEditorCsvVisible(PPSSidStarAvlb_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSSidStarAvlb_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => SidStarAvlbSettings);
            }
        }

        #endregion

        #region STDFUEL

        /// <summary>
        /// Access level of stdfuel.csv, mapped from its visible and editable flags.
        /// </summary>
        public HiddenVisibleEditableSettings StdFuelSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSStdFuel_filename = "stdfuel.csv";
                    // Requires both flags for the editable level; editable without visible still
                    // falls through to Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(PPSStdFuel_filename) && m_Settings.IsDataEditorCsvEditable(PPSStdFuel_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSStdFuel_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Unchanged level means no write and no notification.
                if (value == StdFuelSettings) return;
                var visible = false;
                var editable = false;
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
                // Key must match the getter's stdfuel.csv for the round trip to hold.
                string PPSStdFuel_filename = "stdfuel.csv";
                m_Settings.SetDataEditorCsvVisible(PPSStdFuel_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSStdFuel_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => StdFuelSettings);
            }
        }

        #endregion

        #region STDALT

        /// <summary>
        /// Access level of stdalt.csv in the data editor.
        /// </summary>
        public HiddenVisibleEditableSettings StdAltSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSStdAlt_filename = "stdalt.csv";
                    // Same precedence as the other files: first both flags, then visible alone,
                    // else Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(PPSStdAlt_filename) && m_Settings.IsDataEditorCsvEditable(PPSStdAlt_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSStdAlt_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Compares against the stored state, not a cached value, so an outside change to
                // m_Settings is taken into account.
                if (value == StdAltSettings) return;
                var visible = false;
                var editable = false;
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
                // Writes both flags under stdalt.csv.
                string PPSStdAlt_filename = "stdalt.csv";
                m_Settings.SetDataEditorCsvVisible(PPSStdAlt_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSStdAlt_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => StdAltSettings);
            }
        }

        #endregion

        #region STDVIANOTVIA

        /// <summary>
        /// Access level of stdvianotvia.csv.
        /// </summary>
        public HiddenVisibleEditableSettings StdVianotviaSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSStdVianoTvia_filename = "stdvianotvia.csv";
                    // The local name differs in case from the property, but only the string value
                    // serves as the key.
                    if (m_Settings.IsDataEditorCsvVisible(PPSStdVianoTvia_filename) && m_Settings.IsDataEditorCsvEditable(PPSStdVianoTvia_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSStdVianoTvia_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // No-op when the requested level is already stored.
                if (value == StdVianotviaSettings) return;
                var visible = false;
                var editable = false;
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
                // The literal here must stay identical to the one in the getter.
                string PPSStdVianoTvia_filename = "stdvianotvia.csv";
                m_Settings.SetDataEditorCsvVisible(PPSStdVianoTvia_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSStdVianoTvia_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => StdVianotviaSettings);
            }
        }

        #endregion

        #region TAXI
        /// <summary>
        /// Access level of taxi.csv.
        /// </summary>
        public HiddenVisibleEditableSettings TaxiSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSTaxi_filename = "taxi.csv";
                    // Both flags true gives VisibleAndEditable; visible alone gives Visible.
                    if (m_Settings.IsDataEditorCsvVisible(PPSTaxi_filename) && m_Settings.IsDataEditorCsvEditable(PPSTaxi_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSTaxi_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Guard against writing the same level again.
                if (value == TaxiSettings) return;
                var visible = false;
                var editable = false;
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
                // Per-file flags for taxi.csv.
                string PPSTaxi_filename = "taxi.csv";
                m_Settings.SetDataEditorCsvVisible(PPSTaxi_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSTaxi_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => TaxiSettings);
            }
        }
        #endregion

        #region USERAPT
        /// <summary>
        /// Access level of userapt.csv.
        /// </summary>
        public HiddenVisibleEditableSettings UserAptSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSUserapt_filename = "userapt.csv";
                    // Same two-flag test as the other files, keyed by userapt.csv.
                    if (m_Settings.IsDataEditorCsvVisible(PPSUserapt_filename) && m_Settings.IsDataEditorCsvEditable(PPSUserapt_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSUserapt_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Unchanged level: nothing is written or raised.
                if (value == UserAptSettings) return;
                var visible = false;
                var editable = false;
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
                // Writes visible, then editable, under userapt.csv.
                string PPSUserapt_filename = "userapt.csv";
                m_Settings.SetDataEditorCsvVisible(PPSUserapt_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSUserapt_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => UserAptSettings);
            }
        }
        #endregion

        #region USERNAV
        /// <summary>
        /// Access level of usernav.csv.
        /// </summary>
        public HiddenVisibleEditableSettings UserNavSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    string PPSUsernav_filename = "usernav.csv";
                    // Both flags give the editable level; editable alone without visible still
                    // reads as Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(PPSUsernav_filename) && m_Settings.IsDataEditorCsvEditable(PPSUsernav_filename))
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.IsDataEditorCsvVisible(PPSUsernav_filename))
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // No-op guard against the live stored level.
                if (value == UserNavSettings) return;
                var visible = false;
                var editable = false;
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
                // Flags for usernav.csv, matched by name with the getter.
                string PPSUsernav_filename = "usernav.csv";
                m_Settings.SetDataEditorCsvVisible(PPSUsernav_filename, visible);
                m_Settings.SetDataEditorCsvEditable(PPSUsernav_filename, editable);
                IsChanged = true;
                RaisePropertyChanged(() => UserNavSettings);
            }
        }
        #endregion

        #region FUEL CHECK 

        /// <summary>
        /// Resets fuel checking to distance mode with the default threshold.
        /// </summary>
        protected void SetDefaultFuelCheck()
        {
            // The type is set first because the value setter picks its clamping range from the
            // current type. With this order the default value is clamped to the NM range, not to
            // the range of the previous type.
            SelectedTypeOfFuelCheck = TypeOfFuelCheckSettings.FuelCheckNM;
            // If the default lies outside the NM minimum and maximum, the value setter moves it to
            // the nearest bound before storing it.
            SelectedValueToFuelCheck = DefaultValueToFuelCheck;
        }

        /// <summary>
        /// Fuel-check type, stored on m_Settings. When there is no settings object it reads as
        /// FuelCheckNM.
        /// </summary>
        public TypeOfFuelCheckSettings SelectedTypeOfFuelCheck
        {
            get
            {
                return (m_Settings != null) ? m_Settings.TypeOfFuelCheck : TypeOfFuelCheckSettings.FuelCheckNM;
            }
            set
            {
                // The equality guard returns before the value is re-clamped, so selecting the
                // current type again changes nothing.
                if (value == SelectedTypeOfFuelCheck) return;
                // The new type must be stored before the next line, because the value setter reads
                // it back through this property.
                m_Settings.TypeOfFuelCheck = value;
                // Assigns the value to itself so that it is clamped again under the new type. For
                // example, switching to DisabledFuelCheck forces 0, and switching to minutes pulls
                // a value above MaximumValueToFuelCheckMinutes down to that maximum. This also
                // raises the value's own change notification.
                SelectedValueToFuelCheck = SelectedValueToFuelCheck;
                IsChanged = true;
                RaisePropertyChanged(() => SelectedTypeOfFuelCheck);
            }
        }

        /// <summary>
        /// Fuel-check threshold. Its unit follows SelectedTypeOfFuelCheck, and it is stored on
        /// m_Settings.
        /// </summary>
        public int SelectedValueToFuelCheck
        {
            get
            {
                // With a settings object the stored value is returned as is. Clamping happens only
                // when the value is set.
                if (m_Settings != null)
                {
                    return m_Settings.SelectedValueToFuelCheck;
                }
                else
                {
                    // The default returned here is the same one used by SetDefaultFuelCheck.
                    return DefaultValueToFuelCheck;
                }
            }
            // There is no equality guard, so every assignment, including the self-assignment from
            // the type setter, sets IsChanged and raises a notification.
            set
            {
                // In NM mode, values are clamped into the range from MinimumValueToFuelCheckNM to
                // MaximumValueToFuelCheckNM. For example, a value below the minimum is stored as
                // the minimum.
                if (SelectedTypeOfFuelCheck.Equals(TypeOfFuelCheckSettings.FuelCheckNM))
                {
                    if (value < MinimumValueToFuelCheckNM)
                    {
                        value = MinimumValueToFuelCheckNM;
                    }

                    // Checked after the lower bound. If the constants ever had the minimum above
                    // the maximum, the maximum would win.
                    if (value > MaximumValueToFuelCheckNM)
                    {
                        value = MaximumValueToFuelCheckNM;
                    }
                }

                // In minutes mode the minutes bounds are used instead. A type matching none of the
                // three checks stores the value unchanged.
                if (SelectedTypeOfFuelCheck.Equals(TypeOfFuelCheckSettings.FuelCheckMinutes))
                {
                    if (value < MinimumValueToFuelCheckMinutes)
                    {
                        value = MinimumValueToFuelCheckMinutes;
                    }

                    if (value > MaximumValueToFuelCheckMinutes)
                    {
                        value = MaximumValueToFuelCheckMinutes;
                    }
                }

                // Disabled checking always stores 0, whatever value is assigned.
                if (SelectedTypeOfFuelCheck.Equals(TypeOfFuelCheckSettings.DisabledFuelCheck))
                {
                    value = 0;
                }

                // The clamped value, not the one passed in, is what gets stored and later returned
                // by the getter.
                m_Settings.SelectedValueToFuelCheck = value;
                IsChanged = true;
                RaisePropertyChanged(() => SelectedValueToFuelCheck);
            }
        }

        /// <summary>
        /// Builds a new list of every member of the enum on each read, to serve as the list of
        /// choices for the type selector.
        /// </summary>
        public List<TypeOfFuelCheckSettings> TypesOfFuelCheck => Enum.GetValues(typeof(TypeOfFuelCheckSettings)).Cast<TypeOfFuelCheckSettings>().ToList();

        #endregion

        #region URF_MILITARY_ID

        /// <summary>
        /// Three-state level for the URF military ID field. It is stored in two dedicated boolean
        /// properties on m_Settings, not in per-file flags.
        /// </summary>
        public HiddenVisibleEditableSettings URFMilitaryIdSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    // Both flags give VisibleAndEditable; visible alone gives Visible; anything
                    // else gives Hidden.
                    if (m_Settings.URFMilitaryIdVisible && m_Settings.URFMilitaryIdEditable)
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.URFMilitaryIdVisible)
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // Compares against the level derived from the stored flags, so re-assigning the
                // same level writes nothing.
                if (value == URFMilitaryIdSettings) return;
                // Both flags are cleared first, so Hidden, or any value not matched below, ends
                // with the field hidden and read-only.
                m_Settings.URFMilitaryIdVisible = false;
                m_Settings.URFMilitaryIdEditable = false;
                // Visible turns on visibility only; the editable flag stays cleared.
                if (value.Equals(HiddenVisibleEditableSettings.Visible))
                {
                    m_Settings.URFMilitaryIdVisible = true;
                    m_Settings.URFMilitaryIdEditable = false;
                }
                // VisibleAndEditable sets both flags. The two conditions cannot both match, so
                // their order does not affect the result.
                if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                {
                    m_Settings.URFMilitaryIdVisible = true;
                    m_Settings.URFMilitaryIdEditable = true;
                }
                IsChanged = true;
                RaisePropertyChanged(() => URFMilitaryIdSettings);
            }
        }

        #endregion

        #region URF_ID

        /// <summary>
        /// Three-state level for the URF ID field, kept in the URFIdVisible and URFIdEditable
        /// properties on m_Settings.
        /// </summary>
        public HiddenVisibleEditableSettings URFIdSettings
        {
            get
            {
                var result = HiddenVisibleEditableSettings.Hidden;
                if (m_Settings != null)
                {
                    result = HiddenVisibleEditableSettings.Hidden;
                    // Worked case: URFIdVisible=false with URFIdEditable=true falls through to
                    // Hidden.
                    if (m_Settings.URFIdVisible && m_Settings.URFIdEditable)
                    {
                        result = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else
                    {
                        if (m_Settings.URFIdVisible)
                        {
                            result = HiddenVisibleEditableSettings.Visible;
                        }
                    }
                }
                return result;
            }
            set
            {
                // No-op guard against the current stored level.
                if (value == URFIdSettings) return;
                // Starts from both flags false, then raises them according to the requested level.
                m_Settings.URFIdVisible = false;
                m_Settings.URFIdEditable = false;
                if (value.Equals(HiddenVisibleEditableSettings.Visible))
                {
                    m_Settings.URFIdVisible = true;
                    m_Settings.URFIdEditable = false;
                }
                if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable))
                {
                    m_Settings.URFIdVisible = true;
                    m_Settings.URFIdEditable = true;
                }
                IsChanged = true;
                RaisePropertyChanged(() => URFIdSettings);
            }
        }

        /// <summary>
        /// Label text for the URF ID field. It is read from m_Settings, or is "Ref Id" when there
        /// is no settings object.
        /// </summary>
        public string URFIdFieldName
        {
            get
            {
                // The fallback applies only to a null settings object; any text stored on
                // m_Settings is returned as is.
                return (m_Settings != null) ? m_Settings.URFIdFieldName : "Ref Id";
            }
            set
            {
                // String == compares text, so assigning identical text does not mark the model as
                // changed.
                if (value == URFIdFieldName) return;
                m_Settings.URFIdFieldName = value;
                IsChanged = true;
                RaisePropertyChanged(() => URFIdFieldName);
            }
        }

        #endregion
    }
}
