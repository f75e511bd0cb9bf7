/*
 * Recipient for one flight that adds an optional scheduled departure time, kept as a DateTime and
 * exchanged as a 12-digit yyyyMMddHHmm string. SetScheduledDepartureTime ignores null,
 * wrong-length or unparsable input and keeps the earlier value. Like all flights, it reports
 * mission id 1.
 */
using System;
using System.Globalization;

namespace UploadDocuments.ViewModel.DocumentRecipients
{
    public class SpecificFlightDocumentRecipient : DocumentRecipient
    {
        private const string ScheduledDepartureTimeFormat = "yyyyMMddHHmm";

        public override RecipientTypes RecipientType => RecipientTypes.SpecificFlight;

        private DateTime ScheduledDepartureTime { get; set; }

        public string GetScheduledDepartureTime()
        {
            // MinValue is the default of an unset property, so it stands for no time and reads
            // back as an empty string.
            if (ScheduledDepartureTime == DateTime.MinValue)
            {
                return string.Empty;
            }

            return ScheduledDepartureTime.ToString(ScheduledDepartureTimeFormat, CultureInfo.InvariantCulture);
        }

        public void SetScheduledDepartureTime(string departureTimeString)
        {
            if (string.IsNullOrEmpty(departureTimeString))
            {
                return;
            }

            // The format always yields exactly 12 characters, so any other length is rejected
            // before parsing.
            if (departureTimeString.Length != 12)
            {
                return;
            }

            // The invariant culture keeps the year digits in the Gregorian calendar whatever the
            // current culture is.
            var isValidDateTime = DateTime.TryParseExact(departureTimeString, ScheduledDepartureTimeFormat, CultureInfo.InvariantCulture,
                DateTimeStyles.None, out var scheduledDepartureTime);
            if (!isValidDateTime)
            {
                return;
            }

            ScheduledDepartureTime = scheduledDepartureTime;
        }

        public override int GetMissionId()
        {
            return 1;
        }

        public override string ToString()
        {
            var recipientString = base.ToString();
            var scheduledDateString = GetScheduledDepartureTime();

            // Without a time the text equals the plain data; with one it reads as data, " - ",
            // then the 12 digits.
            return recipientString + (string.IsNullOrEmpty(scheduledDateString) ? "" : " - " + scheduledDateString);
        }
    }
}
