/*
 * Implements ICorporateSettings by forwarding every save call, with the same account and settings
 * objects, to the MCorporateSettingsAdapter given at construction. It holds no settings of its
 * own, so persistence and any checks on the values happen in the adapter.
 */
using global::ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.Configurations.Entity
{
    public class ECorporateSettings : ICorporateSettings
    {
        private MCorporateSettingsAdapter m_adapter;

        /// <summary>
        /// The adapter is stored without a null check, so a null adapter shows up as a
        /// NullReferenceException on the first save call.
        /// </summary>
        public ECorporateSettings(MCorporateSettingsAdapter adapter)
        {
            m_adapter = adapter;
        }

        public void SaveRaimPredictionSettings(IAccount account, IRaimPredictionSettings settings)
        {
            m_adapter.SaveRaimPredictionSettings(account, settings);
        }

        public void SaveFlightAgendaSettings(IAccount account, IFlightAgendaSettings settings)
        {
            m_adapter.SaveFlightAgendaSettings(account, settings);
        }

        public void SaveRiskAssessmentSettings(IAccount account, IRiskAssessmentSettings settings)
        {
            m_adapter.SaveRiskAssessmentSettings(account, settings);
        }

        /// <summary>
        /// The interface method SaveDocumentLayout maps to the adapter's
        /// SaveDocumentLayoutSettings; it is the one method whose name differs from the adapter
        /// call it makes.
        /// </summary>
        public void SaveDocumentLayout(IAccount account, IEDocumentLayoutSettings settings)
        {
            m_adapter.SaveDocumentLayoutSettings(account, settings);
        }

        public void SaveFeaturesSettings(IAccount account, IEFeaturesSettings settings)
        {
            m_adapter.SaveFeaturesSettings( account, settings);
        }

        public void SaveFuelPriceSettings(IAccount account, IEFuelPriceSettings settings)
        {
            m_adapter.SaveFuelPriceSettings(account, settings);
        }

        public void SaveCurrencySettings(IAccount account, IECurrencySettings settings)
        {
            m_adapter.SaveCurrencySettings(account, settings);
        }

    }
}
