using System;

namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    /// <summary>
    /// Reads ATC messages for people: a cancel message "(CNL-ID-ADEPTIME-DEST-...)" in plain words, for the
    /// confirmation before it goes to units that take no ICAO messages.
    /// </summary>
    public class TELREREXServiceReferenceHelper
    {
        public string GetNONICAOCancelstring(string cnlText, int fplId)
        {
            string text = (cnlText ?? string.Empty).Replace("\r", "").Replace("\n", "").Trim();
            if (!text.StartsWith("(CNL-", StringComparison.OrdinalIgnoreCase))
                return text;

            string[] fields = text.Trim('(', ')').Split('-');
            if (fields.Length < 4 || fields[2].Length < 4)
                return text;

            string departure = fields[2].Substring(0, 4), time = fields[2].Substring(4);
            string result = string.Format("Cancel flight {0} from {1}{2} to {3}", fields[1], departure, time.Length > 0 ? " at " + time : string.Empty, fields[3].Length >= 4 ? fields[3].Substring(0, 4) : fields[3]);
            int dof = text.IndexOf("DOF/", StringComparison.OrdinalIgnoreCase);
            return dof >= 0 ? result + " on " + text.Substring(dof + 4).TrimEnd(')').Trim() : result;
        }
    }
}
