/*
 * Loads and caches the corporate settings tree for the user's current account from
 * CorporateSettings.xml in the shared Configuration data directory. It also watches that file, so
 * a change to it is raised again as this object's DataChanged event. CreateCorporateSettings
 * forces a fresh read through getCorporateSettings, puts a new file-change reload strategy in
 * place, and wraps this adapter in an ECorporateSettings entity. Each Save method instead builds a
 * tree for the account it is given through GetAccountSpecificCorporateSettings. It hands that tree
 * to a new division adapter, which writes its own section and saves. Clean detaches the reload
 * strategy and cleans the cached tree.
 */
using System;
using System.IO;
using SelnoTix.Foundation;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Utility;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.Configurations.Entity.Settings;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MCorporateSettingsAdapter : MFileSettingsAdapter, IMUserDataAdapter
    {
        /// <summary>
        /// Static, so calls to CreateCorporateSettings from every instance run one at a time, not
        /// only calls on the same object.
        /// </summary>
        private static object s_SettingsCreatorMutex = new object();
        private static ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MCorporateSettingsAdapter));

        private IUser m_User;
        private EDomainSettings m_DomainSettings;
        /// <summary>
        /// Cached path of the current account's file. While it is set and no reload is forced,
        /// getCorporateSettings does not work out the path again.
        /// </summary>
        private ASFileName m_corporateSettingsFileName = null;
        /// <summary>
        /// Tree from the last read through getCorporateSettings; null when the file was not found.
        /// </summary>
        private FSettingsTree m_corporateSettings;

        public MCorporateSettingsAdapter(EDomainSettings domainSettings, IUser user)
        {
            m_User = user;
            m_DomainSettings = domainSettings;
        }

        /// <summary>
        /// Always reloads from disk under the shared lock. A missing file is only logged, and the
        /// entity is built around this adapter either way.
        /// </summary>
        public ECorporateSettings CreateCorporateSettings()
        {
            lock (s_SettingsCreatorMutex)
            {
                if (getCorporateSettings(m_DomainSettings, m_User, true) == null)
                {
                    m_log.Info("Unable to read Corporate settings. Defaults are used.");
                }

                return new ECorporateSettings(this);
            }
        }

        /// <summary>
        /// Like every Save method here, passes true for createIfNotExists, so a tree is produced
        /// even when the account has no settings file yet.
        /// </summary>
        public void SaveRaimPredictionSettings(global::ASInterfaces.UserInterfaces.IAccount account, IRaimPredictionSettings settings)
        {
            GetRaimAdapter(account, true).SaveSettings(settings);
        }

        public void SaveFlightAgendaSettings(global::ASInterfaces.UserInterfaces.IAccount account, IFlightAgendaSettings settings)
        {
            GetFlightAgendaAdapter(account, true).SaveSettings(settings);
        }

        public void SaveRiskAssessmentSettings(global::ASInterfaces.UserInterfaces.IAccount account, IRiskAssessmentSettings settings)
        {
            GetRiskAssessmentAdapter(account, true).SaveSettings(settings);
        }

        public void SaveDocumentLayoutSettings(global::ASInterfaces.UserInterfaces.IAccount account, IEDocumentLayoutSettings settings)
        {
            GetDocumentLayoutAdapter(account, true).SaveSettings(settings);
        }

        public void SaveFeaturesSettings(global::ASInterfaces.UserInterfaces.IAccount account, IEFeaturesSettings settings)
        {
            GetFeaturesAdapter(account, true).SaveSettings(settings);
        }

        public void SaveFuelPriceSettings(global::ASInterfaces.UserInterfaces.IAccount account, IEFuelPriceSettings settings)
        {
            GetFuelPriceSettingsAdapter(account, true).SaveSettings(settings);
        }

        public void SaveCurrencySettings(global::ASInterfaces.UserInterfaces.IAccount account, IECurrencySettings settings)
        {
            GetCurrencyAdapter(account, true).SaveSettings(settings);
        }

        /// <summary>
        /// On the first unforced call both fields are null, so the path is worked out and the file
        /// is read. Later unforced calls return the cached tree without touching disk. If the file
        /// was missing, the path stays set and the tree stays null, so those calls return null
        /// until a forced call checks again.
        /// </summary>
        private FSettingsTree getCorporateSettings(EDomainSettings domainSettings, IUser user, bool bForceReload = false)
        {
            if (bForceReload || m_corporateSettings == null)
            {
                if (bForceReload || m_corporateSettingsFileName == null)
                {
                    // The path comes from user.CurrentAccount at call time, so a forced reload
                    // after an account switch points at the new account's file.
                    m_corporateSettingsFileName = GetCorporateFileName(domainSettings, user.CurrentAccount);

                    if (!m_corporateSettingsFileName.Exists)
                    {
                        m_log.Info(string.Format("The file: {0} was not found", m_corporateSettingsFileName.Name));
                        // When the file is missing, the existing reload strategy is left in place
                        // and not replaced.
                        m_corporateSettings = null;
                    }
                    else
                    {
                        // The previous strategy is detached and cleaned first, so only one watcher
                        // raises DataChanged for this adapter.
                        if (ReloadStrategy != null)
                        {
                            ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                            ReloadStrategy.Clean();
                        }

                        ReloadStrategy = new MFileChangedDataReloadStrategy(m_corporateSettingsFileName);
                        ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;

                        // Passes bForceReload through, so the controller is asked for a fresh read
                        // only on a forced call.
                        m_corporateSettings = FSettingsController.Instance().CorporateSettings(m_corporateSettingsFileName.Name, bForceReload) as FSettingsTree;
                    }
                }
            }

            return m_corporateSettings;
        }

        private ASFileName GetCorporateFileName(EDomainSettings domainSettings, global::ASInterfaces.UserInterfaces.IAccount account)
        {
            // For a shared Configuration directory D this gives D\CorporateSettings.xml, combined
            // by Path.Combine.
            return new ASFileName(Path.Combine(domainSettings.GetSharedDataDir(PPSDataType.Configuration, account).Path, "CorporateSettings.xml"));
        }

        private ASFileName GetBackupCorporateFileName(EDomainSettings domainSettings, global::ASInterfaces.UserInterfaces.IAccount account)
        {
            // Same directory and file name with .bck appended; the directory is taken from the
            // m_DomainSettings field.
            return new ASFileName(Path.Combine(m_DomainSettings.GetSharedDataDir(PPSDataType.Configuration, account).Path, "CorporateSettings.xml.bck"));
        }

        /// <summary>
        /// Each of these getters builds a new division adapter on every call, with no caching. With
        /// createIfNotExists false, a missing file hands the adapter a null tree.
        /// </summary>
        private MRaimPredictionSettingsAdapter GetRaimAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MRaimPredictionSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MFlightAgendaSettingsAdapter GetFlightAgendaAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MFlightAgendaSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MRiskAssessmentSettingsAdapter GetRiskAssessmentAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MRiskAssessmentSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MDocumentLayoutSettingsAdapter GetDocumentLayoutAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MDocumentLayoutSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MFeatureSettingsAdapter GetFeaturesAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MFeatureSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MCurrencySettingsAdapter GetCurrencyAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MCurrencySettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        private MFuelPriceSettingsAdapter GetFuelPriceSettingsAdapter(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            return new MFuelPriceSettingsAdapter(GetAccountSpecificCorporateSettings(account, createIfNotExists));
        }

        /// <summary>
        /// Works on the account passed in rather than CurrentAccount, and leaves
        /// m_corporateSettings and the reload strategy untouched.
        /// </summary>
        private FSettingsTree GetAccountSpecificCorporateSettings(global::ASInterfaces.UserInterfaces.IAccount account, bool createIfNotExists = false)
        {
            var backupFilename = GetBackupCorporateFileName(m_DomainSettings, account);
            var filename = GetCorporateFileName(m_DomainSettings, account);

            if (filename.Exists)
            {
                // The copy is made only when no backup exists yet, so the backup keeps the file as
                // it was the first time this ran and is not overwritten here.
                if (!backupFilename.Exists)
                {
                    File.Copy(filename.Path, backupFilename.Path);
                }

                // Always forces a fresh read, so the division adapter works on the current file
                // contents.
                return FSettingsController.Instance().CorporateSettings(filename.Name, true) as FSettingsTree;
            }

            if (createIfNotExists)
            {
                // A new tree for a file that does not exist yet, carrying the target file's name.
                return new FSettingsTree("CorporateSettings", null, new FCorporateSettings(filename.Name));
            }

            return null;
        }
        public event EventHandler DataChanged;

        /// <summary>
        /// The delegate is copied to a local first, so an unsubscribe between the null check and
        /// the call cannot leave it null.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e)
        {
            EventHandler handler = DataChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Raises the strategy's event again with this adapter as sender, so listeners see the
        /// adapter rather than the strategy.
        /// </summary>
        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Same teardown as in getCorporateSettings. ReloadStrategy itself is not set back to null.
        /// </summary>
        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }

            if (m_corporateSettings != null)
            {
                m_corporateSettings.Clean();
            }
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
