using System;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// One row of the CDR (conditional route) table: an airway portion, its level band, its
    /// availability per weekday and its validity period.
    /// </summary>
    public class ECDRData
    {
        public int Id { get; set; }
        public string AirwayId { get; set; }
        public string FromPoint { get; set; }
        public string ToPoint { get; set; }
        public int MinFl { get; set; }
        public int MaxFl { get; set; }
        public string Monday { get; set; }
        public string Tuesday { get; set; }
        public string Wednesday { get; set; }
        public string Thursday { get; set; }
        public string Friday { get; set; }
        public string Saturday { get; set; }
        public string Sunday { get; set; }
        public string CDRCategory { get; set; }
        public int FromLat { get; set; }
        public int FromLon { get; set; }
        public int ToLat { get; set; }
        public int ToLon { get; set; }
        public string Route { get; set; }
        public DateTime? ValidFrom { get; set; }
        public DateTime? ValidTo { get; set; }
        public int FromId { get; set; }
        public int ToId { get; set; }
    }
}
