/*
 * Declares per-account save calls for corporate settings, one for each kind: RAIM prediction,
 * flight agenda, risk assessment, document layout, features, fuel price and currency. Each call
 * takes the account first and its settings object second.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    public interface ICorporateSettings
    {
        void SaveRaimPredictionSettings(IAccount account, IRaimPredictionSettings settings);
        void SaveFlightAgendaSettings(IAccount account, IFlightAgendaSettings settings);
        void SaveRiskAssessmentSettings(IAccount account, IRiskAssessmentSettings settings);
        void SaveDocumentLayout(IAccount account, IEDocumentLayoutSettings settings);
        void SaveFeaturesSettings(IAccount account, IEFeaturesSettings settings);
        void SaveFuelPriceSettings(IAccount account, IEFuelPriceSettings settings);
        void SaveCurrencySettings(IAccount account, IECurrencySettings settings);
    }
}
