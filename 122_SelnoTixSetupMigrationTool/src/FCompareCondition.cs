/*
 * Decides a condition element from the migration XML by putting parameter values into two argument
 * strings and comparing the results with the operation named in the element's Condition attribute.
 * The constructor requires Arg1, Arg2 and Condition. IsTrue does the variable substitution again
 * on every call, so it always sees the current parameter values.
 */
using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FCompareCondition : FCondition
    {
        string m_argument1;
        string m_argument2;
        Compare m_compare;

        public FCompareCondition(XmlNode condition):base(condition)
        {
            initialize(GetAttribute(condition, "Arg1", false), GetAttribute(condition, "Arg2", false), GetAttribute(condition, "Condition", false));
        }

        private void initialize(string arg1, string arg2, string condition)
        {
            m_argument1 = arg1;
            m_argument2 = arg2;
            try
            {
                // Enum.Parse is case-sensitive here, so only the exact names Equal, NotEqual,
                // GreaterThan or LowerThan are accepted. Any other text, including an empty value,
                // becomes the invalid-compare error.
                m_compare = (Compare)Enum.Parse(typeof(Compare), condition);
            }
            catch(Exception)
            {
                throw new Exception(string.Format("Invalid compare '{0}'.", condition)); 
            }
        }

        public override bool IsTrue(FParameters allValues)
        {
            string v1 = allValues.ConvertVariablesToValues(m_argument1);
            string v2 = allValues.ConvertVariablesToValues(m_argument2);

            switch (m_compare)
            {
                case Compare.Equal:
                    return v1.Equals(v2);
                case Compare.NotEqual:
                    return !(v1.Equals(v2));
                case Compare.GreaterThan:
                    // Ordering is by string, not by number: "10" against "9" is lower, because '1'
                    // sorts before '9'.
                    return (v1.CompareTo(v2) == 1);
                case Compare.LowerThan:
                    return (v1.CompareTo(v2) == -1);
                default:
                    return false;
            }
        }

        private enum Compare { Equal, NotEqual, GreaterThan, LowerThan }
    }
}
