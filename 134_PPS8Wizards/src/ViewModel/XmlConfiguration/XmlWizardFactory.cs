/*
 * Reads a wizard configuration XML file and turns it into a title plus an ordered list of page
 * view models. The constructor maps element names to creator types. GeneratePages loads the file
 * and takes the first Title element. For every element under WizardPages whose local name is
 * registered, it builds the matching creator by reflection and asks that creator for its page.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using PPS8Wizards.ViewModel.XmlConfiguration.PageCreators;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security;
using System.Xml.Linq;
using System.Xml.Schema;

namespace PPS8Wizards.ViewModel.XmlConfiguration
{
    public class XmlWizardFactory : IWizardFactory
    {
        private string m_ConfigurationPath;

        /// <summary>
        /// Keys are XML local names; registering the same key twice makes Dictionary.Add throw.
        /// </summary>
        private Dictionary<string, Type> m_Factories = new Dictionary<string, Type>();

        public XmlWizardFactory(string configurationFilePath)
        {
            m_ConfigurationPath = configurationFilePath;


            RegisterCreator<WelcomePageCreator>("WelcomePage");
            RegisterCreator<CreatoUserPageCreator>("CreateUserPage");
            RegisterCreator<CreateAccountPageCreator>("CreateAccountPage");
            RegisterCreator<SharedDataPageCreator>("SharedDataPathPage");
            RegisterCreator<ConfirmationPageCreator>("ConfirmationPage");
            RegisterCreator<ExitPageCreator>("ExitPage");
            RegisterCreator<CreateUserAccountPageCreator>("CreateUserAccountPage");
            RegisterCreator<ExitUserAccountPageCreator>("ExitUserAccountPage");
        }

        private bool IsKnownPageDefinition(string key)
        {
            return m_Factories.ContainsKey(key);
        }

        private void RegisterCreator<T>(string key) where T : XmlWizardPageCreator
        {
            m_Factories.Add(key, typeof(T));
        }

        private WizardPageViewModelBase CreatePage(XElement element)
        {
            // Activator passes the element to the creator's constructor, so each registered
            // creator needs a public constructor taking one XElement.
            return (Activator.CreateInstance(m_Factories[element.Name.LocalName], element) as IWizardPageCreator).CreateWizardPage();
        }

        public IEnumerable<WizardPageViewModelBase> GeneratePages(out string title)
        {
            // Load throws on a missing or malformed file and First throws when there is no Title
            // element; MainViewModel catches both.
            XDocument document = XDocument.Load(m_ConfigurationPath);

            title = document.Descendants("Title").First().Value;

            List<WizardPageViewModelBase> wizardPages = new List<WizardPageViewModelBase>();
            // Descendants visits all depths, so child elements such as Description are seen too,
            // but they are skipped unless their name is a registered key. Pages keep document
            // order.
            foreach (var element in document.Descendants("WizardPages").Descendants())
            {
                if (IsKnownPageDefinition(element.Name.LocalName))
                {
                    wizardPages.Add(CreatePage(element));
                }
            }

            return wizardPages;
        }
    }
}
