/*
 * Holds scheduled-flight-planning options as raw strings and exposes each one through a getter
 * that parses it again on every read, using the converters in the Converters namespace. Nothing is
 * cached, so changing a string property changes every getter that depends on it at once. The
 * hour-list getters combine three values (an ALL flag, LatestUpload from LatestUpdateMinutes, and
 * EarliestUpload from UploadHours) and pass them to the private ConvertHoursTimeSpanList. Text
 * that doesn't parse falls back to 0, false, an empty list or the converter's default enum value.
 */
using SelnoTix.Business.Configuration.Model.Converters;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Business.Configuration.Model
{
    public class ScheduledFlightPlanningSettings
    {
        /// <summary>
        /// Holds either a comma-separated hour list such as "6,12,18" or text containing the
        /// uppercase substring ALL, which switches the getters to a generated hour range.
        /// </summary>
        public string UploadHours { get; set; }
        /// <summary>
        /// With ALL, the list is every whole hour from LatestUpload up to, but not including,
        /// EarliestUpload (24 h); otherwise it is the parsed UploadHours list.
        /// </summary>
        public IEnumerable<TimeSpan> UploadHoursTimeSpanList 
        { 
            get
            {
                return ConvertHoursTimeSpanList(UploadHours, AlwaysUpload, LatestUpload, EarliestUpload);
            }
        }
        /// <summary>
        /// This is a case-sensitive substring test, so "all" does not match while "ALL,6" does. Any
        /// numbers beside ALL are then ignored by the list getters.
        /// </summary>
        public bool AlwaysUpload
        {
            get
            {
                return !string.IsNullOrEmpty(UploadHours) &&  UploadHours.Contains("ALL");
            }
        }

        /// <summary>
        /// With ALL this is fixed at 24 hours; otherwise it is the largest listed hour.
        /// </summary>
        public TimeSpan EarliestUpload
        {
            get
            {
                if (AlwaysUpload)
                {
                    return TimeSpan.FromHours(24);
                }
                // DefaultIfEmpty supplies default(TimeSpan), so TimeSpan.Zero is returned when no
                // entry parses. Example: "6,18,x" gives 18 h, and "x" alone gives zero.
                return StringToTimeSpanConverter.ConvertHoursTimeSpanList(UploadHours).DefaultIfEmpty().Max();
            }
        }
        public string AutoUploadFilter { get; set; }
        /// <summary>
        /// Null, empty or unrecognised AutoUploadFilter text gives TypeOfUploadFilterSettings.None.
        /// </summary>
        public TypeOfUploadFilterSettings AutoUploadFilterType 
        {
            get
            {
                return StringToUploadFilterTypeConverter.Convert(AutoUploadFilter);
            }
        }
        public bool AlwaysOptimizeRoute
        {
            get
            {
                return !string.IsNullOrEmpty(OptimizeRouteHours) && OptimizeRouteHours.Contains("ALL");
            }
        }
        public string OptimizeRouteHours { get; set; }
        public IEnumerable<TimeSpan> OptimizeRouteHoursTimeSpanList
        {
            get
            {
                // The range end passed here is EarliestUpload, which comes from UploadHours, not
                // OptimizeRouteHours. Example: with OptimizeRouteHours "ALL" and UploadHours
                // "6,18", the list runs from LatestUpload's whole hours up to 17 h.
                return ConvertHoursTimeSpanList(OptimizeRouteHours, AlwaysOptimizeRoute, LatestUpload, EarliestUpload);
            }
        }
        public string ATCFilingHoursPriorSTD { get; set; }
        public TimeSpan ATCFilingHoursPriorSTDTimeSpan
        {
            get
            {
                // Whole hours only; null, empty or non-integer text gives a count of 0.
                return StringToTimeSpanConverter.ConvertToTimeSpanHour(ATCFilingHoursPriorSTD);
            }
        }
        public string LatestUpdateMinutes { get; set; }
        public TimeSpan LatestUpload
        {
            get
            {
                // Reads LatestUpdateMinutes through ConvertToTimeSpanMinute; non-integer text
                // gives a count of 0. A zero result makes the ALL hour range start at hour 0.
                return StringToTimeSpanConverter.ConvertToTimeSpanMinute(LatestUpdateMinutes);
            }
        }
        public string CargoDifference { get; set; }
        public int CargoDifferenceInt
        {
            get
            {
                // This and the other *Int getters return 0 for null, empty or non-integer text, so
                // a 0 cannot be told apart from a missing value.
                return StringToIntConverter.Convert(CargoDifference);
            }
        }
        public string ZeroFuelMassDifference { get; set; }
        public int ZeroFuelMassDifferenceInt
        {
            get
            {
                return StringToIntConverter.Convert(ZeroFuelMassDifference);
            }
        }
        public string PaxDifference { get; set; }
        public int PaxDifferenceInt
        {
            get
            {
                return StringToIntConverter.Convert(PaxDifference);
            }
        }
        public string AllowPaxOffload { get; set; }
        public bool AllowPaxOffloadBool
        {
            get
            {
                // The *Bool getters here accept only a case-insensitive "true"; "1" or "Y" read as
                // false, unlike StamDataSettings.GetBoolFromString.
                return StringToBoolConverter.Convert(AllowPaxOffload);
            }
        }
        public string AllowCargoOffload { get; set; }
        public bool AllowCargoOffloadBool
        {
            get
            {
                return StringToBoolConverter.Convert(AllowCargoOffload);
            }
        }
        public string AllowUnderfuel { get; set; }
        public bool AllowUnderfuelBool
        {
            get
            {
                return StringToBoolConverter.Convert(AllowUnderfuel);
            }
        }
        public string AcceptNoWind { get; set; }
        public bool AcceptNoWindBool
        {
            get
            {
                return StringToBoolConverter.Convert(AcceptNoWind);
            }
        }
        public string AllowDCTRoutes { get; set; }
        public bool AllowDCTRoutesBool
        {
            get
            {
                return StringToBoolConverter.Convert(AllowDCTRoutes);
            }
        }
        public string AllowRouteUploadType { get; set; }
        public TypeOfRouteUploadSettings AllowRouteUploadTypeType
        {
            get
            {
                // Null, empty or unrecognised text gives TypeOfRouteUploadSettings.NonValidRoute.
                return StringToRouteUploadTypeConverter.Convert(AllowRouteUploadType);
            }
        }
        public string UseRouteFromType { get; set; }
        public TypeOfUseRouteFromSettings UseRouteFromTypeType
        {
            get
            {
                // This and UseAlternateRouteFromTypeType fall back to
                // TypeOfUseRouteFromSettings.Company for null, empty or unrecognised text.
                return StringToRouteFromTypeConverter.Convert(UseRouteFromType);
            }
        }
        public string UseAlternateRouteFromType { get; set; }
        public TypeOfUseRouteFromSettings UseAlternateRouteFromTypeType
        {
            get
            {
                return StringToRouteFromTypeConverter.Convert(UseAlternateRouteFromType);
            }
        }
        public string CleanOrphanedCBFlights { get; set; }
        public bool CleanOrphanedCBFlightsBool
        {
            get
            {
                return StringToBoolConverter.Convert(CleanOrphanedCBFlights);
            }
        }
        public string EnableOptimumFLAlternates { get; set; }
        public bool EnableOptimumFLAlternatesBool
        {
            get
            {
                return StringToBoolConverter.Convert(EnableOptimumFLAlternates);
            }
        }
        public string NextLegUnknownNoTankering { get; set; }
        public bool NextLegUnknownNoTankeringBool
        {
            get
            {
                return StringToBoolConverter.Convert(NextLegUnknownNoTankering);
            }
        }

        /// <summary>
        /// Builds an hour list either as a generated range or by parsing the string. The two
        /// TimeSpan bounds are used only on the range path, and hours only on the parse path.
        /// </summary>
        private IEnumerable<TimeSpan> ConvertHoursTimeSpanList(string hours, bool alwaysUpload, TimeSpan latestUpload, TimeSpan earliestUpload)
        {
            List<TimeSpan> hoursList = new List<TimeSpan>();
            // Example: latestUpload of 2 h 30 min and earliestUpload of 24 h give 2 h through 23
            // h, 22 entries. If latestUpload reaches earliestUpload, the list is empty.
            if (alwaysUpload)
            {
                // Only the whole hours of latestUpload are used, so leftover minutes are
                // dropped.
                for (int i = (int)latestUpload.TotalHours; i < earliestUpload.TotalHours; i++)
                {
                    hoursList.Add(TimeSpan.FromHours(i));
                }
            }
            else
            {
                // ToList copies the converter's result into this method's own list.
                hoursList = StringToTimeSpanConverter.ConvertHoursTimeSpanList(hours).ToList();   
            }

            return hoursList;
        }
    }
}
