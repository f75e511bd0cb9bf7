/*
 * Turns a wizard XML file into page view models. The constructor maps each known element name to a
 * creator type. GeneratePages loads the file, reads the first Title element, then visits every
 * descendant of each WizardPages element in document order, building one page for each element
 * whose local name is registered. Elements with any other name are skipped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.Interfaces;
using UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration.PageCreators;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration
{
    public class XmlWizardFactory : IWizardFactory
    {
        private string m_ConfigurationPath;
        /// <summary>
        /// Keys are element local names, and values are creator types. Registering the same key
        /// twice makes Dictionary.Add throw inside the constructor.
        /// </summary>
        private Dictionary<string, Type> m_Factories = new Dictionary<string, Type>();

        public XmlWizardFactory(string configurationFilePath)
        {
            m_ConfigurationPath = configurationFilePath;
            RegisterCreator<PreparationPageCreator>("PreparationPage");
            RegisterCreator<WelcomePageCreator>("WelcomePage");
            RegisterCreator<SelectAccountsToMigratePageCreator>("SelectAccountsToMigratePage");
            RegisterCreator<ConfirmationPageCreator>("ConfirmationPage");
            RegisterCreator<ExitPageCreator>("ExitPage");
        }

        private bool IsKnownPageDefinition(string key)
        {
            return m_Factories.ContainsKey(key);
        }

        private void RegisterCreator<T>(string key)
            where T : XmlWizardPageCreator
        {
            m_Factories.Add(key, typeof(T));
        }

        private WizardPageViewModelBase CreatePage(XElement element)
        {
            // The creator type needs a public constructor taking a single XElement, which
            // Activator selects from the argument array.
            var pageCreator = Activator.CreateInstance(m_Factories[element.Name.LocalName], new object[] { element });
            var creator = pageCreator as IWizardPageCreator;
            return creator.CreateWizardPage();
        }

        public IEnumerable<WizardPageViewModelBase> GeneratePages(out string title)
        {
            // XDocument.Load throws on a missing or malformed file, and MainViewModel catches that
            // to try its fallback.
            XDocument document = XDocument.Load(m_ConfigurationPath);
            // First throws when the file has no Title element, which also sends MainViewModel to
            // its fallback.
            title = document.Descendants("Title").First().Value;
            List<WizardPageViewModelBase> viewModels = new List<WizardPageViewModelBase>();
            // Descendants() is used, not Elements(), so nested elements are visited too. For
            // example, a Description inside a WelcomePage is seen but skipped because it is not a
            // registered name.
            foreach (XElement wizardPageElement in document.Descendants("WizardPages").Descendants())
            {
                if (IsKnownPageDefinition(wizardPageElement.Name.LocalName))
                {
                    viewModels.Add(CreatePage(wizardPageElement));
                }
            }

            return viewModels;
        }
    }
}
