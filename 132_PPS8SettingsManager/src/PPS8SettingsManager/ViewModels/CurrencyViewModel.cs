/*
 * Exposes the account's euro rate as editable text for a settings view. AccountChanged loads the
 * selected account's currency configuration into m_Settings and notifies the view. The EuroRate
 * setter parses the typed text and updates m_Settings only when the rate differs, then sets
 * IsChanged. SaveData writes m_Settings back for the same Account. AccountChanged must run before
 * the setter or SaveData, since both use m_Settings without loading it.
 */
using System;
using System.Globalization;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Currency;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;

namespace PPS8SettingsManager.ViewModels
{
    public class CurrencyViewModel : CorporateAccountViewModel
    {
        private IECurrencySettings m_Settings;
        public string EuroRate
        {
            // Returns null while no settings or no rate are loaded; otherwise the rate, converted
            // to Dollar, is formatted with the current culture, which is the same culture the
            // setter parses with.
            get { return m_Settings?.EuroRate?.In(new Dollar(), -1).ToString(CultureInfo.CurrentCulture); }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    return;
                }
                //Accept both '.' and ',' as decimal separator
                string valueToPotentiallyConvert = value.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
                // After both replacements, "1,25" and "1.25" parse to the same number in any
                // culture. Text holding both characters, such as "1.234,5", ends up with two
                // decimal separators, so TryParse fails and the rate stays unchanged.
                string valueToConvert = valueToPotentiallyConvert.Replace(",", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
                double newValueDouble;
                if(!Double.TryParse(valueToConvert, out newValueDouble))
                {
                    return;
                }
                var asMoneyValue = ASMoney.Create(new Dollar(), newValueDouble);
                // Writes only when no rate is stored or the two amounts, both converted to Dollar
                // with the same arguments, compare unequal, so retyping the same rate leaves
                // IsChanged untouched.
                if (m_Settings.EuroRate == null || asMoneyValue.In(new Dollar(), 10).CompareTo(m_Settings.EuroRate.In(new Dollar(), 10)) != 0)
                {
                    m_Settings.EuroRate = asMoneyValue;
                    IsChanged = true;
                    RaisePropertyChanged(() => EuroRate);
                }
            }
        }

        internal override void AccountChanged()
        {
            m_Settings = ConvertCurrencySettings(ConfigurationHelper.GetConfiguration(Account).Currencies);
            RaisePropertyChanged(() => EuroRate);
        }

        private IECurrencySettings ConvertCurrencySettings(CurrencySettings currencySettings)
        {
            return CurrencySettingsConverter.ConvertSettings(currencySettings);
        }

        internal override void SaveData()
        {
            ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveCurrencySettings(Account, m_Settings);
        }

        public override string DivisionName { get { return "Currencies"; } }
    }
}
