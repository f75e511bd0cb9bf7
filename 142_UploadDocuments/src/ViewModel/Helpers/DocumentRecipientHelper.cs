/*
 * Static helpers that convert between recipient objects and a comma-separated recipient string.
 * GetRecipientsAsString joins the recipients' ToString values. AppendUserDefinedRecipient merges
 * typed text with the chosen recipients and drops entries that match an available recipient's
 * data. GetUnSelectedItems and GetRemovedItems compare typed text against the selected and
 * available lists by ToString. They find which available items were newly typed and which selected
 * ones were taken out. No state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using UploadDocuments.ViewModel.DocumentRecipients;

namespace UploadDocuments.ViewModel.Helpers
{
    public class DocumentRecipientHelper
    {
        /// <summary>
        /// Used both to split typed strings and to join results, so a single entry can never
        /// contain a comma.
        /// </summary>
        public const string Separator = ",";

        public static string GetRecipientData(string recipientString)
        {
            // Null or empty input gives an empty string; otherwise every '*' becomes '%', matching
            // AirportDocumentRecipient.GetData.
            if (string.IsNullOrEmpty(recipientString))
            {
                return string.Empty;
            }

            return ReplaceCharacters(recipientString);
        }

        public static string GetRecipientsAsString(IEnumerable<DocumentRecipients.DocumentRecipient> recipients)
        {
            // ToList enumerates the source once, so the Any check and the Select below work on the
            // same snapshot.
            var recipientList = recipients?.ToList();

            if (recipientList == null || !recipientList.Any())
            {
                return string.Empty;
            }

            // Two recipients with data "A" and "B" give "A,B"; a specific-flight entry also
            // carries its " - " time suffix here.
            return string.Join(Separator, recipientList.Select(r => r.ToString()));
        }

        public static string AppendUserDefinedRecipient(string userDefinedRecipient, IEnumerable<DocumentRecipients.DocumentRecipient> recipients, IEnumerable<DocumentRecipients.DocumentRecipient> availableRecipients)
        {
            // GetData is used, not ToString, so airport '*' become '%' and flight departure times
            // are left out.
            var stringRecipients = recipients.Select(recipient => recipient.GetData()).ToList();

            // For example, typed "X,Y" with available data "X" leaves "Y", so the result is the
            // chosen data followed by "Y".
            var reciepientsInList = RemoveAllAvailableRecipients(userDefinedRecipient, availableRecipients).Split(Separator.ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList();

            if (reciepientsInList.Any())
            {
                stringRecipients.AddRange(reciepientsInList);
            }

            var finalString = string.Join(Separator, stringRecipients);

            return finalString;
        }

        private static string RemoveAllAvailableRecipients(string userDefinedRecipient, IEnumerable<DocumentRecipients.DocumentRecipient> availableRecipients)
        {
            if (string.IsNullOrEmpty(userDefinedRecipient))
            {
                return string.Empty;
            }

            // Empty entries are kept by this split; List.Remove drops only the first match, so a
            // value typed twice survives once.
            var list = userDefinedRecipient.Split(Separator.ToCharArray()).ToList();

            foreach(var docRecipient in availableRecipients)
            {
                list.Remove(docRecipient.GetData());
            }

            return string.Join(Separator, list);
        }

        private static string ReplaceCharacters(string userDefinedRecipient)
        {
            //If it is the airport document recipient => we have to filter the '*' wit '%'
            return userDefinedRecipient.Replace("*", "%");
        }

        public static IEnumerable<DocumentRecipients.DocumentRecipient> GetUnSelectedItems(string selectedRecipientString, IEnumerable<DocumentRecipients.DocumentRecipient> selectedRecipients, IEnumerable<DocumentRecipients.DocumentRecipient> availableRecipients)
        {
            var retval = new List<DocumentRecipients.DocumentRecipient>();

            if (string.IsNullOrEmpty(selectedRecipientString) || availableRecipients == null)
            {
                return retval;
            }

            var strings = selectedRecipientString.Split(Separator.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            if (!strings.Any())
            {
                return retval;
            }

            var recipients = new List<DocumentRecipients.DocumentRecipient>(availableRecipients);
            var selected = new List<DocumentRecipients.DocumentRecipient>(selectedRecipients);

            foreach (var recipientString in strings)
            {
                // Matching is by exact ToString text, so a typed " AB1" with a space after the
                // comma does not match "AB1"; only the first available match per entry is used.
                var recipient = recipients.FirstOrDefault(ar => ar.ToString() == recipientString);
                if (recipient != null)
                {
                    // Items already selected are skipped, leaving only newly typed ones; a string
                    // typed twice adds the same recipient twice.
                    if (selected != null && selected.Any(sr => sr.ToString() == recipient.ToString()))
                    {
                        continue;
                    }
                    retval.Add(recipient);
                }
            }

            return retval;
        }

        public static IEnumerable<DocumentRecipients.DocumentRecipient> GetRemovedItems(string selectedRecipientString, IEnumerable<DocumentRecipients.DocumentRecipient> selectedRecipients, IEnumerable<DocumentRecipients.DocumentRecipient> availableRecipients)
        {
            var retval = new List<DocumentRecipients.DocumentRecipient>();

            if (availableRecipients == null)
            {
                return retval;
            }

            // Null typed text counts as empty, so every selected item found in the available list
            // is then reported as removed.
            var strings = (selectedRecipientString ?? string.Empty).Split(Separator.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            var recipients = new List<DocumentRecipients.DocumentRecipient>(availableRecipients);
            var selected = new List<DocumentRecipients.DocumentRecipient>(selectedRecipients);

            // Each selected item that is still available but no longer present in the typed text
            // goes into the result.
            foreach (var recipient in selected)
            {
                var retrivedRecipient = recipients.FirstOrDefault(ar => ar.ToString() == recipient.ToString());

                if (retrivedRecipient != null)
                {
                    if (strings != null && strings.Any(sr => sr == retrivedRecipient.ToString()))
                    {
                        continue;
                    }
                    retval.Add(retrivedRecipient);
                }
            }

            return retval;
        }
    }
}
