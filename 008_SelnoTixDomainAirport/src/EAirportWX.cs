/*
 * Holds the METAR, TAF and a third text of one airport's weather report, and reads display and
 * flight values out of the METAR text. The constructor and setters fill the texts, and WXText
 * joins them for display. Pressure, TemperatureC and WindString each scan MetarText with a regular
 * expression and fall back to a fixed default when nothing matches. No parsed value is cached, so
 * every property read rescans the current text.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Pressure;
using System;

namespace SelnoTix.Domain.Airport {
    [Serializable]
    public class EAirportWX : IEAirportWX {
        private string m_ICAOCode;
        private string m_MetarText;
        private string m_TafText;
        private string m_LtaText;

        public EAirportWX() {
        }

        /// <summary>
        /// Blank or whitespace-only texts are not stored, so the matching field stays null and the
        /// properties below treat that text as absent.
        /// </summary>
        public EAirportWX(string Identifier, string metarText, string tafText, string ltaText) {
            m_ICAOCode = Identifier;

            if (!string.IsNullOrWhiteSpace(metarText)) {
                m_MetarText = metarText;
            }

            if (!string.IsNullOrWhiteSpace(tafText)) {
                m_TafText = tafText;
            }

            if (!string.IsNullOrWhiteSpace(ltaText)) {
                m_LtaText = ltaText;
            }
        }

        public string Identifier { get { return m_ICAOCode; } }

        public string MetarText {
            get {
                return m_MetarText;
            }
            set {
                m_MetarText = value;
            }
        }

        public string TafText {
            get {
                return m_TafText;
            }
            set {
                m_TafText = value;
            }
        }

        public string LtaText {
            get {
                return m_LtaText;
            }
            set {
                m_LtaText = value;
            }
        }

        public string WXText {
            get {
                // The result starts with the identifier line, then each present text under its
                // header line, with sections joined by CRLF; for XXXX with only a METAR of "Q1013"
                // it reads "XXXX\r\nMETAR:\r\nQ1013", and with no text at all the second line is
                // "No data available."
                string wxString = "";
                if (!string.IsNullOrEmpty(MetarText)) {
                    wxString = string.Format("METAR:\r\n" + MetarText);
                }
                if (!string.IsNullOrEmpty(TafText)) {
                    if (!string.IsNullOrEmpty(wxString)) {
                        wxString += "\r\n";
                    }
                    wxString += string.Format("TAF:\r\n" + TafText);
                }

                if (!string.IsNullOrEmpty(LtaText)) {
                    if (!string.IsNullOrEmpty(wxString)) {
                        wxString += "\r\n";
                    }
                    // The Lta text always comes last and gets a CRLF separator only when a section
                    // precedes it.
                    wxString += string.Format("TAF:\r\n" + LtaText);
                }

                if (string.IsNullOrEmpty(wxString)) {
                    wxString = string.Format("{0}\r\nNo data available.", Identifier);
                }
                else {
                    wxString = string.Format("{0}\r\n{1}", Identifier, wxString);
                }

                return wxString;
            }
        }

        public ASPressure Pressure {
            get {
                // A Q group such as Q1013 is read as hectopascals and is tried first; only if no Q
                // group parses is an A group such as A2992 read as inches of mercury, giving 29.92
                // after dividing by 100.
                if (!string.IsNullOrEmpty(MetarText)) {
                    // Try to find QNH Value (Metric Q-Value)
                    var regEx = System.Text.RegularExpressions.Regex.Match(MetarText, @"Q\d{3,4}");

                    if (regEx.Success) {
                        int qnhValue = 0;
                        if (int.TryParse(regEx.Value.Substring(1).Trim(), out qnhValue)) {
                            return ASPressure.Create(new HectoPascal(), qnhValue);
                        }
                    }

                    regEx = System.Text.RegularExpressions.Regex.Match(MetarText, @"A\d{4}");

                    if (regEx.Success) {
                        int qnhValue = 0;
                        if (int.TryParse(regEx.Value.Substring(1).Trim(), out qnhValue)) {
                            double qnhvalueDouble = qnhValue / 100.0;
                            return ASPressure.Create(new InchMercury(), qnhvalueDouble);
                        }
                    }
                }

                // Zero hectopascals marks a missing or unreadable METAR pressure.
                return ASPressure.Create(new HectoPascal(), 0);
            }
        }

        public double TemperatureC {
            get {
                double avg = 0;
                if (!string.IsNullOrEmpty(MetarText)) {
                    // The token must stand alone between whitespace or string ends, as in
                    // "M05/M10"; only the part before the slash is used, and a leading M makes it
                    // negative, giving -5. Without a match the result is 0.
                    var regEx = System.Text.RegularExpressions.Regex.Match(MetarText, @"(?<=^|\s)M?\d{1,2}\/M?\d{1,2}(?=\s|$)");
                    if (regEx.Success) {
                        var tempString = regEx.Value.Trim().ToUpperInvariant();
                        tempString = tempString.Substring(0, tempString.IndexOf("/", StringComparison.Ordinal));

                        int multiplicand = 1;
                        if (tempString.StartsWith("M")) {
                            multiplicand = -1;
                            tempString = tempString.Substring(1);
                        }
                        int avgTemp;
                        if (int.TryParse(tempString, out avgTemp)) {
                            avg = avgTemp * multiplicand;
                        }
                    }
                }
                return avg;
            }
        }

        public string WindString {
            get {
                string windAndSpeeddDefaultValue = "000/00";
                if (!string.IsNullOrEmpty(MetarText)) {
                    var windAndSpeeddRegEx =
                        System.Text.RegularExpressions.Regex.Match(MetarText, @"\d{5}(G\d{1,2})?(KT|MPS)");
                    // From a group such as 24015G25KT the first five digits are kept and a slash
                    // is inserted after the third, giving "240/15"; gusts and the unit are
                    // dropped, and without a match the default "000/00" is returned.
                    if (windAndSpeeddRegEx.Success &&
                        windAndSpeeddRegEx.Length > 4) {
                        windAndSpeeddDefaultValue = windAndSpeeddRegEx.Value.Trim()
                            .Substring(0, 5);
                        windAndSpeeddDefaultValue = windAndSpeeddDefaultValue.Insert(3, "/");
                    }
                }
                return windAndSpeeddDefaultValue;
            }
        }
    }
}
