/*
 * Finds the country that contains a point, and where a segment crosses country borders, by
 * delegating to a country repository. The repository comes from the application's GIS manager at
 * construction, for the default GIS location.
 */
using SelnoTix.ASGeography.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Algorithms;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;

namespace SelnoTix.ASGeography.Entity.Calculators
{
    public class ASCountryBorderIntersectionCalculator : ASBorderIntersectionCalculator<IEGeoArea>
    {
        private MGISCountryRepository m_StateData;

        public ASCountryBorderIntersectionCalculator()
        {
            // The 'as' casts give null if the resolved manager or repository has another type, and
            // the first lookup would then throw.
            var manager = ASConfiguration.EApplication.GenericInstance.ResolveManager(typeof(IMGISManager)) as MGISManager;

            m_StateData = manager.GetCountryRepository(MDefaultGISLocation.CreateDefaultGISLocation(), false) as MGISCountryRepository;
        }
        protected override IEGeoArea locateArea(ASPoint point)
        {
            EState state = null;
            // The success flag is discarded, so whatever the repository assigns to the out
            // parameter is returned unchanged.
            m_StateData.TryLocateCountry(point.SpherePos2D, out state);

            return state;
        }

        protected override List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> locateIntersections(ASSegment segment, double fTolerance)
        {
            List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> boundList = null;

            // On failure an empty list is returned instead of null, so the caller can iterate the
            // result without a check.
            if (!m_StateData.TryLocateBorderIntersections(segment, out boundList, fTolerance))
            {
                return new List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>();
            }
            return boundList;
        }
    }
}
