/*
 * Serves the grid MORA cells that a route path crosses. The constructor sorts the supplied cells
 * once into 32 regions, each 45 by 45 degrees of latitude and longitude. Each query tests the
 * cells of every region in parallel against the path with a spatial intersection. It then merges
 * the hits into one list and logs how long the query took.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora
{
    public class MGridMoraDataProvider : IMGridMoraDataProvider
    {
        /// <summary>
        /// A whole-degree latitude and longitude box, together with the cells whose coordinates
        /// fall inside it.
        /// </summary>
        private class EarthRegion
        {
            public int LowerLatitude { get; }
            public int UpperLatitude { get; }
            public int LowerLongitude { get; }
            public int UpperLongitude { get; }

            public List<IEGridMora> GridMoraElements { get; set; }

            public EarthRegion(int lowerLatitude, int upperLatitude, int lowerLongitude, int upperLongitude)
            {
                this.LowerLatitude = lowerLatitude;
                this.UpperLatitude = upperLatitude;
                this.LowerLongitude = lowerLongitude;
                this.UpperLongitude = upperLongitude;
                this.GridMoraElements = new List<IEGridMora>();
            }
        }
        
        private List<EarthRegion> _earthRegions;
        private IEnumerable<IEGridMora> _gridMoraElements { get; }
        /// <summary>
        /// Throws ArgumentException on a null or empty collection. Regions are built once here and
        /// reused by every query.
        /// </summary>
        public MGridMoraDataProvider(IEnumerable<IEGridMora> gridMoraElements)
        {
            if (gridMoraElements == null || !gridMoraElements.Any())
                throw new System.ArgumentException("GridMora elements are missing");
            
            _gridMoraElements = gridMoraElements;
            _earthRegions = GenerateEarthRegions();
        }

        public List<IEGridMora> GetGridMoraElementsForRoutePath(SqlGeography routePath)
        {
            if (routePath == null)
                throw new System.ArgumentException("RoutePath is missing");
            
            // An invalid path gets one MakeValid repair. If it is still invalid, the call throws
            // with the detailed validity text.
            if (!routePath.STIsValid())
                routePath = routePath.MakeValid();

            if (!routePath.STIsValid())
                throw new System.ArgumentException("RoutePath is not valid. " + routePath.IsValidDetailed());
            
            var timer = new Stopwatch();
            timer.Start();
            
            // A ConcurrentBag is used because region bodies add from several threads. Each region
            // adds one list, which may be empty, and the merged order does not follow region
            // order.
            var gridMoraCollection = new ConcurrentBag<List<IEGridMora>>();
            
            // A failing region is logged and its error is passed on, so its cells are never
            // silently left out of the result.
            Parallel.ForEach(_earthRegions, earthRegion =>
            {
                try
                {
                    gridMoraCollection.Add(earthRegion.GridMoraElements
                        .Where(g => IsFlightPathWithinGridMoraArea(g, routePath))
                        .ToList()
                    );
                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(this.GetType()).Debug(
                        "GridMoraDataProvider - error in parallel selection of GridMora elements: " + e);
                    throw;
                }
            });

            // Flattens the per-region lists into one list. The shown code keeps no duplicates
            // across regions because each cell was placed in at most one region.
            var gridMoraElements = gridMoraCollection.SelectMany(g => g).ToList();
            
            timer.Stop();
            var timerDescription = string.Format("GridMoraDataProvider - GetGridMoraElementsForRoutePath took: {0} milliseconds",
                timer.ElapsedMilliseconds);
            
            ASLogManager.Instance.GetLogger(this.GetType()).Debug(timerDescription);
            return gridMoraElements;
        }

        /// <summary>
        /// Latitude starts at -90 and steps by 45 while the band's upper edge stays at or below 90.
        /// That gives four bands: -90 to -45, -45 to 0, 0 to 45 and 45 to 90. Longitude gives eight
        /// bands from -180 to 180, so there are 32 regions.
        /// </summary>
        private List<EarthRegion> GenerateEarthRegions()
        {
            var regions = new List<EarthRegion>();

            var lowestLatitude = -90;
            var highestLatitude = 90;
            var latitudeInterval = 45;
            var lowestLongitude = -180;
            var highestLongitude = 180;
            var longitudeInterval = 45;
            
            var regionLatitude = lowestLatitude;
            var regionLongitude = lowestLongitude;

            var gridMoraElements = _gridMoraElements;

            while (regionLatitude + latitudeInterval <= highestLatitude)
            {
                while (regionLongitude + longitudeInterval <= highestLongitude)
                {
                    var earthRegion = new EarthRegion(regionLatitude, regionLatitude + latitudeInterval,
                        regionLongitude, regionLongitude + longitudeInterval);
                    
                    regions.Add(earthRegion);
                    
                    regionLongitude = regionLongitude + longitudeInterval;
                }

                // Longitude restarts at -180 for each new latitude band.
                regionLongitude = lowestLongitude;
                regionLatitude = regionLatitude + latitudeInterval;
            }
            
            // Each parallel body appends only to its own region's list, so no list is shared
            // between threads.
            Parallel.ForEach(regions, earthRegion =>
            {
                AddGridMoraElementsForRegion(gridMoraElements, earthRegion);
            });
            
            return regions;
        }

        /// <summary>
        /// Lower bounds are inclusive and upper bounds exclusive, so a cell on a shared edge goes
        /// to one region only. For example, latitude 0 lands in 0 to 45, not in -45 to 0.
        /// </summary>
        private void AddGridMoraElementsForRegion(IEnumerable<IEGridMora> gridMoraElements, EarthRegion earthRegion)
        {
            var gridMoraForRegion = gridMoraElements.Where(g =>
                g.Latitude >= earthRegion.LowerLatitude && g.Latitude < earthRegion.UpperLatitude &&
                g.Longitude >= earthRegion.LowerLongitude && g.Longitude < earthRegion.UpperLongitude);
            
            earthRegion.GridMoraElements.AddRange(gridMoraForRegion);
        }

        /// <summary>
        /// Returns false for a null cell or path. Otherwise it returns true when the path
        /// intersects the cell's spatial shape.
        /// </summary>
        private bool IsFlightPathWithinGridMoraArea(IEGridMora gridMora, SqlGeography routePath)
        {
            if (gridMora == null || routePath == null)
                return false;

            if (routePath.STIntersects(gridMora.GetSpatialShape()))
            {
                return true; 
            }

            return false;
        }
    }
}
