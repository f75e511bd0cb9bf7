/*
 * Base class for the per-page creators. It holds one page element and, on construction, reads the
 * Header and StepName attributes and the Description child, using the subclass defaults for any
 * that are absent. Subclasses build the view model and may read more values through the TryGet
 * helpers.
 */
using MVVMWizard;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using System;
using System.Xml.Linq;

namespace PPS8Wizards.ViewModel.XmlConfiguration
{
    public abstract class XmlWizardPageCreator : IWizardPageCreator
    {
        private XElement m_Element;

        public XmlWizardPageCreator(XElement element)
        {
            m_Element = element;

            // The abstract default properties are called from the base constructor; the overrides
            // shown return constants, so they work before the subclass constructor body runs.
            this.Header = TryGetAttributeValue("Header") ?? this.DefaultHeader;
            this.StepName = TryGetAttributeValue("StepName") ?? this.DefaultStepName;
            this.PageDescription = TryGetElementValue("Description") ?? this.DefaultPageDescription;
        }

        public abstract WizardPageViewModelBase CreateWizardPage();

        public string Header { get; set; }

        public string StepName { get; set; }

        public string PageDescription { get; set; }

        public abstract string DefaultHeader
        {
            get;
        }

        public abstract string DefaultStepName
        {
            get;
        }

        public abstract string DefaultPageDescription
        {
            get;
        }

        protected string TryGetElementValue(string elementName)
        {
            try
            {
                // A missing child makes Element return null, so reading Value throws, and the
                // catch turns that into null for the ?? fallbacks.
                return m_Element.Element(elementName).Value;
            }
            catch (Exception)
            {
                return null;
            }
        }

        protected string TryGetAttributeValue(string attributeName)
        {
            try
            {
                return m_Element.Attribute(attributeName).Value;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
