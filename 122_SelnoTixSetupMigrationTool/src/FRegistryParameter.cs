/*
 * Reads its value from the registry. Root, key, value name and optional default come from XML
 * attributes, may themselves contain parameter names, and are expanded at resolution time before
 * FActionRegistry.GetValue does the lookup.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public  class FRegistryParameter : FParameter
    {
        private string m_root;
        private string m_key;
        private string m_valueName;
        private string m_valueDefault;

        public FRegistryParameter(FMigrationHandler handler, XmlNode parameter)
            : base(handler, parameter)
        {
            m_root = GetXMLValue("Root");
            m_key = GetXMLValue("Key");
            m_valueName = GetXMLValue("ValueName");
            // ValueDefault is optional; when it is absent it stays null, and
            // ConvertVariablesToValues returns null for it unchanged.
            m_valueDefault = GetXMLValue("ValueDefault", true);
        }

        #region Public methods

        protected override string ResolveValue(FParameters allValues)
        {
            string root = allValues.ConvertVariablesToValues(m_root);
            string key = allValues.ConvertVariablesToValues(m_key);
            string valueName = allValues.ConvertVariablesToValues(m_valueName);
            string valueDefault = allValues.ConvertVariablesToValues(m_valueDefault);
            return FActionRegistry.GetValue(root, key, valueName, valueDefault);
        }

        #endregion Public methods

    }
}
