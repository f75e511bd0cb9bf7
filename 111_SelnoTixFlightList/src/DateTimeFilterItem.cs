using System;
using System.Linq;
using Telerik.Windows.Data;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Class to support the filtering of RadGridView on DateTime (based on both Date and Time)
    /// See: http://www.telerik.com/support/code-library/advanced-datetime-filtering
    /// </summary>
    public class DateTimeFilterItem : CompositeFilterDescriptor
    {
        /// <summary>
        /// This constructor take the period of time
        /// </summary>
        /// <param name="fromTime">The "from" limit in the range</param>
        /// <param name="toTime">The "to" limit in the range</param>
        public DateTimeFilterItem(DateTime fromTime, DateTime toTime)
        {
            // Both bounds are inclusive; each instance builds its two descriptors only once, here
            // or in the other constructor.
            SetValidityPeriod(fromTime, toTime);
        }
        /// <summary>
        /// Predefined range list including:
        /// Any Period        - works as a before and after that day constructor
        /// Prev 2 Next 6 Hrs - works with the DateTime.UtcNow
        /// Today             - works from 00:00 till 23:59 on selected day
        /// Tomorrow          - works from 00:00 till 23:59 on selected day
        /// Next 24 Hrs       - works with the DateTime.UtcNow
        /// Next 120 Hrs       - works with the DateTime.UtcNow
        /// Next 14 Days       - works with the DateTime.UtcNow
        /// Next 90 Days       - works with the DateTime.UtcNow
        /// Last 7 Days       - works with the DateTime.UtcNow
        /// </summary>
        /// <param name="description">should pick one of the above name</param>
        public DateTimeFilterItem(String description)
        {
            DateTime fromTime, toTime;
            // The description must equal one of the localized preset strings exactly; any other
            // text throws NotSupportedException.
            if (description == Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod)
            {
                // MinValue and MaxValue as bounds let every STD pass.
                fromTime = DateTime.MinValue;
                toTime = DateTime.MaxValue;
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Prev2Next6Hrs)
            {
                fromTime = DateTime.UtcNow.AddHours(-2);
                toTime = DateTime.UtcNow.AddHours(6);
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Today)
            {
                // Today and Tomorrow use the UTC calendar day, not the local one.
                fromTime = new DateTime(DateTime.UtcNow.Year, DateTime.UtcNow.Month, DateTime.UtcNow.Day, 0, 0, 0);
                toTime = new DateTime(DateTime.UtcNow.Year, DateTime.UtcNow.Month, DateTime.UtcNow.Day, 23, 59, 59);
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Tomorrow)
            {
                // Adding the day before taking Year, Month and Day handles rollover, e.g. 31 Dec
                // becomes 1 Jan of the next year.
                DateTime tomorrow = DateTime.UtcNow.AddDays(1);
                fromTime = new DateTime(tomorrow.Year, tomorrow.Month, tomorrow.Day, 0, 0, 0);
                toTime = new DateTime(tomorrow.Year, tomorrow.Month, tomorrow.Day, 23, 59, 59);
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Next24Hrs)
            {
                fromTime = DateTime.UtcNow;
                toTime = DateTime.UtcNow.AddDays(1);
            }
            else if(description == Strings.FlightListView_PeriodFilterDescriptor_Next120Hrs)
            {
                fromTime = DateTime.UtcNow;
                toTime = DateTime.UtcNow.AddHours(120);
            }
            else if(description == Strings.FlightListView_PeriodFilterDescriptor_Next14Days)
            {
                fromTime = DateTime.UtcNow;
                toTime = DateTime.UtcNow.AddDays(14);
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Next90Days)
            {
                fromTime = DateTime.UtcNow;
                toTime = DateTime.UtcNow.AddDays(90);
            }
            else if (description == Strings.FlightListView_PeriodFilterDescriptor_Last7Days)
            {
                fromTime = DateTime.UtcNow.AddDays(-7);
                toTime = DateTime.UtcNow;
            }
            else
                throw new NotSupportedException(String.Format("The DateTimeFilter with description: {0} is not supported", description));

            // Only preset filters get a Description; the range constructor leaves it null.
            Description = description;
            SetValidityPeriod(fromTime, toTime);

        }

        /// <summary>
        /// Filter depends on STD columns type of datetime variable. The filter products a filter which gives you STD columns which falls between those period of time
        /// </summary>
        /// <param name="fromTime">The"from" limit in the range</param>
        /// <param name="toTime">The "to" limit in the range</param>
        private void SetValidityPeriod(DateTime fromTime, DateTime toTime)
        {
            // FromTime and ToTime only record the bounds; setting them later does not change the
            // descriptors built below.
            FromTime = fromTime;
            ToTime = toTime;
            FilterDescriptor greaterThanFilter = new FilterDescriptor();
            // The member name must match the STD property of the grid items, or the filter cannot
            // bind.
            greaterThanFilter.Member = "STD";
            greaterThanFilter.Operator = FilterOperator.IsGreaterThanOrEqualTo;
            greaterThanFilter.Value = fromTime;

            FilterDescriptor lessThanFilter = new FilterDescriptor();
            lessThanFilter.Member = "STD";
            lessThanFilter.Operator = FilterOperator.IsLessThanOrEqualTo;
            lessThanFilter.Value = toTime;

            this.FilterDescriptors.Add(greaterThanFilter);
            this.FilterDescriptors.Add(lessThanFilter);
        }

        /// <summary>
        /// keep track of the period time in the filter descriptor
        /// </summary>
        public DateTime FromTime
        {
            get;
            set;
        }

        /// <summary>
        /// keep track of the period time in the filter descriptor
        /// </summary>
        public DateTime ToTime
        {
            get;
            set;
        }

        /// <summary>
        /// If it is predefined range filter, then use this description, otherwise use the default one which is based on the System.String value of the wpf control
        /// </summary>
        public string Description
        {
            get;
            set;
        }
    }
}
