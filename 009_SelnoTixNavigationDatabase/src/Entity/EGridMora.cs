/*
 * Models a one-degree grid cell, keyed by the integer latitude and longitude of its south-west
 * corner and carrying a height string. GetGridMoraIndex numbers cells row by row, and
 * GetGridMoraIndexFromPosition first floors an arbitrary coordinate to its cell corner.
 * GetSpatialShape turns the cell into a WGS 84 geography polygon on its first call and caches it.
 */
using System;
using System.Data.SqlTypes;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils.SpatialExtensions;
using Microsoft.SqlServer.Types;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class EGridMora : IEGridMora
    {
        /// <summary>
        /// Holds the polygon after the first successful build; a later change to Latitude or
        /// Longitude does not rebuild it.
        /// </summary>
        private SqlGeography _spatialShape;
        
        /// <summary>
        /// Size of grid cell measured in degrees
        /// </summary>
        private const double LongitudeGridSizeDegrees = 1.0;
        private const double LatitudeGridSizeDegrees = 1.0;

        /// <summary>
        /// South latitude boundary
        /// </summary>
        public int Latitude { get; set; }

        /// <summary>
        /// West longitude boundary
        /// </summary>
        public int Longitude { get; set; }

        /// <summary>
        /// Terrain height 
        /// </summary>
        public string Height { get; set; }
        
        public int Index => GetGridMoraIndex(Latitude, Longitude);

        public static int GetGridMoraIndexFromPosition(ISphericalCoordinate position)
        {
            // Floor rather than a cast, so negative coordinates fall into the cell to the south or
            // west: -0.5 gives -1, where a cast would give 0.
            int lat = (int)Math.Floor(position.Latitude);
            int lon = (int)Math.Floor(position.Longitude);
            return GetGridMoraIndex(lat, lon);
        }

        public static int GetGridMoraIndex(int latitude, int longitude)
        {
            // Shifts both axes to start at zero; for example latitude 10 and longitude -5 give 175
            // + 100 * 360 = 36175, and corners -90..89 by -180..179 map to 0..64799.
            int normLat = latitude + 90;
            int normLon = longitude + 180;
            int worldWidth = 360;
            return (normLon + normLat * worldWidth);
        }
        
        public SqlGeography GetSpatialShape()
        {
            // These two corner cells return null without building a polygon.
            if (Latitude == -90 && Longitude == -180 || Latitude == 89 && Longitude == 179)
            {
                return null;
            }
            try
            {
                if (_spatialShape == null)
                {
                    // Ring runs through the south-west, south-east, north-east and north-west
                    // corners and back to the south-west.
                    string spatialStr = "POLYGON((";

                    var pt = new ASSphereCoord2D(Latitude, Longitude);
                    spatialStr += pt.GetSpatialString() + ", ";

                    pt = new ASSphereCoord2D(Latitude, Longitude + LongitudeGridSizeDegrees);
                    spatialStr += pt.GetSpatialString() + ", ";


                    pt = new ASSphereCoord2D(Latitude + LatitudeGridSizeDegrees, Longitude + LongitudeGridSizeDegrees);
                    spatialStr += pt.GetSpatialString() + ", ";

                    pt = new ASSphereCoord2D(Latitude + LatitudeGridSizeDegrees, Longitude);
                    spatialStr += pt.GetSpatialString() + ", ";

                    // Repeat first item to close polygon
                    pt = new ASSphereCoord2D(Latitude, Longitude);
                    spatialStr += pt.GetSpatialString();


                    spatialStr += "))";

                    // Parsed as well-known text with SRID 4326.
                    _spatialShape = SqlGeography.STPolyFromText(new SqlChars(new SqlString(spatialStr)), 4326);
                    // MCT polygon have a mis-oriented vertex that makes the SSqlGeography type think 
                    // the polygon should cover the entire globe without the polygon 
                    // (i.e. the complement solution).We try to make that it is valid, and in the processed it will change the orientation.
                    if (_spatialShape.STIsValid() == false)
                    {
                        _spatialShape = _spatialShape.MakeValid();
                    }
                }
                return _spatialShape;
            }
            catch (Exception e)
            {
                // Failures are only logged at debug level, and the caller gets null as for the
                // skipped cells.
                ASLogManager.Instance.GetLogger(typeof(EGridMora)).DebugFormat("Error getting spatial shape for GridMora object: {0}", e);
            }
            return null;
        }

        
        /// <summary>
        /// Values are stored as given with no range check.
        /// </summary>
        public EGridMora(int latitude, int longitude, string height)
        {
            Latitude = latitude;
            Longitude = longitude;
            Height = height;
        }
    }
}
