/*
 * Picks one of two strings from the XML by testing a comparison condition built from the same XML
 * node, and returns the chosen string with parameter names replaced by their values.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FConditionalParameter : FParameter
    {
        private FCondition m_condition;
        private string m_trueValue;
        private string m_falseValue;

        public FConditionalParameter(FMigrationHandler handler, XmlNode parameter)
            : base(handler, parameter)
        {
            m_condition = new FCompareCondition(parameter);
            m_trueValue =  parameter.Attributes["TrueValue"].Value;
            m_falseValue = parameter.Attributes["FalseValue"].Value;
        }

        protected override string ResolveValue(FParameters allValues)
        {
            string trueValue;
            string falseValue;
            // Both branches are converted before the condition is tested, so a name that cannot be
            // resolved in either branch throws even when that branch is not chosen.
            trueValue = allValues.ConvertVariablesToValues(m_trueValue);
            falseValue = allValues.ConvertVariablesToValues(m_falseValue);
            string value;
            if (m_condition.IsTrue(allValues))
            {
                value = trueValue;
            }
            else
            {
                value = falseValue;
            }
            return allValues.ConvertVariablesToValues(value);
        }
    }
}
