/*
 * Edits the RAIM prediction settings of one corporate account. AccountChanged loads the account's
 * configuration, converts its RaimPrediction part into m_RaimSettings, and raises a change for
 * every bound property so the view rereads them. SaveData writes that same object back for the
 * current Account. While no account is loaded, each getter returns a default (false, 0, null or
 * the provider enum's default). Each setter writes through to m_RaimSettings, marks the section
 * changed and notifies only when the value actually differs.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;
using ASRaimPrediction;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;
using System.Collections.Generic;
using System.Linq.Expressions;
using RaimPredictionProvider = SelnoTix.Domain.ASInterfaces.SettingsInterfaces.RaimPredictionProvider;

namespace PPS8SettingsManager.ViewModels
{
    public class RaimPredictionViewModel : CorporateAccountViewModel
    {
        private IRaimPredictionSettings m_RaimSettings;
        /// <summary>
        /// Built once in the constructor; the same list instance is returned on every read.
        /// </summary>
        private List<RaimPredictionProvider> m_Providers;

        public RaimPredictionViewModel()
        {
            // The choices offered for PredictionProvider. ASPrediction is the only entry, whatever the
            // loaded settings hold.
            m_Providers = new List<RaimPredictionProvider>();

            m_Providers.Add(RaimPredictionProvider.ASPrediction);
        }

        internal override void AccountChanged()
        {
            // Replacing m_RaimSettings discards unsaved edits made for the previous account. The
            // notifications that follow cover every editable property, so none keeps showing the
            // old account's value.
            m_RaimSettings = RaimPredictionConverter.ConvertRaimSettings(ConfigurationHelper.GetConfiguration(Account).RaimPrediction);
            RaisePropertyChanged(() => TestMode);
            RaisePropertyChanged(() => User);
            RaisePropertyChanged(() => Password);
            RaisePropertyChanged(() => MaskAngle);
            RaisePropertyChanged(() => RNPDep);
            RaisePropertyChanged(() => RNPDest);
            RaisePropertyChanged(() => RNPEnroute);
            RaisePropertyChanged(() => RNPAlt);
            RaisePropertyChanged(() => IntervalMinutes);
            RaisePropertyChanged(() => OffsetCount);
            RaisePropertyChanged(() => OffsetMinutes);
            RaisePropertyChanged(() => ReportTemplateName);
            RaisePropertyChanged(() => PredictionProvider);
        }

        /// <summary>
        /// Persists whatever m_RaimSettings currently holds for Account; it does not consult
        /// IsChanged itself.
        /// </summary>
        internal override void SaveData()
        {
            EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveRaimPredictionSettings(Account, m_RaimSettings);
        }

        public override string DivisionName
        {
            get
            {
                return "Raim prediction";
            }
        }

        public bool TestMode
        {
            get
            {
                return null != m_RaimSettings && m_RaimSettings.TestMode;
            }

            set
            {
                // Compares against the null-safe getter rather than the field. The write that
                // follows still needs m_RaimSettings to have been loaded by AccountChanged.
                if (value != TestMode)
                {
                    m_RaimSettings.TestMode = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => TestMode);
                }
            }
        }

        public string User
        {
            get
            {
                return null == m_RaimSettings ? null : m_RaimSettings.User;
            }

            set
            {
                if (value != User)
                {
                    m_RaimSettings.User = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => User);
                }
            }
        }

        public string Password
        {
            get
            {
                return null == m_RaimSettings ? null : m_RaimSettings.Password;
            }

            set
            {
                if (value != Password)
                {
                    m_RaimSettings.Password = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => Password);
                }
            }
        }

        public int MaskAngle
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.MaskAngle;
            }

            set
            {
                // With no settings loaded the getter reports 0, so setting 0 then is a no-op,
                // while any other value needs m_RaimSettings.
                if (value != MaskAngle)
                {
                    m_RaimSettings.MaskAngle = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => MaskAngle);
                }
            }
        }

        public double RNPDep
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.RNPDep;
            }

            set
            {
                // Doubles are compared exactly, so 0.3 and a computed 0.30000000000000004 count as
                // different and mark the section changed.
                if (value != RNPDep)
                {
                    m_RaimSettings.RNPDep = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => RNPDep);
                }
            }
        }
        
        public double RNPDest
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.RNPDest;
            }

            set
            {
                if (value != RNPDest)
                {
                    m_RaimSettings.RNPDest = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => RNPDest);
                }
            }
        }

        public double RNPEnroute
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.RNPEnroute;
            }

            set
            {
                if (value != RNPEnroute)
                {
                    m_RaimSettings.RNPEnroute = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => RNPEnroute);
                }
            }
        }
        
        public double RNPAlt
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.RNPAlt;
            }

            set
            {
                if (value != RNPAlt)
                {
                    m_RaimSettings.RNPAlt = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => RNPAlt);
                }
            }
        }

        public int IntervalMinutes
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.IntervalMinutes;
            }

            set
            {
                // No range is enforced on IntervalMinutes, OffsetCount or OffsetMinutes, so zero
                // or negative values pass through to SaveData.
                if (value != IntervalMinutes)
                {
                    m_RaimSettings.IntervalMinutes = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => IntervalMinutes);
                }
            }
        }

        public int OffsetCount
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.OffsetCount;
            }

            set
            {
                if (value != OffsetCount)
                {
                    m_RaimSettings.OffsetCount = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => OffsetCount);
                }
            }
        }

        public int OffsetMinutes
        {
            get
            {
                return null == m_RaimSettings ? 0 : m_RaimSettings.OffsetMinutes;
            }

            set
            {
                if (value != OffsetMinutes)
                {
                    m_RaimSettings.OffsetMinutes = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => OffsetMinutes);
                }
            }
        }

        public string ReportTemplateName
        {
            get
            {
                return null == m_RaimSettings ? null : m_RaimSettings.ReportTemplateName;
            }

            set
            {
                if (value != ReportTemplateName)
                {
                    m_RaimSettings.ReportTemplateName = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => ReportTemplateName);
                }
            }
        }

        public RaimPredictionProvider PredictionProvider
        {
            get
            {
                // default(RaimPredictionProvider) is the enum's zero value, returned while no
                // account is loaded.
                return null == m_RaimSettings ? default(RaimPredictionProvider) : m_RaimSettings.PredictionProvider;
            }
            set
            {
                // The setter does not check the value against Providers.
                if (value != PredictionProvider)
                {
                    m_RaimSettings.PredictionProvider = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => PredictionProvider);
                }
            }
        }

        /// <summary>
        /// A mutable list shared with callers; anything added to it changes the choices this
        /// instance offers.
        /// </summary>
        public List<RaimPredictionProvider> Providers
        {
            get
            {
                return m_Providers;
            }
        }
    }
}
