/*
 * Base class for page creators. The constructor reads the Header and StepName attributes and the
 * Description child from one wizard-page XML element, substituting the subclass default for each
 * one that is missing. Subclasses then build their page view model from these three resolved
 * values.
 */
using System;
using System.Xml.Linq;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.ViewModel.Interfaces;

namespace UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration
{
    public abstract class XmlWizardPageCreator : IWizardPageCreator
    {
        private XElement m_Element;
        public abstract WizardPageViewModelBase CreateWizardPage();
        public abstract string DefaultHeader { get; }
        public abstract string DefaultStepName { get; }
        public abstract string DefaultPageDescription { get; }

        /// <summary>
        /// The abstract default properties are read here, during base construction, so overrides
        /// must not rely on work done in a subclass constructor body, which has not run yet.
        /// </summary>
        public XmlWizardPageCreator(XElement element)
        {
            m_Element = element;
            // Only a missing attribute falls back to the default. An attribute that is present but
            // empty, such as Header="", yields "".
            Header = TryGetAttributeValue("Header") ?? DefaultHeader;
            StepName = TryGetAttributeValue("StepName") ?? DefaultStepName;
            PageDescription = TryGetElementValue("Description") ?? DefaultPageDescription;
        }

        public string Header
        {
            get;
            set;
        }

        public string StepName
        {
            get;
            set;
        }

        public string PageDescription
        {
            get;
            set;
        }

        protected string TryGetElementValue(string elementName)
        {
            try
            {
                // A missing child makes Element return null, and reading Value then throws. The
                // catch turns that into null so the constructor uses the default. A present child
                // gives its concatenated text content.
                return m_Element.Element(elementName).Value;
            }
            catch(Exception)
            {
                return null;
            }
        }

        protected string TryGetAttributeValue(string attributeName)
        {
            try
            {
                // A missing attribute likewise ends in null, and the constructor falls back to the
                // matching default.
                return m_Element.Attribute(attributeName).Value;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
