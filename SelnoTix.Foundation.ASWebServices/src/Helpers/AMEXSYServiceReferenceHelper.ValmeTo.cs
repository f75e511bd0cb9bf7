using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    /// <summary>
    /// Reads the ATC message history of a flight: the latest filed FPL, its fields and DOF, and whether an
    /// address acknowledged or cancelled it. A message's Address holds the AFTN addresses it went to
    /// (outgoing) or came from, separated by blanks.
    /// </summary>
    public partial class AMEXSYServiceReferenceHelper
    {
        // The ICAO FPL fields in their order after "(FPL".
        private static readonly string[] FieldNumbers = { "7", "8", "9", "10", "13", "15", "16", "18", "19" };

        /// <summary>
        /// The latest FPL message sent, to any address (allAddresses) or to the given one; with unwrap the copy
        /// returned has the AFTN line wraps taken out of its text: a line break stays only where a field ("-") begins,
        /// so that each field of the FPL stands on a line of its own.
        /// </summary>
        public FPLMessage GetLatestFPLMsgItem(IUser user, List<FPLMessage> messages, bool allAddresses, string address, bool unwrap)
        {
            var latest = (messages ?? new List<FPLMessage>())
                .Where(m => string.Equals(m.Type, "FPL", StringComparison.OrdinalIgnoreCase) && m.Outgoing)
                .Where(m => allAddresses || string.IsNullOrEmpty(address) || HasAddress(m, address))
                .OrderBy(m => m.MsgDate).LastOrDefault();
            if (latest == null || !unwrap)
                return latest;

            return new FPLMessage
            {
                Id = latest.Id, FPL_Id = latest.FPL_Id, Type = latest.Type, OrigType = latest.OrigType, Address = latest.Address,
                UnitName = latest.UnitName, MsgDate = latest.MsgDate, Outgoing = latest.Outgoing,
                Text = System.Text.RegularExpressions.Regex.Replace(latest.Text ?? string.Empty, @"\r?\n(?!-)", " ")
            };
        }

        /// <summary>
        /// The field of an FPL text that the code names ("-18/" is field 18), with its leading dash; empty when
        /// the text has no such field.
        /// </summary>
        public string GetFPLDataForCHGCode(string code, string fplText)
        {
            int start = (fplText ?? string.Empty).IndexOf("(FPL", StringComparison.Ordinal);
            if (start < 0)
                return string.Empty;
            int end = fplText.LastIndexOf(')');
            string body = fplText.Substring(start + 4, (end > start ? end : fplText.Length) - start - 4);
            string[] fields = body.Replace("\r", "").Replace("\n", "").Split('-').Skip(1).ToArray();
            int index = Array.IndexOf(FieldNumbers, code.Trim('-', '/'));
            return index >= 0 && index < fields.Length ? "-" + fields[index].Trim() : string.Empty;
        }

        /// <summary>"DOF/yymmdd" as the text holds it, or empty.</summary>
        public string GetDOFFromATCString(string text)
        {
            int start = (text ?? string.Empty).ToUpperInvariant().IndexOf("DOF/", StringComparison.Ordinal);
            if (start < 0)
                return string.Empty;
            int end = start + 4;
            while (end < text.Length && char.IsDigit(text[end]))
                end++;
            return text.Substring(start, end - start);
        }

        /// <summary>An address listed in a named address group belongs to a unit that acknowledges what it gets.</summary>
        public bool ExpectAck(List<AFTNAddressGroup> groups, string address)
        {
            return (groups ?? new List<AFTNAddressGroup>()).Any(g => string.Equals(g.FromEndPoint, address, StringComparison.OrdinalIgnoreCase) && !string.IsNullOrEmpty(g.GroupName));
        }

        public bool ACKReceived(IUser user, List<FPLMessage> messages, FPLMessage sent, string address)
        {
            return messages.Any(m => string.Equals(m.Type, "ACK", StringComparison.OrdinalIgnoreCase) && !m.Outgoing && m.MsgDate >= sent.MsgDate && HasAddress(m, address));
        }

        public bool CNLSent(List<FPLMessage> messages, FPLMessage sent, string address)
        {
            return messages.Any(m => string.Equals(m.Type, "CNL", StringComparison.OrdinalIgnoreCase) && m.Outgoing && m.MsgDate >= sent.MsgDate && HasAddress(m, address));
        }

        public DateTime GetMaxMsgDate(List<FPLMessage> messages)
        {
            return messages == null || messages.Count == 0 ? DateTime.MinValue : messages.Max(m => m.MsgDate);
        }

        private static bool HasAddress(FPLMessage message, string address)
        {
            return (message.Address ?? string.Empty).Split(new[] { ' ', ',', ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Any(a => string.Equals(a, address.Trim(), StringComparison.OrdinalIgnoreCase));
        }
    }
}
