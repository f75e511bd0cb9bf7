/*
 * Repository of economic zones: the constructor passes the zone list, as IEGeoArea, to the base
 * repository, which serves every lookup.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.ASGeography.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.ASGeography.Mediator
{
    public class MGISEconomicalZoneRepository : MGISRepository
    {
        public MGISEconomicalZoneRepository(List<EEconomicZone> eezList) : base(eezList.OfType<IEGeoArea>().ToList())
        {

        }
    }
}
