/*
 * Read-only contract for a route or intersection point: its coordinates, accumulated distance,
 * metadata, the areas it leaves and enters, and a PointType flag.
 */
using System;

namespace SelnoTix.Utility.GeoTools
{
    public interface IPoint
    {
        string Identifier { get; }
        double Lat { get; }
        double Lon { get; }
        double DistanceAccumulated { get; }
        string Meta { get; }
        PointType Type { get; }
        IAreaInfo FromArea { get; }
        IAreaInfo ToArea { get; }
    }

    public enum PointType 
    {
        Intersectionpoint,
        Routepoint
    }
}
