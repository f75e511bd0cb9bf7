/*
 * Exposes one three-state property for each of fifteen data editor CSV files and maps it to and
 * from a pair of per-file visible and editable flags held by m_Settings. Each getter asks
 * m_Settings for the two flags of its file name and folds them into Hidden, Visible or
 * VisibleAndEditable. When m_Settings is null, the getter falls back to Hidden. Each setter
 * compares the new value with what its own getter reports. Only when they differ does it write
 * both flags, set IsChanged and raise the change notification for that one property. Every
 * property touches only the flags of its own file name, besides IsChanged.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using GalaSoft.MvvmLight.Command;
using System;
using System.Windows;
using System.Windows.Controls;

namespace PPS8SettingsManager.ViewModels
{
    /// <summary>
    /// The view model for the Features tab page of the Corp 3 ribbon 
    /// </summary>
    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
        #region EDSTab Settings

        /// <summary>
        /// Three-state setting for the adequate.csv entry. It keeps no backing field, so every read
        /// and write goes through m_Settings, and its value is whatever the settings object holds
        /// at that moment.
        /// </summary>
        public HiddenVisibleEditableSettings AdequateSettings
        {
            get
            {
                // Hidden is the result whenever m_Settings is null. A view bound before any
                // settings object is assigned therefore shows the file as hidden instead of
                // reaching into a null reference.
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "adequate.csv";
                    // Visible and editable together give VisibleEditable, and visible alone gives
                    // Visible. When the file is not visible the editable flag is
                    // ignored, so a stored pair of visible false and editable true still reads as
                    // Hidden.
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                // For example, stored visible true and editable false return Visible,
                // while stored visible false and editable true return Hidden.
                return IsVisibleEditableNotVisible;
            }

            // Turns the chosen state into the two flags stored for adequate.csv.
            set
            {
                // The comparison is against the getter, not a cached field, so the flags stored
                // right now decide whether anything happens. If the getter already reports this
                // state, nothing is written, IsChanged is left alone and no notification is
                // raised. For example, a stored pair of visible false and editable true reads as
                // Hidden, so setting Hidden leaves that editable true in place.
                if (value != AdequateSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    // Both locals start false. Hidden, or any value other than the two tested
                    // here, passes both checks untouched and ends up writing false and false.
                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    // This is a separate if rather than an else if. The two tests exclude each
                    // other, so at most one of them assigns.
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    // This must be the same string the getter reads. If the two copies differed,
                    // the setter would write one file's flags while the change check and the
                    // getter read another's.
                    var strFileName = "adequate.csv";

                    // Visible writes visible true and editable false, and
                    // VisibleEditable writes true and true. Hidden writes false and false.
                    // Editable is never written true unless visible is also written true.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    // Marks the view model as holding unsaved edits, and only after a write has
                    // actually been made.
                    IsChanged = true;
                    // Raised after both flags are written, so a listener that reads
                    // AdequateSettings back gets the new pair. The lambda names the property being
                    // announced.
                    RaisePropertyChanged(() => AdequateSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, applied to the aftnaddr.csv entry. The getter and the
        /// setter each hold their own copy of the file name.
        /// </summary>
        public HiddenVisibleEditableSettings AftnAddrSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                // A null m_Settings skips both queries and leaves the result at Hidden.
                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "aftnaddr.csv";
                    // Visible is asked first, and when it is false the && skips the editable
                    // query. When visible is true but editable is false, the else if below asks
                    // for visible a second time before choosing Visible.
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // The check uses freshly read stored state, so calling the setter twice with the
                // same value writes only once. The second call finds the getter already reporting
                // that value.
                if (value != AftnAddrSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    // Visible maps to visible true and editable false.
                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    // VisibleAndEditable maps to visible true and editable true.
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    // Keep this identical to the getter's file name for aftnaddr.csv, or the
                    // change check and the writes would refer to different entries.
                    var strFileName = "aftnaddr.csv";

                    // Both flags are rewritten on every change, even when only one of them
                    // differs. For example, going from Visible to VisibleAndEditable writes
                    // visible true again and turns editable from false to true.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    // This setter only ever sets IsChanged to true, never back to false.
                    IsChanged = true;
                    RaisePropertyChanged(() => AftnAddrSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the aptdata.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings AptDataSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "aptdata.csv";
                    // Traced cases: visible true with editable true takes the first branch and
                    // gives VisibleAndEditable. Visible true with editable false takes the else if
                    // and gives Visible. Visible false leaves Hidden whatever editable holds.
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Nothing below runs unless the value differs from what aptdata.csv's flags
                // currently read as.
                if (value != AptDataSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    // Example: moving from Hidden to VisibleAndEditable skips the first check and
                    // sets both locals true here, so the calls below store true and true.
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "aptdata.csv";

                    // The file name is the only key passed, so these calls affect only the
                    // aptdata.csv entry.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => AptDataSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the autoupload.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings AutoUploadSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                // With no settings object, this property reports Hidden like all the others in
                // this group.
                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "autoupload.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Example: a stored visible true and editable false read as Visible. Setting
                // Visible is then skipped here, while setting Hidden goes on to write false and
                // false.
                if (value != AutoUploadSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "autoupload.csv";

                    // Visible is written before editable on each change, with the file name as the
                    // key for both calls.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    // Only AutoUploadSettings is announced. The other properties in this group are
                    // not re-raised, since their files' flags are not written here.
                    RaisePropertyChanged(() => AutoUploadSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the callsign.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings CallSignSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "callsign.csv";
                    // Up to three queries are made per read: visible, then editable if visible was
                    // true, then visible again if editable was false.
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // An equal value returns at once, leaving callsign.csv's stored flags exactly as
                // they were, including an editable true stored beside a visible false.
                if (value != CallSignSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "callsign.csv";

                    // A Hidden value reaches here with both locals still false, so callsign.csv is
                    // written as neither visible nor editable.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => CallSignSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the crew.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings CrewSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "crew.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Compared through CrewSettings' own getter, which also returns Hidden when
                // m_Settings is null.
                if (value != CrewSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "crew.csv";

                    // After these two calls, reading CrewSettings gives back the value just set.
                    // The flag pairs written here are exactly the pairs the getter maps to Hidden,
                    // Visible and VisibleAndEditable.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => CrewSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the email.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings EmailSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "email.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Example: a stored visible true and editable true read as VisibleAndEditable.
                // Setting Visible differs, so the code goes on to write true and false.
                if (value != EmailSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "email.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => EmailSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the eraalt.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings EraAltSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "eraalt.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                if (value != EraAltSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "eraalt.csv";

                    // Editable is written true only together with visible true, never alone.
                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => EraAltSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the fuel.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings FuelSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "fuel.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Example: with m_Settings present and nothing visible, the getter reports Hidden,
                // so choosing Visible passes this check and writes true and false.
                if (value != FuelSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "fuel.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => FuelSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the fuelrules.csv entry. The key is a different
        /// string from fuel.csv, and this property passes only its own string.
        /// </summary>
        public HiddenVisibleEditableSettings FuelRulesSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "fuelrules.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Assigning the state already reported does nothing here, so a binding that pushes
                // the same value back does not mark the view model as changed.
                if (value != FuelRulesSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "fuelrules.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => FuelRulesSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the fuelstat.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings FuelStatSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "fuelstat.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // The current state is read through the getter, which queries m_Settings again
                // instead of using a stored copy.
                if (value != FuelStatSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "fuelstat.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => FuelStatSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the index.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings IndexSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "index.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                if (value != IndexSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "index.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    // IsChanged is set before the notification, so a handler reacting to
                    // IndexSettings already sees the edit counted.
                    IsChanged = true;
                    RaisePropertyChanged(() => IndexSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the mel.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings MelSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "mel.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Example: going from VisibleAndEditable to Hidden passes this check and writes
                // false and false, clearing both flags.
                if (value != MelSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "mel.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => MelSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the NoUpload.csv entry.
        /// </summary>
        public HiddenVisibleEditableSettings NoUploadSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    // Unlike the other keys in this group, this file name is written with
                    // capitals. It is passed to m_Settings exactly as spelled, here and in the
                    // setter.
                    string strFileName = "NoUpload.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                if (value != NoUploadSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    // Must keep the same capitalization as the getter's copy above, since the key
                    // is passed as written.
                    var strFileName = "NoUpload.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    RaisePropertyChanged(() => NoUploadSettings);
                }
            }
        }

        /// <summary>
        /// Same mapping as AdequateSettings, for the permit.csv entry, the last of the fifteen
        /// files handled in this group.
        /// </summary>
        public HiddenVisibleEditableSettings PermitSettings
        {
            get
            {
                HiddenVisibleEditableSettings IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;

                if (m_Settings != null)
                {
                    IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Hidden;
                    string strFileName = "permit.csv";
                    if (m_Settings.IsDataEditorCsvVisible(strFileName) == true &&
                        m_Settings.IsDataEditorCsvEditable(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.VisibleAndEditable;
                    }
                    else if (m_Settings.IsDataEditorCsvVisible(strFileName) == true)
                    {
                        IsVisibleEditableNotVisible = HiddenVisibleEditableSettings.Visible;
                    }
                }

                return IsVisibleEditableNotVisible;
            }

            set
            {
                // Example: a stored visible false and editable false read as Hidden. Setting
                // VisibleAndEditable passes this check and writes true and true.
                if (value != PermitSettings)
                {
                    bool bIsChecked = false;
                    bool IsVisibleEditableNotVisible = false;

                    if (value.Equals(HiddenVisibleEditableSettings.Visible) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = false;
                    }
                    if (value.Equals(HiddenVisibleEditableSettings.VisibleAndEditable) == true)
                    {
                        bIsChecked = true;
                        IsVisibleEditableNotVisible = true;
                    }

                    var strFileName = "permit.csv";

                    m_Settings.SetDataEditorCsvVisible(strFileName, bIsChecked);
                    m_Settings.SetDataEditorCsvEditable(strFileName, IsVisibleEditableNotVisible);

                    IsChanged = true;
                    // Announces only PermitSettings, after both of its flags are stored and
                    // IsChanged is set.
                    RaisePropertyChanged(() => PermitSettings);
                }
            }
        }

        #endregion EDSTab Settings
    }
}
