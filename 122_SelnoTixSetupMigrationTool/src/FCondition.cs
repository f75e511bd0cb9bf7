/*
 * Base of every condition kind. The constructor reads the optional AndOr attribute and uses And
 * when it is absent. Subclasses implement IsTrue against the parameter set. IsOr tells the owning
 * condition list that this condition starts a new alternative group.
 */
using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public abstract class FCondition
    {
        AndOr m_andOr;
        public abstract bool IsTrue(FParameters allValues);

        public FCondition(XmlNode condition)
        {
            string condValue = GetAttribute(condition, "AndOr", true);
            if (condValue != "")
            {
                try
                {
                    // Parsing is case-sensitive, so only "And" or "Or" are accepted.
                    m_andOr = (AndOr)Enum.Parse(typeof(AndOr), condValue);
                }
                catch (Exception)
                {
                    throw new Exception(string.Format("Invalid and/or specifiaction '{0}'.", condValue));
                }
            }
            else
            {
                m_andOr = AndOr.And;
            }
        }

        /// <summary>
        /// When allowNull is true, a missing attribute gives an empty string. In every other
        /// failing case, such as a missing required attribute or a null node, the "not specified"
        /// error is thrown.
        /// </summary>
        internal string GetAttribute(XmlNode node, string name, bool allowNull)
        {
            try
            {
                if (allowNull && node.Attributes[name] == null)
                    return "";
                return node.Attributes[name].Value;
            }
            catch (Exception)
            {
                throw new Exception(string.Format("Argument '{0}' for condition is not specified.", name));
            }
        }

        public bool IsOr
        {
            get
            {
                return m_andOr == AndOr.Or;
            } 
        }

        private enum AndOr { And, Or }
    }
}
