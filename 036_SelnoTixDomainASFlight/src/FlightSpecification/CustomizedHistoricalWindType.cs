/*
 * Describes a non-forecast wind type with the fixed id 4, whose months are chosen by the caller,
 * along with a Probability value. The chosen months live in one list that both formatted
 * properties read. Each property uses only the first and last entries in stored order, so months
 * in between and any gaps never show in the output.
 */
using System.Collections.Generic;
using System;
using System.Text;
using System.Globalization;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class CustomizedHistoricalWindType : WindType
    {
        public override int TypeId
        {
            get
            {
                return 4;
            }
        }
        public override string Name
        {
            get
            {
                return "Customized Historical Winds";
            }
        }
        public override bool IsForecastedType
        {
            get
            {
                return false;
            }
        }
        public int Probability { get; set; }
        public string IncludedMonthsFLTFormatted
        {
            get
            {
                int monthsCount = m_includedMonths.Count;
                StringBuilder strbuilder = new StringBuilder();
                // Only index 0 and the last index append anything; for example, March, April, May
                // gives "3-5", one month gives "3", and an empty list gives an empty string.
                for (int i = 0; i < m_includedMonths.Count; i++)
                {
                    DateTime dateMonth = m_includedMonths[i];
                    if (i == 0)
                    {
                        strbuilder.Append(dateMonth.Month);
                    }
                    if (i > 0 && monthsCount == i + 1)
                    {
                        strbuilder.Append('-');
                        strbuilder.Append(dateMonth.Month);
                    }
                }
                return strbuilder.ToString();
            }
        }
        public string IncludedMonthsRange
        {
            get
            {
                StringBuilder strbuilder = new StringBuilder();

                // Months print as invariant-culture abbreviations, so March through May gives
                // "Mar-May", a single month gives "Mar", and an empty list gives an empty string.
                if (m_includedMonths.Count > 1)
                {
                    DateTime dateFirstMonth = m_includedMonths[0];
                    DateTime dateLastMonth = m_includedMonths[m_includedMonths.Count - 1];

                    strbuilder.Append(dateFirstMonth.ToString("MMM", CultureInfo.InvariantCulture));
                    strbuilder.Append('-');
                    strbuilder.Append(dateLastMonth.ToString("MMM", CultureInfo.InvariantCulture));
                }

                if (m_includedMonths.Count == 1)
                {
                    DateTime dateSingleMonth = m_includedMonths[0];
                    strbuilder.Append(dateSingleMonth.ToString("MMM", CultureInfo.InvariantCulture));
                }

                return strbuilder.ToString();
            }
        }

        public List<DateTime> IncludedMonths
        {
            get
            {
                return m_includedMonths;
            }
            // Replaces the list as a whole; both formatted getters read its Count, so they need a
            // non-null list.
            set
            {
                m_includedMonths = value;
            }
        }
        private List<DateTime> m_includedMonths = new List<DateTime>();
    }
}
