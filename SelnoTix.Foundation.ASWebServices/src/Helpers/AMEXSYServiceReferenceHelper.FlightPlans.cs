using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    public partial class AMEXSYServiceReferenceHelper
    {
        /// <summary>
        /// The latest flight plan among a flight's messages (oldest first): the last "(FPL" message, or
        /// with includeChanges the last "(FPL" or "(CHG"; with an arcId only those of that aircraft
        /// identification; with acknowledgedOnly only one that a later "(ACK" message answers. Null when
        /// there is none.
        /// </summary>
        public FPLMessage GetLatestFPLMsgItem(IUser user, List<FPLMessage> messages, bool includeChanges, string arcId, bool acknowledgedOnly)
        {
            FPLMessage latest = null;
            for (int i = 0; i < messages.Count; i++)
            {
                string text = (messages[i].Text ?? "").TrimStart();
                bool isPlan = text.StartsWith("(FPL") || (includeChanges && text.StartsWith("(CHG"));
                if (!isPlan || (!string.IsNullOrEmpty(arcId) && !text.Substring(4).StartsWith("-" + arcId)))
                    continue;
                if (acknowledgedOnly && !messages.Skip(i + 1).Any(m => (m.Text ?? "").TrimStart().StartsWith("(ACK")))
                    continue;
                latest = messages[i];
            }
            return latest;
        }
    }
}
