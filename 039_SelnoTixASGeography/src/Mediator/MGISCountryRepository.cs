/*
 * Narrows the generic geographic area repository to state entities. The constructor hands the
 * states to the base as IEGeoArea, and each query calls the matching base lookup and filters or
 * casts the results back to EState. No state of its own is kept, so every answer depends only on
 * what the base stores.
 */
using System;
using System.Collections.Generic;
using SelnoTix.ASGeography.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Linq;


namespace SelnoTix.ASGeography.Mediator
{
    public class MGISCountryRepository : MGISRepository, IMGISCountryRepository
    {
        /// <summary>
        /// OfType drops any null entries from countries before the base receives the list.
        /// </summary>
        public MGISCountryRepository(List<EState> countries) : base(countries.OfType<IEGeoArea>().ToList())
        {
            
        }

        public IEnumerable<EState> GetAllCountries()
        {
            return base.GetAllAreas().OfType<EState>();
        }


        public IEnumerable<EState> GetAllCountriesStartingWith(string namePrefix)
        {
            return GetAllAreasStartingWith(namePrefix).OfType<EState>();
        }

        public EState GetCountry(string str)
        {
            // Returns null both when no area matches and when the matching area is not an EState.
            return GetArea(str) as EState;
        }

        public bool TryLocateCountry(ISphericalCoordinate pos, out EState area)
        {
            IEGeoArea retArea;
            if (TryLocateArea(pos, out retArea))
                area = retArea as EState;
            else
                area = null;

            // A located area of another type yields false, with area set to null.
            return area != null;
        }


        public bool TryLocateBorderIntersections(ASSegment segment, out List<Tuple<double, ASPosition, IEnumerable<EState>>> retVal,
          double fTolerance = double.Epsilon)
        {
            List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> crossings;
            if (base.TryLocateBorderIntersections(segment, out crossings, fTolerance))
            {
                // Only crossings whose areas are all EState survive, and a crossing with an empty
                // area list passes All. Once the base succeeds the result is never null, so true
                // can be returned with an empty list.
                retVal =
                    new List<Tuple<double, ASPosition, IEnumerable<EState>>>(crossings.Where(item => item.Item3.All(i => i is EState)).
                                                                          Select(item => new Tuple<double, ASPosition, IEnumerable<EState>>(item.Item1, item.Item2,
                                                                                                                                            item.Item3.OfType<EState>())));
            }
            else
            {
                retVal = null;
            }


            return retVal != null;
        }
    }
}
