/*
 * Exposes the loadsheet layout version of the selected account's document layout settings for
 * editing and saving. AccountChanged loads the account's configuration and converts it into
 * m_Settings, the property reads and writes that object, and SaveData hands it back to the
 * corporate settings for the same Account.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASConfiguration;
using System.Linq.Expressions;
using CFCrewConfigFile = SelnoTix.Business.Configuration.Model;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;

namespace PPS8SettingsManager.ViewModels
{
    public class DocumentLayoutViewModel : CorporateAccountViewModel
    {
        private IEDocumentLayoutSettings m_Settings;

        public string LoadsheetLayoutVersion
        {
            get
            {
                return null == m_Settings ? null : m_Settings.LoadsheetLayoutVersion;
            }
            set
            {
                // The setter dereferences m_Settings, so AccountChanged must have run first; an
                // equal value is ignored and does not mark the section changed.
                if (value != m_Settings.LoadsheetLayoutVersion)
                {
                    m_Settings.LoadsheetLayoutVersion = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => LoadsheetLayoutVersion);
                }
            }
        }

        internal override void AccountChanged()
        {
            // Replaces m_Settings with a fresh conversion, dropping any unsaved edit made for the
            // previous account.
            m_Settings = ConvertDocumentLayoutSettings(ConfigurationHelper.GetConfiguration(Account).DocumentLayouts);
            RaisePropertyChanged(() => LoadsheetLayoutVersion);            
        }

        private IEDocumentLayoutSettings ConvertDocumentLayoutSettings(CFCrewConfigFile.DocumentLayoutSettings documentLayouts)
        {
            return DocumentLayoutSettingsConverter.ConvertSettings(documentLayouts);
        }

        internal override void SaveData()
        {
            EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveDocumentLayout(Account, m_Settings);
        }

        public override string DivisionName
        {
            get
            {
                return "Document layout";
            }
        }
    }
}
