/*
 * Collects calculation log text in a StringBuilder. Fuel comparers and other callers append
 * formatted entries in order, and ToString returns everything written so far without clearing it.
 */
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using System.Text;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.CalculationLog
{
    public class CalculationLogAppender : ICalculationLogAppender
    {
        private readonly StringBuilder m_CalculationLog;
        public CalculationLogAppender()
        {
            m_CalculationLog = new StringBuilder();
        }

        /// <summary>
        /// Adds no newline, so callers put one in the format when the entry should end a line.
        /// </summary>
        public void AppendFormat(string format, params object[] args)
        {
            m_CalculationLog.AppendFormat(format, args);
        }

        public void AppendLine(string value)
        {
            m_CalculationLog.AppendLine(value);
        }

        public override string ToString()
        {
            return m_CalculationLog.ToString();
        }
    }
}
