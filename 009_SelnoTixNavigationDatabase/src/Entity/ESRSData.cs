/*
 * Carries one route record between two points. It holds level bounds, endpoint identifiers and
 * coordinates, linked SID and STAR names, and the ordered route items that belong to it.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Entity;

public class ESRSData {
    public int Id { get; set; }
    public string FromPoint { get; set; }
    public string ToPoint { get; set; }
    public string FromFL { get; set; }
    public string ToFL { get; set; }
    public string SRSRoute { get; set; }
    public string Type { get; set; }
    public string FirstPointId { get; set; }
    public int FirstPointIdInt { get; set; }
    public double FirstPointLat { get; set; }
    public double FirstPointLon { get; set; }
    public string LastPointId { get; set; }
    public int LastPointIdInt { get; set; }
    public double LastPointLat { get; set; }
    public double LastPointLon { get; set; }
    public string SID { get; set; }
    public string STAR { get; set; }
    public bool Weekend { get; set; }
    /// <summary>
    /// Null until the first item arrives through AddSRSRouteItem, which ESRSRouteItem.SetSRSData
    /// calls.
    /// </summary>
    public List<ESRSRouteItem> SRSRouteItems { get; set; }

    internal void AddSRSRouteItem(ESRSRouteItem radSRSRouteItem) {
        // Created lazily; items are appended in call order with no duplicate check.
        if (SRSRouteItems == null) { SRSRouteItems = new List<ESRSRouteItem>(); }
        SRSRouteItems.Add(radSRSRouteItem);
    }
}
