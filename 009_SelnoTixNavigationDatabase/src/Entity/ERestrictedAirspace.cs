/*
 * Adds an ICAO code and a restriction type to an EAirspace. The first constructor takes the limits
 * as strings and creates fresh SqlGeography objects for the smaller and buffered shapes. The
 * second takes an id, integer limits and ready-made shapes. It passes those shapes to the base
 * constructor and also assigns them to its own properties.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using Microsoft.SqlServer.Types;
using System.Data.SqlTypes;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class ERestrictedAirspace : EAirspace, IAirspace
    {
        public ERestrictedAirspace(string icaoCode, string identifier, string name, string upperLimit, string lowerLimit, string address, RestrictedAirspaceType restrictedAirspaceType, SqlGeography shape) 
            : base(identifier, name, upperLimit, lowerLimit, address, shape)
        {
            ICAOCode = icaoCode;
            RestrictedAirspaceType = restrictedAirspaceType;

            // These shapes are new SqlGeography objects rather than null references, so reading
            // SmallerShape or BufferedShape yields an object right after construction.
            SmallerShape = new SqlGeography();
            BufferedShape = new SqlGeography();
        }

        public ERestrictedAirspace(int id, string icaoCode, string identifier, string name, int upperLimit, int lowerLimit, string address, RestrictedAirspaceType restrictedAirspaceType, SqlGeography shape, SqlGeography smallerShape, SqlGeography bufferedShape)
            : base(id, identifier, name, upperLimit, lowerLimit, address, shape, smallerShape, bufferedShape)
        {
            ICAOCode = icaoCode;
            RestrictedAirspaceType = restrictedAirspaceType;

            // These assignments keep the smallerShape and bufferedShape values just handed to
            // the base constructor, so the stored shapes survive construction.
            SmallerShape = smallerShape;
            BufferedShape = bufferedShape;
        }

        public RestrictedAirspaceType RestrictedAirspaceType { get; set; }

        public string ICAOCode { get; set; }
    }
}
