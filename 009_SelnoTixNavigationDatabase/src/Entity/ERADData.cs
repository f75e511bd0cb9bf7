/*
 * Holds one record of an airway segment between two named points: its flight level range, airport
 * and FIR inclusion and exclusion strings, end point coordinates and ids, closed and weekend
 * flags, and an SRS route. The list of SRSRouteItems is filled only through AddSRSRouteItem, which
 * ERADSRSRouteItem.SetRADData calls after setting its back reference, so the two sides stay
 * linked.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class ERADData
    {
        public int Nummer { get; set; }
        public String Annex { get; set; }
        public String Airway { get; set; }
        public String FromPoint { get; set; }
        public String ToPoint { get; set; }
        /// <summary>
        /// Flight levels are kept as raw strings, so no numeric range or ordering between FromFL
        /// and ToFL is enforced.
        /// </summary>
        public String FromFL { get; set; }
        public String ToFL { get; set; }
        public String OnlyFrom_AptFIR { get; set; }
        public String ExceptAptFIR_OnlyFrom { get; set; }
        public String OnlyTo_AptFIR { get; set; }
        public String ExceptAptFIR_OnlyTo { get; set; }
        public String NotFrom_AptFIR { get; set; }
        public String ExceptAptFIR_NotFrom { get; set; }
        public String NotTo_AptFIR { get; set; }
        public String ExceptAptFIR_NotTo { get; set; }
        public String SRSRoute { get; set; }
        public Double FromLat { get; set; }
        public Double FromLon { get; set; }
        public int FromPointId { get; set; }
        public Double ToLat { get; set; }
        public Double ToLon { get; set; }
        public int ToPointId { get; set; }
        public Boolean Closed { get; set; }
        public Boolean Weekend { get; set; }
        /// <summary>
        /// Stays null until the first item is added, so readers must treat null as having no items.
        /// </summary>
        public List<ERADSRSRouteItem> SRSRouteItems { get; set; }

        /// <summary>
        /// Creates the list on first use. Duplicates are not checked, so linking the same item
        /// twice appends it twice.
        /// </summary>
        internal void AddSRSRouteItem(ERADSRSRouteItem radSRSRouteItem)
        {
            if (SRSRouteItems == null)
            {
                SRSRouteItems = new List<ERADSRSRouteItem>();
            }
            SRSRouteItems.Add(radSRSRouteItem);
        }
    }
}
