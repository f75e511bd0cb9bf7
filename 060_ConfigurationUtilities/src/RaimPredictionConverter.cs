/*
 * Copies RAIM prediction settings from the configuration model into the domain settings entity,
 * one field at a time.
 */
using System;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace ConfigurationUtilities
{
    public class RaimPredictionConverter
    {
        /// <summary>
        /// Returns null for null input. TestMode 1 means on; the provider is matched by name.
        /// </summary>
        public static IRaimPredictionSettings ConvertRaimSettings(SelnoTix.Business.Configuration.Model.RaimPredictionSettings raimPredictionSettings)
        {
            // Null input gives null instead of an empty settings object.
            if (raimPredictionSettings == null)
            {
                return null;
            }
            // TestMode is taken from the model's boolean TestModeBool. The provider is converted
            // by name, not by number, so both enums must share member names. Enum.Parse throws
            // ArgumentException when a name is not found.
            return new ERaimPredictionSettings
            {
                TestMode = raimPredictionSettings.TestModeBool,
                User = raimPredictionSettings.User,
                Password = raimPredictionSettings.Password,
                MaskAngle = raimPredictionSettings.MaskAngle,
                RNPDep = raimPredictionSettings.RNPDep,
                RNPDest = raimPredictionSettings.RNPDest,
                RNPEnroute = raimPredictionSettings.RNPEnroute,
                RNPAlt = raimPredictionSettings.RNPAlt,
                IntervalMinutes = raimPredictionSettings.IntervalMinutes,
                OffsetCount = raimPredictionSettings.OffsetCount,
                OffsetMinutes = raimPredictionSettings.OffsetMinutes,
                ReportTemplateName = raimPredictionSettings.ReportTemplateName,
                PredictionProvider = (RaimPredictionProvider)Enum.Parse(typeof(RaimPredictionProvider), raimPredictionSettings.PredictionProvider.ToString())
            };
        }
    }
}
