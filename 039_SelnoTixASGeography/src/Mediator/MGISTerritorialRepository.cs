/*
 * Offers a repository of sovereign nations on top of the general area repository, narrowing its
 * results to ESovereignNation. The constructor hands the nations to the base as IEGeoArea, and
 * every query runs on the base and then keeps or casts only nation results. Areas of other types
 * found by the base make a lookup yield null or false, or drop out of an enumeration.
 */
using SelnoTix.ASGeography.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.ASGeography.Mediator
{
    public class MGISTerritorialRepository : MGISRepository, IMGISTerritoryRepository
    {
        /// <summary>
        /// OfType also drops null entries from the given list before the base receives it.
        /// </summary>
        public MGISTerritorialRepository(List<ESovereignNation> territories) : base(territories.OfType<IEGeoArea>().ToList())
        { }

        public IEnumerable<ESovereignNation> GetAllTerritories()
        {
            return GetAllAreas().OfType<ESovereignNation>();
        }

        public IEnumerable<ESovereignNation> GetAllTerritoriesStartingWith(string namePrefix)
        {
            return GetAllAreasStartingWith(namePrefix).OfType<ESovereignNation>();
        }

        /// <summary>
        /// Yields null whenever the base result is not an ESovereignNation, including when nothing
        /// was found.
        /// </summary>
        public ESovereignNation GetTerritory(string str)
        {
            return GetArea(str) as ESovereignNation;
        }

        public ESovereignNation GetInternationalTerritory()
        {
            // The nation has to be registered under the exact name "International".
            return GetTerritory("International");
        }

        /// <summary>
        /// Returns false both when no area contains the position and when the containing area is
        /// not an ESovereignNation.
        /// </summary>
        public bool TryLocateTerritory(ISphericalCoordinate pos, out ESovereignNation area)
        {
            if (TryLocateArea(pos, out IEGeoArea outarea))
            {
                area = outarea as ESovereignNation;
            }
            else
            {
                area = null;
            }
            return area != null;
        }
        public bool TryLocateBorderIntersections(ASSegment segment, out List<Tuple<double, ASPosition, IEnumerable<ESovereignNation>>> retVal, double fTolerance = double.Epsilon)

        {
            if (base.TryLocateBorderIntersections(segment, out List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> outVal, fTolerance))
            {
                // Keeps only intersections where every area involved is a nation, so an
                // intersection with an empty area list passes, because All is true on an empty
                // sequence. The double and the position are carried over unchanged.
                retVal = outVal.Where((item) => item.Item3.All( (i) => i is ESovereignNation ))
                    .Select((item) => new Tuple<double, ASPosition, IEnumerable<ESovereignNation>>(item.Item1, item.Item2, item.Item3.OfType<ESovereignNation>()))
                    .ToList();
            }
            else
                retVal = null;
            // Returns true whenever the base succeeded, even if filtering left the list empty.
            return retVal != null;
        }
    }
}
