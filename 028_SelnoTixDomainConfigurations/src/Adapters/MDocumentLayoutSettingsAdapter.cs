using System;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.Configurations.Entity.Settings;

using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Observes access to the settings of the corporate settings document.
    /// </summary>
    public class MDocumentLayoutSettingsAdapter : MCorporateSettingsDivisionAdapter
    {
        /// <summary>
        /// Initializes the observer with a settings tree.
        /// </summary>
        /// <param name="corporateSettings"></param>
        public MDocumentLayoutSettingsAdapter(FSettingsTree corporateSettings)
            : base(corporateSettings)
        {
        }

        /// <summary>
        /// Implements <see cref="MSettingsTreeAdapter.DivisionName"/>.
        /// </summary>
        /// <returns></returns>
        internal override String DivisionName
        {
            // The division name picks which section of the corporate settings tree this adapter
            // reads and writes.
            get { return "DocumentLayouts"; }
        }

        /// <summary>
        /// Serves  the settings from the document layouts division.
        /// </summary>
        /// <returns></returns>
        public IEDocumentLayoutSettings GetSettings()
        {
            EDocumentLayoutSettings settings = new EDocumentLayoutSettings();

            // Defaults to "1" when the key is missing from the division.
            settings.LoadsheetLayoutVersion = GetStringValue("LoadSheetLayoutVersion", "1");
            
            return settings;
        }

        /// <summary>
        /// Assigns the settings to the document layouts division and saves the settings to file.
        /// </summary>
        /// <param name="settings"></param>
        public void SaveSettings(IEDocumentLayoutSettings settings)
        {
            SetValue("LoadSheetLayoutVersion", settings.LoadsheetLayoutVersion);

            // Persists the whole corporate settings file, not only this key.
            SaveToFile();
        }
    }
}
