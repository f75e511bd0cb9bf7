/*
 * Reads and writes the prediction settings in the "RaimPrediction" division of the corporate
 * settings tree. GetSettings fills an ERaimPredictionSettings through the inherited typed getters,
 * each paired with a fallback value. SaveSettings writes the same keys back and then persists the
 * tree, so a key renamed on one side breaks the round trip.
 */
using SelnoTix.Domain.Configurations.Entity.Settings;

using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MRaimPredictionSettingsAdapter : MCorporateSettingsDivisionAdapter
    {

        public MRaimPredictionSettingsAdapter(FSettingsTree corporateSettings)
            : base(corporateSettings)
        {
        }

        /// <summary>
        /// Names the division that the inherited getters and setters of this adapter work on.
        /// </summary>
        internal override string DivisionName
        {
            get { return "RaimPrediction"; }
        }

        public IRaimPredictionSettings GetSettings()
        {
            ERaimPredictionSettings settings = new ERaimPredictionSettings();
            // The third argument is passed only for the boolean key; the other getters take just a
            // key and a fallback.
            settings.TestMode = GetBooleanValue("TestMode", false, "1");
            settings.User = GetStringValue("User", "");
            settings.Password = GetStringValue("Password", "");
            settings.MaskAngle = GetIntegerValue("MaskAngle", 15);
            settings.RNPDep = GetDoubleValue("RNPDep", 1);
            settings.RNPDest = GetDoubleValue("RNPDest", 0.1);
            settings.RNPEnroute = GetDoubleValue("RNPEnroute", 2);
            settings.RNPAlt = GetDoubleValue("RNPAlt", 0.1);
            settings.IntervalMinutes = GetIntegerValue("IntervalMinutes", 5);
            settings.OffsetCount = GetIntegerValue("OffsetCount", 3);
            settings.OffsetMinutes = GetIntegerValue("OffsetMinutes", 5);
            settings.ReportTemplateName = GetStringValue("ReportTemplateName", @"DWIDetailed_001");
            // GetEnumValue's result is cast back to RaimPredictionProvider, with ASPrediction as
            // the fallback.
            settings.PredictionProvider = (RaimPredictionProvider)GetEnumValue("PredictionProvider", RaimPredictionProvider.ASPrediction);
            return settings;
        }

        public void SaveSettings(IRaimPredictionSettings settings)
        {
            SetValue("TestMode", settings.TestMode);
            SetValue("User", settings.User);
            SetValue("Password", settings.Password);
            SetValue("MaskAngle", settings.MaskAngle);
            SetValue("RNPDep", settings.RNPDep);
            SetValue("RNPDest", settings.RNPDest);
            SetValue("RNPEnroute", settings.RNPEnroute);
            SetValue("RNPAlt", settings.RNPAlt);
            SetValue("IntervalMinutes", settings.IntervalMinutes);
            SetValue("OffsetCount", settings.OffsetCount);
            SetValue("OffsetMinutes", settings.OffsetMinutes);
            SetValue("ReportTemplateName", settings.ReportTemplateName);
            SetValue("PredictionProvider", settings.PredictionProvider);

            // Written once, after every SetValue call, so the file gets all thirteen values
            // together.
            SaveToFile();
        }
    }
}
