/*
 * Converts configuration strings to TimeSpan values: a comma-separated list of whole hours, a
 * single hour count, or a single minute count. Text that doesn't parse as an int falls back to an
 * empty list or a count of 0.
 */
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.Collections.Generic;

namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToTimeSpanConverter
    {
        /// <summary>
        /// Example: "6, 12,x,6" gives 6 h, 12 h, 6 h. int.TryParse allows the surrounding spaces,
        /// "x" is skipped, and order and duplicates are kept; negative entries such as "-1" are
        /// kept too.
        /// </summary>
        public static IEnumerable<TimeSpan> ConvertHoursTimeSpanList(string value)
        {
            List<TimeSpan> hoursList = new List<TimeSpan>();
            if (!string.IsNullOrEmpty(value))
            {
                string[] hours = value.Split(',');
                foreach(string hour in hours)
                {
                    int timeSpan = 0;
                    if (int.TryParse(hour, out timeSpan))
                    {
                        hoursList.Add(TimeSpan.FromHours(timeSpan));
                    }
                }
            }


            return hoursList;
        }
        /// <summary>
        /// Falls back to 0 the same way StringToIntConverter does, then turns the count into a
        /// TimeSpan through ASTime.Create&lt;Hour&gt;.
        /// </summary>
        public static TimeSpan ConvertToTimeSpanHour(string value)
        {
            int intValue = 0;
            if (!string.IsNullOrEmpty(value))
            {
                if (int.TryParse(value, out intValue))
                {
                }
            }

            return ASTime.Create<Hour>(intValue).AsTimeSpan();
        }
        public static TimeSpan ConvertToTimeSpanMinute(string value)
        {
            int intValue = StringToIntConverter.Convert(value);

            return ASTime.Create<Minute>(intValue).AsTimeSpan();
        }
    }
}
