/*
 * Converts the model risk assessment settings into the settings interface by copying User and
 * Password into a new ERiskAssessmentSettings. Null input returns null rather than an empty
 * object.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace ConfigurationUtilities
{
    public class RiskAssessmentSettingsConverter
    {
        public static IRiskAssessmentSettings ConvertSettings(SelnoTix.Business.Configuration.Model.RiskAssessmentSettings riskAssessmentSettings)
        {
            if (riskAssessmentSettings == null)
            {
                return null;
            }
            return new ERiskAssessmentSettings
            {
                User = riskAssessmentSettings.User,
                Password = riskAssessmentSettings.Password
            };
        }
    }
}
