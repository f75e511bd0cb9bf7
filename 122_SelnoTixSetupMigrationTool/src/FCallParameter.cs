/*
 * Resolves a parameter to one of the tool's call arguments: the ArgsIndex attribute picks the
 * slot, and the value comes from the "#Argument<n>" entry that FParameters registers for each
 * argument when it is built.
 */
using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FCallParameter : FParameter
    {
        private int m_argsIndex;

        public FCallParameter(FMigrationHandler handler, XmlNode parameter)
            : base(handler, parameter)
        {
            // A missing or non-numeric ArgsIndex attribute fails here, at construction.
            m_argsIndex = Convert.ToInt32(parameter.Attributes["ArgsIndex"].Value);
        }

        #region Public methods

        protected override string ResolveValue(FParameters allValues)
        {
            string parameterName = GetReservedName(m_argsIndex);
            return allValues.GetValue(parameterName);
        }

        public static string GetReservedName (int argumentIndex)
        {
            return "#Argument" + argumentIndex.ToString();
        }

        #endregion Public methods
    }
}
