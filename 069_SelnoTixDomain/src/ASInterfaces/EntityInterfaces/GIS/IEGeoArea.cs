/*
 * Builds a layered set of geographic contracts. IEGeoArea gives a string id, a name, an ASSurface
 * and adjacent areas. IEPoliticalGeoUnit adds a geo code and a metadata lookup.
 * IEPoliticalAreaUnit joins the two and adds administrative and geographical names.
 * IEPoliticalStateUnit then adds ISO and other codes and integer estimates.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Shapes;
using System.ComponentModel.DataAnnotations;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS
{
    public interface IEGeoArea : IEquatable<IEGeoArea>, Identifiable<string>
    {
        string AreaName { get; }

        ASSurface GeoSurface { get; }

        ICollection<IEGeoArea> AdjacentAreas { get; }
    }


    public interface IEPoliticalGeoUnit
    {
        string GeoCode { get; }

        bool HasMetaData { get;  }

        /// <summary>
        /// Follows the Try pattern: the bool result reports success and the out parameter carries
        /// the found value.
        /// </summary>
        bool TryLookup(string metaDataName, out String value);
    }

    public interface IEPoliticalAreaUnit:IEGeoArea, IEquatable<IEPoliticalAreaUnit>, IEPoliticalGeoUnit
    {
        string AdministrativeName { get; }

        string GeographicalName { get; }
    }

    public interface IEPoliticalStateUnit:IEPoliticalAreaUnit
    {
        string ISO2Code { get; }
       
        string  ISO3Code { get; }

        long ISOCode { get; }

        string Adm0Code { get; }

        string SUCode { get; }

        string GUCode { get; }

        int EstimatedPopulation { get; }

        int EstimatedGrossProduct { get; }
    }
}
