/*
 * Converts the model document layout settings into the settings interface. It returns null for
 * null input and copies only LoadSheetLayoutVersion into the differently cased
 * LoadsheetLayoutVersion.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Business.Configuration.Model;

namespace ConfigurationUtilities
{
    public class DocumentLayoutSettingsConverter
    {
        public static IEDocumentLayoutSettings ConvertSettings(DocumentLayoutSettings documentLayoutSettings)
        {
            if (documentLayoutSettings == null)
            {
                return null;
            }
            return new EDocumentLayoutSettings
            {
                LoadsheetLayoutVersion = documentLayoutSettings.LoadSheetLayoutVersion
            };
        }
    }
}
