/*
 * Converts a UTC time into a formatted local time, using a timezone offset and an optional
 * daylight saving offset, both held as strings of seconds.
 */
using System;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime
{
    public class LocalTime
    {
        public string TimezoneOffsetInSeconds { get; set; }
        public string DaylightSavingsOffset { get; set; }
        public bool Succes { get; set; }

        /// <summary>
        /// Returns "N/A" when the offset is empty or unparsable, or when utcTime is
        /// DateTime.MinValue. A missing or unparsable daylight offset counts as none. For example,
        /// 12:00 UTC with offset "3600" and daylight "3600" prints "14:00".
        /// </summary>
        public string GetLocalTimeString(DateTime utcTime, string timeFormat = "HH:mm")
        {
            if (String.IsNullOrEmpty(TimezoneOffsetInSeconds)) return "N/A";
            if (utcTime == DateTime.MinValue) return "N/A";
            double timezoneOffsetInSeconds;
            if(!double.TryParse(TimezoneOffsetInSeconds, out timezoneOffsetInSeconds)) return "N/A";

            timezoneOffsetInSeconds = TimezoneOffsetInSeconds.ParseToDouble();
            var apTime = utcTime.AddSeconds(timezoneOffsetInSeconds);

            double daylightSavings;
            if (!double.TryParse(DaylightSavingsOffset, out daylightSavings))
                return apTime.ToString(timeFormat);

            daylightSavings = DaylightSavingsOffset.ParseToDouble();

            return apTime.AddSeconds(daylightSavings).ToString(timeFormat);
        }
    }
}
