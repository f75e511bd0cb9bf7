/*
 * Edits the risk assessment user and password of one corporate account. AccountChanged converts
 * the account's RiskAssessment configuration into m_RiskAssessmentSettings and raises a change for
 * both properties. The setters write through to that object only when the value differs and mark
 * the section changed. SaveData stores the object for the current Account.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;
using System.Linq.Expressions;
using Telerik.Windows.Controls;

namespace PPS8SettingsManager.ViewModels
{
    public class RiskAssessmentViewModel : CorporateAccountViewModel
    {
        private IRiskAssessmentSettings m_RiskAssessmentSettings;

        public RiskAssessmentViewModel()
        {

        }

        internal override void AccountChanged()
        {
            // Reloading replaces any unsaved user or password edit made for the previous account.
            m_RiskAssessmentSettings = ConvertRiskAssessmentSettings(ConfigurationHelper.GetConfiguration(Account).RiskAssessment);
            RaisePropertyChanged(() => User);
            RaisePropertyChanged(() => Password);
        }

        private IRiskAssessmentSettings ConvertRiskAssessmentSettings(RiskAssessmentSettings riskAssessmentSettings)
        {
            return RiskAssessmentSettingsConverter.ConvertSettings(riskAssessmentSettings);
        }

        internal override void SaveData()
        {
            EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveRiskAssessmentSettings(Account, m_RiskAssessmentSettings);
        }

        public override string DivisionName
        {
            get
            {
                return "Risk Assessment";
            }
        }

        public string User
        {
            get
            {
                return null == m_RiskAssessmentSettings ? null : m_RiskAssessmentSettings.User;
            }

            set
            {
                // The getter returns null before an account is loaded, so setting null then is a
                // no-op, while any other value needs the settings to have been loaded.
                if (value != User)
                {
                    m_RiskAssessmentSettings.User = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => User);
                }
            }
        }

        public string Password
        {
            get
            {
                return null == m_RiskAssessmentSettings ? null : m_RiskAssessmentSettings.Password;
            }

            set
            {
                if (value != Password)
                {
                    m_RiskAssessmentSettings.Password = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => Password);
                }
            }
        }
    }
}
