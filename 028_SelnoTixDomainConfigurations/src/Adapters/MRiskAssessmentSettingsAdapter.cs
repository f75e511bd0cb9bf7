/*
 * Reads and writes a user and password pair in the "RiskAssessment" division of the corporate
 * settings tree. GetSettings falls back to empty strings, and SaveSettings stores both values
 * before persisting the tree.
 */
using SelnoTix.Domain.Configurations.Entity.Settings;

using SelnoTix.Foundation.ConfigurationsFoundation;
using System;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Observes access to the settings of the corporate settings document.
    /// </summary>
    public class MRiskAssessmentSettingsAdapter : MCorporateSettingsDivisionAdapter
    {

        public MRiskAssessmentSettingsAdapter(FSettingsTree corporateSettings)
            : base(corporateSettings)
        {
        }

        internal override String DivisionName
        {
            get { return "RiskAssessment"; }
        }

        public IRiskAssessmentSettings GetSettings()
        {
            ERiskAssessmentSettings settings = new ERiskAssessmentSettings();

            settings.User = GetStringValue("User", "");
            settings.Password = GetStringValue("Password", "");
       
            return settings;
        }

        public void SaveSettings(IRiskAssessmentSettings settings)
        {
            SetValue("User", settings.User);
            SetValue("Password", settings.Password);

            // Placed after both SetValue calls so one write carries the user and the password.
            SaveToFile();
        }
    }
}
