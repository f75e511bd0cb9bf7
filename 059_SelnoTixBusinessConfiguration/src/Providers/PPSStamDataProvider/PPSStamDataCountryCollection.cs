/*
 * Parses a semicolon-separated country list into a fixed array of 24 strings. It writes the list
 * back either as one semicolon-joined line or as quoted values on separate CRLF lines.
 */
using System.Text;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public class PPSStamDataCountryCollection
    {
        /// <summary>
        /// Always 24 slots; slots past the parsed entries stay null.
        /// </summary>
        private string[] m_Countries;

        public PPSStamDataCountryCollection()
        {
            m_Countries = new string[24];
        }

        public PPSStamDataCountryCollection(string countriesList) : this()
        {
            // Split keeps empty entries, so A;;B fills slots 0 to 2 with A, an empty string and B.
            // More than 24 entries would index past the array and throw IndexOutOfRangeException.
            var countries = countriesList.Split(FieldSeparator.ToCharArray()[0]);
            if (countries == null)
            {
                for (int i = 57; i <= 80; i++)
                    m_Countries[i - 57] = "";
            }
            else
            {
                for (int i = 0; i < countries.Length; i++)
                {
                    var country = countries[i];
                    string countryValue;
                    if (country == null)
                        countryValue = "";
                    else
                        countryValue = country;
                    m_Countries[i] = countryValue;
                }
            }
        }

        public static string FieldSeparator => ";";

        public string[] Countries => m_Countries;

        /// <summary>
        /// Joins all 24 slots, so input A;B comes back as A;B followed by 22 more semicolons, with
        /// null slots adding nothing.
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            var first = true;
            foreach (var value in m_Countries)
            {
                if (first)
                {
                    first = false;
                    sb.Append(value);
                }
                else
                    sb.AppendFormat("{0}{1}", FieldSeparator, value);
            }
            return sb.ToString();
        }

        public string ToPPSStamDataSetting()
        {
            var sb = new StringBuilder();
            const string stringBoundary = "\"";
            const string lineEnding = "\r\n";
            foreach (var value in m_Countries)
            {
                // Only the first value goes without a leading CRLF, since its quotes make the
                // builder non-empty from then on. Null slots come out as an empty quoted pair.
                if (sb.Length == 0)
                {
                    sb.AppendFormat("{1}{0}{1}", value, stringBoundary);
                }
                else
                    sb.AppendFormat("{2}{1}{0}{1}", value, stringBoundary, lineEnding);
            }

            return sb.ToString();
        }
    }
}
