/*
 * Parameter whose value is fixed text. From XML it is the Value attribute, expanded on first use;
 * when built from a name and a value, the base class returns the value as given, without
 * expansion.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public  class FStaticParameter : FParameter
    {
        private string m_value;

        public FStaticParameter(FMigrationHandler handler, XmlNode parameter)
            : base(handler, parameter)
        {
            m_value = GetXMLValue("Value");
        }

        public FStaticParameter(string name, string value)
            : base (name, value)
        {
        }

        
        #region Public methods

        protected override string ResolveValue(FParameters allValues)
        {
            return allValues.ConvertVariablesToValues(m_value);
        }

        #endregion Public methods

    }
}
